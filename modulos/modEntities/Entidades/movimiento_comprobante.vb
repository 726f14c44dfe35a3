Imports MySql.Data.MySqlClient

Partial Public Class movimiento_comprobante
    Inherits TablaDB.ClsEntidadAbstract

End Class
