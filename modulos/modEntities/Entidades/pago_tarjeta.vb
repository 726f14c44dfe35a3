Imports MySql.Data.MySqlClient

Partial Public Class pago_tarjeta
    Inherits TablaDB.ClsEntidadAbstract

    Public Property FechadeCobro As Date
    ''' <summary>
    ''' Named Lote_ because VB identifiers ignore case, so Lote would clash with the String property
    ''' lote. This reference reads lote_id instead.
    ''' </summary>
    Public Property Lote_ As lote
        Get
            Return Ref(Of lote)(NameOf(lote_id))
        End Get
        Set(value As lote)
            SetRef(NameOf(lote_id), value)
        End Set
    End Property
    Public Property Pago As pago
        Get
            Return Ref(Of pago)(NameOf(pago_id))
        End Get
        Set(value As pago)
            SetRef(NameOf(pago_id), value)
        End Set
    End Property
    ''' <summary>
    ''' A reference to another pago_tarjeta row of the same table, through pago_tarjeta_id.
    ''' </summary>
    Public Property Pago_Tarjeta As pago_tarjeta
        Get
            Return Ref(Of pago_tarjeta)(NameOf(pago_tarjeta_id))
        End Get
        Set(value As pago_tarjeta)
            SetRef(NameOf(pago_tarjeta_id), value)
        End Set
    End Property
    Public Property Tarjeta_Banco As tarjeta_banco
        Get
            Return Ref(Of tarjeta_banco)(NameOf(tarjeta_banco_id))
        End Get
        Set(value As tarjeta_banco)
            SetRef(NameOf(tarjeta_banco_id), value)
        End Set
    End Property
    Public Property Tarjeta_Cobro As tarjeta_cobro
        Get
            Return Ref(Of tarjeta_cobro)(NameOf(tarjeta_cobro_id))
        End Get
        Set(value As tarjeta_cobro)
            SetRef(NameOf(tarjeta_cobro_id), value)
        End Set
    End Property
    Public Property Tarjeta_Promocion As tarjeta_promocion
        Get
            Return Ref(Of tarjeta_promocion)(NameOf(tarjeta_promocion_id))
        End Get
        Set(value As tarjeta_promocion)
            SetRef(NameOf(tarjeta_promocion_id), value)
        End Set
    End Property
    Public Property conciliado As Boolean
    Public Property controlado As String
    Public Property cuotas As Integer
    ''' <summary>
    ''' A Long, so v_cuponLote formats it as a whole number.
    ''' </summary>
    Public Property cupon As Long
    Public Property fecha As Date
    Public Property importe As Decimal
    Public Property lote As String
    Public Property lote_id As Integer
    Public Property lst_MovimientoComprobante As List(Of movimiento_comprobante)
        Get
            ' The three child lists look up their rows by a literal "pago_tarjeta_id" column on
            ' the child tables. That column shares its name with this class's own pago_tarjeta_id
            ' property, which Pago_Tarjeta uses for a different link.
            Return RefList(Of movimiento_comprobante)("pago_tarjeta_id")
        End Get
        Set(value As List(Of movimiento_comprobante))
            SetCache(value)
        End Set
    End Property
    Public Property lst_TarjetaCuponGastos As List(Of tarjeta_cupon_gastos)
        Get
            Return RefList(Of tarjeta_cupon_gastos)("pago_tarjeta_id")
        End Get
        Set(value As List(Of tarjeta_cupon_gastos))
            SetCache(value)
        End Set
    End Property
    Public Property lst_TransferenciaLinea As List(Of transferencia_linea)
        Get
            Return RefList(Of transferencia_linea)("pago_tarjeta_id")
        End Get
        Set(value As List(Of transferencia_linea))
            SetCache(value)
        End Set
    End Property
    ''' <summary>
    ''' The column that pago.PagoTarjeta finds this row by.
    ''' </summary>
    Public Property pago_id As Integer
    Public Property pago_tarjeta_id As Integer
    ''' <summary>
    ''' Three separate percentages stored as given; this class computes nothing from them.
    ''' </summary>
    Public Property porcentaje_banco As Decimal
    Public Property porcentaje_comercio As Decimal
    Public Property porcentaje_tarjeta As Decimal
    Public Property tarjeta_banco_id As Integer
    Public Property tarjeta_cobro_id As Integer
    Public Property tarjeta_promocion_id As Integer
    Public Property tope_cliente As String
    Public Property vencimiento As Date
    ''' <summary>El cupón y su lote ("cupón/lote").</summary>
    Public ReadOnly Property v_cuponLote As String
        Get
            ' The & operator converts cupon and treats a Nothing lote as empty, so cupon 123 with
            ' lote "45" gives "123/45" and with no lote gives "123/".
            Return cupon & "/" & lote
        End Get
    End Property

End Class
