Imports MySql.Data.MySqlClient

Partial Public Class comision
    Inherits TablaDB.ClsEntidadAbstract

End Class
