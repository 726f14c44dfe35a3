Imports MySql.Data.MySqlClient

Partial Public Class cliente
    Inherits entidad

End Class
