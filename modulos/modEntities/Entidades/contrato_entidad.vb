Imports MySql.Data.MySqlClient

Partial Public Class contrato_entidad
    Inherits TablaDB.ClsEntidadAbstract

End Class
