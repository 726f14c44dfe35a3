Imports MySql.Data.MySqlClient

Partial Public Class sector
    Inherits TablaDB.ClsEntidadAbstract

End Class
