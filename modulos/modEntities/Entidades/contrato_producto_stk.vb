Imports MySql.Data.MySqlClient

Partial Public Class contrato_producto_stk
    Inherits TablaDB.ClsEntidadAbstract

End Class
