Imports MySql.Data.MySqlClient

Partial Public Class rol
    Inherits TablaDB.ClsEntidadAbstract

End Class
