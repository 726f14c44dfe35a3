Imports MySql.Data.MySqlClient

Partial Public Class producto_lote
    Inherits TablaDB.ClsEntidadAbstract

End Class
