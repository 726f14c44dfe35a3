Imports MySql.Data.MySqlClient

Partial Public Class propiedad_producto_stk
    Inherits TablaDB.ClsEntidadAbstract

End Class
