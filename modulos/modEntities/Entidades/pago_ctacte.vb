Imports MySql.Data.MySqlClient

Partial Public Class pago_ctacte
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Pago As pago
        Get
            Return Ref(Of pago)(NameOf(pago_id))
        End Get
        Set(value As pago)
            SetRef(NameOf(pago_id), value)
        End Set
    End Property
    Public Property comprobante As String
    Public Property cuotas As Integer
    Public Property pago_id As Integer
    Public Property vencimiento As Date
    Public Property interes As Decimal
End Class
