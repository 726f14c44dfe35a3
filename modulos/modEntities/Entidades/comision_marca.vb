Imports MySql.Data.MySqlClient

Partial Public Class comision_marca
    Inherits TablaDB.ClsEntidadAbstract

End Class
