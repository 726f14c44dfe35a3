Imports MySql.Data.MySqlClient

Partial Public Class cliente_vehiculo
    Inherits TablaDB.ClsEntidadAbstract

End Class
