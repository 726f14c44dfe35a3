Imports MySql.Data.MySqlClient

Partial Public Class comision_producto
    Inherits TablaDB.ClsEntidadAbstract

End Class
