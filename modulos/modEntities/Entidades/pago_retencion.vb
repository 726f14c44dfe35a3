Imports MySql.Data.MySqlClient

Partial Public Class pago_retencion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property factura_id As Integer
    Public Property Retencion As Decimal
    Public Property factura As String
    Public Property fecha As Date
    Public Property importe_neto As Decimal
    Public Property nro_retencion As Integer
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
