Imports MySql.Data.MySqlClient

Partial Public Class movimiento
    Inherits TablaDB.ClsEntidadAbstract

End Class
