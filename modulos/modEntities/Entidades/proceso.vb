Imports MySql.Data.MySqlClient

Partial Public Class proceso
    Inherits TablaDB.ClsEntidadAbstract

End Class
