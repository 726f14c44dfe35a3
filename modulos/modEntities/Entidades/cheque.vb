Imports MySql.Data.MySqlClient

Partial Public Class cheque
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nro_cheque As Integer
    Public Property banco As String
    Public Property fecha_emision As Date
    Public Property importe As Decimal
    Public Property lstChequeMovimiento As List(Of cheque_movimiento)
        Get
            ' RefList returns the movements whose cheque_id points to this cheque. Assigning a
            ' list goes through SetCache.
            Return RefList(Of cheque_movimiento)("cheque_id")
        End Get
        Set(value As List(Of cheque_movimiento))
            SetCache(value)
        End Set
    End Property
    Public Property lst_TransferenciaLinea As List(Of transferencia_linea)
        Get
            Return RefList(Of transferencia_linea)("cheque_id")
        End Get
        Set(value As List(Of transferencia_linea))
            SetCache(value)
        End Set
    End Property
    Public Property pertenece As String
    Public Property rechazado As String
    Public Property vencimiento As Date

    ''' <summary>Los cheques que el cliente entregó en pago de sus comprobantes.</summary>
    Public Shared Function FillListByEntidad(entidad_id As Integer, conn As MySqlConnection) As List(Of cheque)
        ' Goes from cheque_movimiento to its pago, then to that pago's factura, and keeps cheques
        ' whose factura has this entidad_id. Because the IN subquery is used, a cheque with
        ' several matching movements still appears once.
        Return FillListWhere(Of cheque)(conn, "id IN (SELECT cm.cheque_id FROM cheque_movimiento cm JOIN pago p ON p.id = cm.pago_id JOIN factura f ON f.id = p.factura_id WHERE f.entidad_id = @p0) ORDER BY id", entidad_id)
    End Function
    ''' <summary>Si el cheque ya tiene sus datos (número, banco y vencimiento).</summary>
    Public ReadOnly Property vDatosCargados As Boolean
        Get
            ' All three conditions must hold. The number must be above 0. The bank must not be
            ' blank after trimming, and Nothing counts as blank. The due date must be past the
            ' 1900 floor, so an unset Date fails.
            Return nro_cheque > 0 AndAlso If(banco, "").Trim <> "" AndAlso vencimiento > #1/1/1900#
        End Get
    End Property

    ''' <summary>El último movimiento del cheque en la sucursal de la sesión (se puede fijar).</summary>
    <TablaDB.NoColumna>
    Public Property v_UltimoMovimientoSuc As cheque_movimiento
        Get
            ' Sorts the movements newest fechahora first and takes the first one in the session's
            ' current sucursal, or Nothing if there is none there. The result goes through Cache,
            ' and the setter can replace it.
            Return Cache(Function() lstChequeMovimiento.OrderByDescending(Function(x) x.fechahora).FirstOrDefault(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id))
        End Get
        Set(value As cheque_movimiento)
            SetCache(value)
        End Set
    End Property

    Public ReadOnly Property vDetalle As String
        Get
            ' Builds text like "Cheque Nro 123 - X - Vto <short date> - $ 1500.50". importe always
            ' shows two decimals, and the date uses the current culture's short format.
            Return "Cheque Nro " & nro_cheque & " - " & banco & " - Vto " & vencimiento.ToShortDateString & " - $ " & importe.ToString("0.00")
        End Get
    End Property

    Public Property banco_sucursal_cuenta_id As Integer
    Public Property Banco_Sucursal_Cuenta As banco_sucursal_cuenta
        Get
            Return Ref(Of banco_sucursal_cuenta)(NameOf(banco_sucursal_cuenta_id))
        End Get
        Set(value As banco_sucursal_cuenta)
            SetRef(NameOf(banco_sucursal_cuenta_id), value)
        End Set
    End Property

End Class
