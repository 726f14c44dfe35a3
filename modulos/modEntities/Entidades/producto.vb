Imports MySql.Data.MySqlClient

Partial Public Class producto
    Inherits TablaDB.ClsEntidadAbstract

End Class
