Imports MySql.Data.MySqlClient

Partial Public Class caja_pto_vta
    Inherits TablaDB.ClsEntidadAbstract

End Class
