Imports MySql.Data.MySqlClient

Partial Public Class recibo
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Resolved and assigned through the pto_vta_id key.
    ''' </summary>
    Public Property PtoVta As pto_vta
        Get
            Return Ref(Of pto_vta)(NameOf(pto_vta_id))
        End Get
        Set(value As pto_vta)
            SetRef(NameOf(pto_vta_id), value)
        End Set
    End Property
    Public Property anulado As Integer
    Public Property cliente_id As Integer
    Public Property comunicacion_linea_id As Integer
    Public Property conciliado As Boolean
    Public Property fechahora As Date
    ''' <summary>
    ''' The payments keyed by recibo_id. v_total sums them.
    ''' </summary>
    Public Property lst_Pago As List(Of pago)
        Get
            Return RefList(Of pago)("recibo_id")
        End Get
        Set(value As List(Of pago))
            SetCache(value)
        End Set
    End Property
    ''' <summary>
    ''' The lines keyed by recibo_id. recibo_linea.Recibo resolves back through the same column.
    ''' </summary>
    Public Property lst_ReciboLinea As List(Of recibo_linea)
        Get
            Return RefList(Of recibo_linea)("recibo_id")
        End Get
        Set(value As List(Of recibo_linea))
            SetCache(value)
        End Set
    End Property
    Public Property nro_recibo As Integer
    Public Property observaciones As String
    Public Property pto_vta_id As Integer
    Public Property sucursal_id As Integer
    Public Property tipo As String
    Public Property tipo_recibo As String
    Public Property usuario_id As Integer
    Public Property lst_ReciboCaracteristica As List(Of recibo_caracteristica)
        Get
            Return RefList(Of recibo_caracteristica)("recibo_id")
        End Get
        Set(value As List(Of recibo_caracteristica))
            SetCache(value)
        End Set
    End Property

    ''' <summary>El total cobrado: los pagos no borrados, en pesos.</summary>
    Public ReadOnly Property v_total As Decimal
        Get
            ' Payments marked "D" are left out. For pagos of 100, 50 (marked D) and 30 the total
            ' is 130. With no payments the Sum is 0.
            Return lst_Pago.Where(Function(p) p.EstadoFila <> "D").Sum(Function(p) p.v_total)
        End Get
    End Property

    ''' <summary>
    ''' An alias for fechahora, not a column of its own. Setting it replaces fechahora including its
    ''' time part, and reading it returns the time as well.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property fecha As Date
        Get
            Return fechahora
        End Get
        Set(value As Date)
            fechahora = value
        End Set
    End Property

    ''' <summary>The process whose journal lines make the receipt's accounting entry.</summary>
    Public Property proceso_id As Integer
    ''' <summary>
    ''' Loads the receipts whose proceso_id is in ids, using the connection given.
    ''' </summary>
    Public Shared Function FillListByProcesoIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of recibo)
        Return FillListBy(Of recibo)(conn, "proceso_id", ids)
    End Function

End Class
