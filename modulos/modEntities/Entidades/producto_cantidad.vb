Imports MySql.Data.MySqlClient

Partial Public Class producto_cantidad
    Inherits TablaDB.ClsEntidadAbstract

End Class
