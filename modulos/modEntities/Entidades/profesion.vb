Imports MySql.Data.MySqlClient

Partial Public Class profesion
    Inherits TablaDB.ClsEntidadAbstract

End Class
