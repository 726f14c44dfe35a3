Imports MySql.Data.MySqlClient

Partial Public Class marca
    Inherits TablaDB.ClsEntidadAbstract

End Class
