Imports MySql.Data.MySqlClient

Partial Public Class cuenta
    Inherits TablaDB.ClsEntidadAbstract

End Class
