Imports MySql.Data.MySqlClient

Partial Public Class habitacion_servicio
    Inherits TablaDB.ClsEntidadAbstract

End Class
