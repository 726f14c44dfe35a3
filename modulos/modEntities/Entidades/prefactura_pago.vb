Imports MySql.Data.MySqlClient

''' <summary>Un pago de una prefactura; el detalle de cada tipo (tarjeta, cheque, cuenta corriente...) apunta al pago.</summary>
Partial Public Class prefactura_pago
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The payment record of a prefactura, with one amount, a surcharge percentage and a payment
    ''' method. The properties whose getters use RefHijo each return one child detail record of a
    ''' given kind that points back to this payment, and their setters hand a value to SetCache. The
    ''' child key column is not the same for every kind: cheque, card and current-account details
    ''' use pago_id, while account, withholding and voucher details use prefactura_pago_id.
    ''' </summary>
    Public Property FormaPago As forma_pago
        Get
            Return Ref(Of forma_pago)(NameOf(forma_pago_id))
        End Get
        Set(value As forma_pago)
            ' Setting the method goes through SetRef under the forma_pago_id name, so that id and
            ' this navigation are kept together.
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
            ' The surcharge is a percentage, rounded to two decimals before it is added. For
            ' example, importe 1000 with recargo 10 gives 1000 + 100.00 = 1100. Math.Round on
            ' Decimal rounds an exact midpoint to the even digit, so a surcharge of 0.125 becomes
            ' 0.12.
            Return ImportePesos + Math.Round(ImportePesos * recargo / 100, 2)
        End Get
    End Property
    Public Property PreCheque As precheque
        Get
            ' Looked up by pago_id, the column precheque uses to point at its payment.
            Return RefHijo(Of precheque)("pago_id")
        End Get
        Set(value As precheque)
            SetCache(value)
        End Set
    End Property
    Public Property PrePagoTarjeta As prepago_tarjeta
        Get
            Return RefHijo(Of prepago_tarjeta)("pago_id")
        End Get
        Set(value As prepago_tarjeta)
            SetCache(value)
        End Set
    End Property
    Public Property PrepagoCtacte As prepago_ctacte
        Get
            Return RefHijo(Of prepago_ctacte)("pago_id")
        End Get
        Set(value As prepago_ctacte)
            SetCache(value)
        End Set
    End Property
    Public Property PrepagoCuenta As prepago_cuenta
        Get
            ' The key here is prefactura_pago_id, not pago_id; prepago_cuenta declares that
            ' column.
            Return RefHijo(Of prepago_cuenta)("prefactura_pago_id")
        End Get
        Set(value As prepago_cuenta)
            SetCache(value)
        End Set
    End Property
    Public Property PrepagoRetencion As prepago_retencion
        Get
            Return RefHijo(Of prepago_retencion)("prefactura_pago_id")
        End Get
        Set(value As prepago_retencion)
            SetCache(value)
        End Set
    End Property
    Public Property PrepagoVale As prepago_vale
        Get
            Return RefHijo(Of prepago_vale)("prefactura_pago_id")
        End Get
        Set(value As prepago_vale)
            SetCache(value)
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
