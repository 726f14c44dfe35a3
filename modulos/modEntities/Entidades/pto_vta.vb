Imports MySql.Data.MySqlClient

Partial Public Class pto_vta
    Inherits TablaDB.ClsEntidadAbstract

End Class
