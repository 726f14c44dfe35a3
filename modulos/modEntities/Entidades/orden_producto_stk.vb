Imports MySql.Data.MySqlClient

Partial Public Class orden_producto_stk
    Inherits TablaDB.ClsEntidadAbstract

End Class
