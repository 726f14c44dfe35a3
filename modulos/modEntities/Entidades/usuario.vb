Imports MySql.Data.MySqlClient

Partial Public Class usuario
    Inherits entidad

End Class
