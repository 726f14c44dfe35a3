Imports MySql.Data.MySqlClient

Partial Public Class movimiento_tipo
    Inherits TablaDB.ClsEntidadAbstract

End Class
