Imports MySql.Data.MySqlClient

Partial Public Class pago_retencion
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Carries both factura_id and pago_id, so the row is reachable from a factura and from
    ''' pago.PagoRetencion, which looks it up by pago_id.
    ''' </summary>
    Public Property factura_id As Integer
    Public Property Retencion As retencion
        Get
            Return Ref(Of retencion)(NameOf(retencion_id))
        End Get
        Set(value As retencion)
            SetRef(NameOf(retencion_id), value)
        End Set
    End Property
    Public Property Factura As factura
        Get
            Return Ref(Of factura)(NameOf(factura_id))
        End Get
        Set(value As factura)
            SetRef(NameOf(factura_id), value)
        End Set
    End Property
    Public Property fecha As Date
    ''' <summary>
    ''' importe_neto and importe_retenido are stored side by side; nothing in this class derives one
    ''' from the other.
    ''' </summary>
    Public Property importe_neto As Decimal
    Public Property nro_retencion As String
    Public Property Pago As pago
        Get
            Return Ref(Of pago)(NameOf(pago_id))
        End Get
        Set(value As pago)
            SetRef(NameOf(pago_id), value)
        End Set
    End Property
    Public Property importe_retenido As Decimal
    Public Property pago_id As Integer
    Public Property retencion_id As Integer
End Class
