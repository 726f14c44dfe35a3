Imports MySql.Data.MySqlClient

Partial Public Class pedido
    Inherits TablaDB.ClsEntidadAbstract

    Public Property ClienteSucursal As cliente_sucursal
        Get
            Return Ref(Of cliente_sucursal)(NameOf(cliente_sucursal_id))
        End Get
        Set(value As cliente_sucursal)
            SetRef(NameOf(cliente_sucursal_id), value)
        End Set
    End Property
    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property
    Public Property cliente_sucursal_id As Integer
    Public Property fechahora As Date
    Public Property nro_comprobante As Integer
    Public Property observaciones As String
    Public Property sucursal_id As Integer
    Public Property usuario_id As Integer
    ''' <summary>
    ''' A second usuario key besides usuario_id; v_VendedorAyN resolves it.
    ''' </summary>
    Public Property vendedor_id As Integer
    Public Property lst_Pedido_linea As List(Of pedido_linea)
        Get
            Return RefList(Of pedido_linea)("pedido_id")
        End Get
        Set(value As List(Of pedido_linea))
            SetCache(value)
        End Set
    End Property

    Public ReadOnly Property vTotalPedido As Decimal
        Get
            ' Lines whose EstadoFila is "D" are left out. Each remaining line adds cantidad ×
            ' precio − bonificacion with no rounding, for example 2 × 50 − 10 = 90.
            Return lst_Pedido_linea.Where(Function(l) l.EstadoFila <> "D").Sum(Function(l) l.cantidad * l.precio - l.bonificacion)
        End Get
    End Property

    Public ReadOnly Property v_ClienteAyn As String
        Get
            ' Goes through two references, ClienteSucursal and then its Cliente.
            Return ClienteSucursal.Cliente.ApeyNom
        End Get
    End Property

    ''' <summary>El nombre del vendedor del pedido.</summary>
    Public ReadOnly Property v_VendedorAyN As String
        Get
            ' With no vendedor, the name is empty and no usuario is resolved. Otherwise Ref reads
            ' vendedor_id, which resolves a different usuario from the Usuario property.
            Return If(vendedor_id > 0, Ref(Of usuario)(NameOf(vendedor_id)).ApeyNom, "")
        End Get
    End Property

    ''' <summary>La zona de la sucursal del cliente.</summary>
    Public ReadOnly Property v_Zona As String
        Get
            Return ClienteSucursal.vZonaNombre
        End Get
    End Property

    ''' <summary>Los números de las facturas de las líneas del pedido.</summary>
    Public ReadOnly Property vNroFactura As String
        Get
            Return Cache(Function()
                             ' Unlike in vTotalPedido, lines with EstadoFila "D" still count here.
                             ' Duplicates collapse, so lines with factura_linea_id 7, 7 and 9 give
                             ' two ids.
                             Dim lineaIds = lst_Pedido_linea.Where(Function(l) l.factura_linea_id > 0).Select(Function(l) l.factura_linea_id).Distinct.ToList
                             ' If no line is facturada, the result is "" and no query runs at all.
                             If lineaIds.Count = 0 Then Return ""
                             ' The first query maps factura lines to their facturas. Distinct lets
                             ' several lines of one factura yield a single number.
                             Dim facturaIds = FillListBy(Of factura_linea)(Nothing, "id", lineaIds).Select(Function(fl) fl.factura_id).Distinct.ToList
                             ' The second query loads those facturas and joins their nro_factura
                             ' values with ", ".
                             Return String.Join(", ", FillListBy(Of factura)(Nothing, "id", facturaIds).Select(Function(f) f.nro_factura))
                         End Function)
        End Get
    End Property

    ''' <summary>Si alguna línea del pedido ya se facturó.</summary>
    Public ReadOnly Property v_TieneFacturas As Boolean
        Get
            ' Counts every line, including those with EstadoFila "D".
            Return lst_Pedido_linea.Any(Function(l) l.factura_linea_id > 0)
        End Get
    End Property

    ''' <summary>Las líneas que faltan facturar.</summary>
    Public ReadOnly Property v_lstPedidoLineaPendiente As List(Of pedido_linea)
        Get
            ' FindAll returns a new list, so adding to or removing from the result leaves
            ' lst_Pedido_linea unchanged.
            Return lst_Pedido_linea.FindAll(Function(l) l.factura_linea_id = 0 AndAlso l.EstadoFila <> "D")
        End Get
    End Property

    ''' <summary>Los pedidos pendientes (ninguna línea facturada, como los lista FillListByFiltrer), de la sucursal (0: todas) y el cliente (0: todos).</summary>
    Public Shared Function FillListNoFacturados(conn As MySqlConnection, sucursal_id As Integer, cliente_sucursal_id As Integer) As List(Of pedido)
        ' A 0 for either id disables that filter. The subquery keeps pedidos whose largest
        ' factura_linea_id is 0, meaning no line is facturada when ids are never negative. A
        ' pedido with no lines has no group and is left out.
        Return FillListWhere(Of pedido)(conn, "(@p0 = 0 OR sucursal_id = @p0) AND (@p1 = 0 OR cliente_sucursal_id = @p1) AND id IN (SELECT pedido_id FROM pedido_linea GROUP BY pedido_id HAVING MAX(factura_linea_id) = 0) ORDER BY nro_comprobante, id",
                                        sucursal_id, cliente_sucursal_id)
    End Function

    ''' <summary>Los pedidos entre las fechas, de la sucursal, del vendedor y del cliente dados (0: todos), en los estados PENDIENTE y/o FACTURADO.</summary>
    Public Shared Function FillListByFiltrer(desde As Date, hasta As Date, sucursal_id As Integer, vendedor_id As Integer, cliente_id As Integer, lstEstados As List(Of String)) As List(Of pedido)
        Dim pendiente = lstEstados.Contains("PENDIENTE")
        Dim facturado = lstEstados.Contains("FACTURADO")
        ' If neither state is selected, an empty list is returned without querying.
        If Not pendiente AndAlso Not facturado Then Return New List(Of pedido)
        ' A cliente_id matches pedidos of any cliente_sucursal belonging to that cliente.
        Dim where = "fechahora >= @p0 AND fechahora < @p1 AND (@p2 = 0 OR sucursal_id = @p2) AND (@p3 = 0 OR vendedor_id = @p3) AND " &
                    "(@p4 = 0 OR cliente_sucursal_id IN (SELECT id FROM cliente_sucursal WHERE cliente_id = @p4))"
        ' Xor adds a filter only when exactly one state is chosen. PENDIENTE keeps pedidos with no
        ' facturada line, including pedidos with no lines at all, and FACTURADO keeps those with
        ' at least one. Choosing both adds no filter.
        If pendiente Xor facturado Then
            where &= If(pendiente, " AND NOT", " AND") & " EXISTS (SELECT 1 FROM pedido_linea l WHERE l.pedido_id = pedido.id AND l.factura_linea_id > 0)"
        End If
        ' Uses the same whole-day half-open range as orden_produccion.FillListByFilters. conn is
        ' Nothing, and the five values fill @p0 to @p4 in order.
        Return FillListWhere(Of pedido)(Nothing, where & " ORDER BY fechahora, id", desde.Date, hasta.Date.AddDays(1), sucursal_id, vendedor_id, cliente_id)
    End Function
End Class
