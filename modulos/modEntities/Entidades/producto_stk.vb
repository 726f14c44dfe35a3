Imports MySql.Data.MySqlClient

Partial Public Class producto_stk
    Inherits TablaDB.ClsEntidadAbstract

End Class
