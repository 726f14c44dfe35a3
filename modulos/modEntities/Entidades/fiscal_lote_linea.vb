Imports MySql.Data.MySqlClient

Partial Public Class fiscal_lote_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property factura_id As Integer
    Public Property fiscal_lote_id As Integer
    ''' <summary>Lee la línea del lote fiscal de la factura.</summary>
    Public Function FillByFactura(factura_id As Integer, conn As MySqlConnection) As Boolean
        Return FillBy(conn, "factura_id", factura_id)
    End Function

End Class
