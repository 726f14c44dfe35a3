Imports MySql.Data.MySqlClient

Partial Public Class prefactura_pago
    Inherits TablaDB.ClsEntidadAbstract

    Public Property prepago_vale_id As Integer
    Public Property prepago_retencion_id As Integer
    Public Property prepago_cuenta_id As Integer
    Public Property prepago_ctacte_id As Integer
    Public Property pre_pago_tarjeta_id As Integer
    Public Property pre_cheque_id As Integer
    Public Property FormaPago As forma_pago
        Get
            Return Ref(Of forma_pago)(NameOf(forma_pago_id))
        End Get
        Set(value As forma_pago)
            SetRef(NameOf(forma_pago_id), value)
        End Set
    End Property
    ''' <summary>El importe en pesos: el de la prefactura, que no guarda otra moneda.</summary>
    Public ReadOnly Property ImportePesos As Decimal
        Get
            Return importe
        End Get
    End Property
    Public ReadOnly Property vFormaPago As String
        Get
            Return FormaPago.nombre
        End Get
    End Property
    ''' <summary>El total del pago en pesos: importe más su recargo (porcentaje).</summary>
    Public ReadOnly Property v_total As Decimal
        Get
            Return ImportePesos + Math.Round(ImportePesos * recargo / 100, 2)
        End Get
    End Property
    Public Property PreCheque As precheque
        Get
            Return Ref(Of precheque)(NameOf(pre_cheque_id))
        End Get
        Set(value As precheque)
            SetRef(NameOf(pre_cheque_id), value)
        End Set
    End Property
    Public Property PrePagoTarjeta As prepago_tarjeta
        Get
            Return Ref(Of prepago_tarjeta)(NameOf(pre_pago_tarjeta_id))
        End Get
        Set(value As prepago_tarjeta)
            SetRef(NameOf(pre_pago_tarjeta_id), value)
        End Set
    End Property
    Public Property PrepagoCtacte As prepago_ctacte
        Get
            Return Ref(Of prepago_ctacte)(NameOf(prepago_ctacte_id))
        End Get
        Set(value As prepago_ctacte)
            SetRef(NameOf(prepago_ctacte_id), value)
        End Set
    End Property
    Public Property PrepagoCuenta As prepago_cuenta
        Get
            Return Ref(Of prepago_cuenta)(NameOf(prepago_cuenta_id))
        End Get
        Set(value As prepago_cuenta)
            SetRef(NameOf(prepago_cuenta_id), value)
        End Set
    End Property
    Public Property PrepagoRetencion As prepago_retencion
        Get
            Return Ref(Of prepago_retencion)(NameOf(prepago_retencion_id))
        End Get
        Set(value As prepago_retencion)
            SetRef(NameOf(prepago_retencion_id), value)
        End Set
    End Property
    Public Property PrepagoVale As prepago_vale
        Get
            Return Ref(Of prepago_vale)(NameOf(prepago_vale_id))
        End Get
        Set(value As prepago_vale)
            SetRef(NameOf(prepago_vale_id), value)
        End Set
    End Property
    Public Property anulado As Integer
    Public Property deposito As String
    Public Property forma_pago_id As Integer
    Public Property importe As Decimal
    Public Property prefactura_id As Integer
    Public Property recargo As Decimal
    Public Property vuelto As String
End Class
