Imports MySql.Data.MySqlClient

Partial Public Class recibo_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property recibo_id As Integer
    ''' <summary>
    ''' Resolved through recibo_id, the same column recibo.lst_ReciboLinea filters on.
    ''' </summary>
    Public Property Recibo As recibo
        Get
            Return Ref(Of recibo)(NameOf(recibo_id))
        End Get
        Set(value As recibo)
            SetRef(NameOf(recibo_id), value)
        End Set
    End Property
    Public Property descripcion As String
    Public Property moneda_id As Integer
    Public Property factura_id As Integer
    Public Property importe As Decimal

    ''' <summary>
    ''' Takes a single factura_id, not a list, and returns every line linked to that invoice.
    ''' </summary>
    Public Shared Function FillListByFactura(factura_id As Integer, conn As MySqlConnection) As List(Of recibo_linea)
        Return FillListBy(Of recibo_linea)(conn, "factura_id", factura_id)
    End Function

End Class
