Imports MySql.Data.MySqlClient

Partial Public Class habitacion
    Inherits TablaDB.ClsEntidadAbstract

End Class
