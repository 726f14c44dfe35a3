Imports MySql.Data.MySqlClient

Partial Public Class comision_servicio
    Inherits TablaDB.ClsEntidadAbstract

End Class
