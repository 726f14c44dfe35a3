Imports MySql.Data.MySqlClient

Partial Public Class deposito_entidad
    Inherits TablaDB.ClsEntidadAbstract

End Class
