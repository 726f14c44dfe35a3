Imports MySql.Data.MySqlClient

Partial Public Class fiscal_lote_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property factura_id As Integer
    Public Property fiscal_lote_id As Integer
End Class
