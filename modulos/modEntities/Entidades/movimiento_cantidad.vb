Imports MySql.Data.MySqlClient

Partial Public Class movimiento_cantidad
    Inherits TablaDB.ClsEntidadAbstract

End Class
