Imports MySql.Data.MySqlClient

Partial Public Class pago
    Inherits TablaDB.ClsEntidadAbstract

    Public Property recibo_id As Integer
    ''' <summary>
    ''' cheque_id is the key behind Cheque. ChequeMovimiento below is found the other way, through
    ''' the child's pago_id.
    ''' </summary>
    Public Property cheque_id As Integer
    Public Property Cheque As cheque
        Get
            Return Ref(Of cheque)(NameOf(cheque_id))
        End Get
        Set(value As cheque)
            SetRef(NameOf(cheque_id), value)
        End Set
    End Property
    ''' <summary>
    ''' The link lives on the child: cheque_movimiento is looked up by its "pago_id" column, so this
    ''' pago holds no cheque_movimiento key and the setter only caches. The other Pago* children
    ''' below follow the same pattern.
    ''' </summary>
    Public Property ChequeMovimiento As cheque_movimiento
        Get
            Return RefHijo(Of cheque_movimiento)("pago_id")
        End Get
        Set(value As cheque_movimiento)
            SetCache(value)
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
    ''' <summary>El importe del pago en pesos (sin recargo).</summary>
    Public ReadOnly Property ImportePesos As Decimal
        Get
            ' Same value as vImportePeso, exposed under a second name.
            Return vImportePeso
        End Get
    End Property
    Private _nombreFormaPago As String
    ''' <summary>El nombre de la forma de pago: el guardado o, si no lo tiene, el de su forma de pago.</summary>
    Public Property NombreFormaPago As String
        Get
            ' A stored non-empty name wins. The forma de pago is consulted only when nothing is
            ' stored and forma_pago_id is nonzero; otherwise the stored value, possibly Nothing,
            ' is returned.
            Return If(String.IsNullOrEmpty(_nombreFormaPago) AndAlso forma_pago_id <> 0, Forma_pago.nombre, _nombreFormaPago)
        End Get
        Set(value As String)
            _nombreFormaPago = value
        End Set
    End Property
    ''' <summary>
    ''' CuotasCtaCte reads cuotas from this child, so every cuota amount below depends on it.
    ''' </summary>
    Public Property PagoCtaCte As pago_ctacte
        Get
            Return RefHijo(Of pago_ctacte)("pago_id")
        End Get
        Set(value As pago_ctacte)
            SetCache(value)
        End Set
    End Property
    Public Property PagoCuenta As pago_cuenta
        Get
            Return RefHijo(Of pago_cuenta)("pago_id")
        End Get
        Set(value As pago_cuenta)
            SetCache(value)
        End Set
    End Property
    Public Property PagoDigital As pago_digital
        Get
            Return RefHijo(Of pago_digital)("pago_id")
        End Get
        Set(value As pago_digital)
            SetCache(value)
        End Set
    End Property
    Public Property PagoGiftCard As pago_gift_card
        Get
            Return RefHijo(Of pago_gift_card)("pago_id")
        End Get
        Set(value As pago_gift_card)
            SetCache(value)
        End Set
    End Property
    Public Property PagoRetencion As pago_retencion
        Get
            Return RefHijo(Of pago_retencion)("pago_id")
        End Get
        Set(value As pago_retencion)
            SetCache(value)
        End Set
    End Property
    Public Property PagoTarjeta As pago_tarjeta
        Get
            Return RefHijo(Of pago_tarjeta)("pago_id")
        End Get
        Set(value As pago_tarjeta)
            SetCache(value)
        End Set
    End Property
    Public Property PagoVale As pago_vale
        Get
            Return RefHijo(Of pago_vale)("pago_id")
        End Get
        Set(value As pago_vale)
            SetCache(value)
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
    ''' <summary>
    ''' A percentage: vRecargoPesos divides it by 100.
    ''' </summary>
    Public Property recargo As Decimal
    Public Property vuelto As Boolean
    Public Property moneda_id As Integer
    ''' <summary>El importe en pesos, sin recargo.</summary>
    Public ReadOnly Property vImportePeso As Decimal
        Get
            ' A Moneda with id 0 counts as local and uses factor 1; otherwise importe is
            ' multiplied by cotizacion, so 10 at 950.55 gives 9505.50. Math.Round on a Decimal
            ' with no mode rounds half to even, so 0.125 becomes 0.12.
            Return Math.Round(importe * If(Moneda.id = 0, 1D, Moneda.cotizacion), 2)
        End Get
    End Property

    ''' <summary>El recargo (recargo es un porcentaje del importe) en pesos.</summary>
    Public ReadOnly Property vRecargoPesos As Decimal
        Get
            ' Applied to the already rounded peso amount and then rounded again: 9505.50 at
            ' recargo 10 gives 950.55.
            Return Math.Round(vImportePeso * recargo / 100, 2)
        End Get
    End Property

    ''' <summary>El total del pago en pesos: importe más recargo.</summary>
    Public ReadOnly Property v_total As Decimal
        Get
            ' Both terms are rounded to cents first, so the total has at most two decimals.
            Return vImportePeso + vRecargoPesos
        End Get
    End Property

    Public Property Moneda As moneda
        Get
            Return Ref(Of moneda)(NameOf(moneda_id))
        End Get
        Set(value As moneda)
            SetRef(NameOf(moneda_id), value)
        End Set
    End Property

    ''' <summary>Los billetes de moneda extranjera del pago: los que entraron o salieron en su proceso, de la moneda de su forma de pago.</summary>
    Public Property v_lst_Billete As List(Of billete)
        Get
            ' With no proceso, the list is empty and no query runs. Otherwise @p0 is proceso_id
            ' and @p1 is the moneda of Forma_pago, not this pago's moneda_id, and conn is passed
            ' as Nothing.
            Return Cache(Function() If(proceso_id = 0, New List(Of billete),
                FillListWhere(Of billete)(Nothing, "moneda_id = @p1 AND id IN (SELECT billete_id FROM billete_movimiento WHERE proceso_id = @p0) ORDER BY id", proceso_id, Forma_pago.moneda_id)))
        End Get
        Set(value As List(Of billete))
            SetCache(value)
        End Set
    End Property

    ''' <summary>
    ''' Never below 1, so the divisions below cannot divide by zero when cuotas is 0 or negative.
    ''' </summary>
    Private ReadOnly Property CuotasCtaCte As Integer
        Get
            Return Math.Max(1, PagoCtaCte.cuotas)
        End Get
    End Property

    ''' <summary>El importe de cada cuota de cuenta corriente, con su recargo, en pesos.</summary>
    Public ReadOnly Property v_importe_cuota As Decimal
        Get
            ' Rounded half away from zero, so a total of 100.05 in 2 cuotas gives 50.03. A total
            ' of 100 in 3 cuotas gives 33.33, so cuota times cuotas can miss v_total by cents,
            ' which PrimerCuota absorbs.
            Return Math.Round(v_total / CuotasCtaCte, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    ''' <summary>La primera cuota de cuenta corriente (lleva el resto del redondeo), en pesos.</summary>
    Public Function PrimerCuota() As Decimal
        ' Passes v_total and the clamped cuota count, so 100 in 3 cuotas gives 100 - 33.33 × 2 =
        ' 33.34.
        Return pago_ctacte.PrimerCuota(v_total, CuotasCtaCte, Moneda)
    End Function

    Public ReadOnly Property v_importeCuotaSinInteres As Decimal
        Get
            ' This and vRecargoCuota are each rounded on their own, so their sum can differ from
            ' v_importe_cuota. For example, 100 plus 10% in 3 cuotas gives 33.33 + 3.33 = 36.66,
            ' against 36.67.
            Return Math.Round(vImportePeso / CuotasCtaCte, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    Public ReadOnly Property vRecargoCuota As Decimal
        Get
            Return Math.Round(vRecargoPesos / CuotasCtaCte, 2, MidpointRounding.AwayFromZero)
        End Get
    End Property

    ''' <summary>El nombre de la forma de pago.</summary>
    Public ReadOnly Property vFormaPago As String
        Get
            ' Always goes to Forma_pago, ignoring a stored name that NombreFormaPago would prefer.
            Return Forma_pago.nombre
        End Get
    End Property

    Public Shared Function FillListByFactura(factura_id As Integer, conn As MySqlConnection) As List(Of pago)
        Return FillListBy(Of pago)(conn, "factura_id", factura_id)
    End Function

    Public Shared Function FillListByFacturaIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of pago)
        ' In this list overload, a Nothing or empty ids list goes straight to FillListBy, without
        ' the early empty return that pago_ctacte.FillListByPagoIds has.
        Return FillListBy(Of pago)(conn, "factura_id", ids)
    End Function

End Class
