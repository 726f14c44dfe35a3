Imports MySql.Data.MySqlClient

Partial Public Class pago
    Inherits TablaDB.ClsEntidadAbstract

    Public Property recibo_id As Integer
    Public Property pago_vale_id As Integer
    Public Property pago_tarjeta_id As Integer
    Public Property pago_retencion_id As Integer
    Public Property pago_cta_cte_id As Integer
    Public Property cheque_movimiento_id As Integer
    Public Property cheque_id As Integer
    Public Property Cheque As cheque
        Get
            Return Ref(Of cheque)(NameOf(cheque_id))
        End Get
        Set(value As cheque)
            SetRef(NameOf(cheque_id), value)
        End Set
    End Property
    Public Property ChequeMovimiento As cheque_movimiento
        Get
            Return Ref(Of cheque_movimiento)(NameOf(cheque_movimiento_id))
        End Get
        Set(value As cheque_movimiento)
            SetRef(NameOf(cheque_movimiento_id), value)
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
    Public Property Forma_pago As forma_pago
        Get
            Return Ref(Of forma_pago)(NameOf(forma_pago_id))
        End Get
        Set(value As forma_pago)
            SetRef(NameOf(forma_pago_id), value)
        End Set
    End Property
    Public Property ImportePesos As Decimal
    Public Property NombreFormaPago As String
    Public Property PagoCtaCte As pago_ctacte
        Get
            Return Ref(Of pago_ctacte)(NameOf(pago_cta_cte_id))
        End Get
        Set(value As pago_ctacte)
            SetRef(NameOf(pago_cta_cte_id), value)
        End Set
    End Property
    Public Property PagoCuenta As String
    Public Property PagoDigital As String
    Public Property PagoGiftCard As String
    Public Property PagoRetencion As pago_retencion
        Get
            Return Ref(Of pago_retencion)(NameOf(pago_retencion_id))
        End Get
        Set(value As pago_retencion)
            SetRef(NameOf(pago_retencion_id), value)
        End Set
    End Property
    Public Property PagoTarjeta As pago_tarjeta
        Get
            Return Ref(Of pago_tarjeta)(NameOf(pago_tarjeta_id))
        End Get
        Set(value As pago_tarjeta)
            SetRef(NameOf(pago_tarjeta_id), value)
        End Set
    End Property
    Public Property PagoVale As pago_vale
        Get
            Return Ref(Of pago_vale)(NameOf(pago_vale_id))
        End Get
        Set(value As pago_vale)
            SetRef(NameOf(pago_vale_id), value)
        End Set
    End Property
    Public Property Proceso As proceso
        Get
            Return Ref(Of proceso)(NameOf(proceso_id))
        End Get
        Set(value As proceso)
            SetRef(NameOf(proceso_id), value)
        End Set
    End Property
    Public Property anulado As Integer
    Public Property deposito As Boolean
    Public Property factura_id As Integer
    Public Property forma_pago_id As Integer
    Public Property importe As Decimal
    Public Property proceso_id As Integer
    Public Property recargo As Decimal
    Public Property vuelto As Boolean
    Public Property moneda_id As Integer
End Class
