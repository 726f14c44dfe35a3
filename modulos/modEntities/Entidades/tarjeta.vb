Imports MySql.Data.MySqlClient

Partial Public Class tarjeta
    Inherits TablaDB.ClsEntidadAbstract

End Class
