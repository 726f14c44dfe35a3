Imports MySql.Data.MySqlClient

Partial Public Class comunicacion
    Inherits TablaDB.ClsEntidadAbstract

End Class
