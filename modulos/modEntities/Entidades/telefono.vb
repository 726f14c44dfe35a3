Imports MySql.Data.MySqlClient

Partial Public Class telefono
    Inherits TablaDB.ClsEntidadAbstract

End Class
