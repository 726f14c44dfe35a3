Imports MySql.Data.MySqlClient

Partial Public Class contrato_servicio
    Inherits TablaDB.ClsEntidadAbstract

End Class
