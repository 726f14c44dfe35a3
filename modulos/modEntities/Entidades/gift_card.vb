Imports MySql.Data.MySqlClient

Partial Public Class gift_card
    Inherits TablaDB.ClsEntidadAbstract

    Public Property codigo As String
    Public Property estado As String
    Public Property fechahora As Date
    Public Property importe_inicial As Decimal
    Public Property saldo As Decimal
    Public Function FillBygift_card(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    Public Property factura_linea_id As Integer

    ''' <summary>Las gift cards emitidas por la línea de factura.</summary>
    Public Shared Function FillListByFacturaLinea(factura_linea_id As Integer, conn As MySqlConnection) As List(Of gift_card)
        Return FillListBy(Of gift_card)(conn, "factura_linea_id", factura_linea_id)
    End Function

End Class
