Imports MySql.Data.MySqlClient

Partial Public Class orden
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Cliente, ClienteSucursal and Vehiculo read through Ref and write through SetRef using the
    ''' name of their integer id column, so that column is the key they go through.
    ''' </summary>
    Public Property Cliente As cliente
        Get
            Return Ref(Of cliente)(NameOf(cliente_id))
        End Get
        Set(value As cliente)
            SetRef(NameOf(cliente_id), value)
        End Set
    End Property
    Public Property ClienteSucursal As cliente_sucursal
        Get
            Return Ref(Of cliente_sucursal)(NameOf(cliente_sucursal_id))
        End Get
        Set(value As cliente_sucursal)
            SetRef(NameOf(cliente_sucursal_id), value)
        End Set
    End Property
    Public Property Vehiculo As vehiculo
        Get
            Return Ref(Of vehiculo)(NameOf(vehiculo_id))
        End Get
        Set(value As vehiculo)
            SetRef(NameOf(vehiculo_id), value)
        End Set
    End Property
    Public Property cliente_id As Integer
    Public Property cliente_sucursal_id As Integer
    ''' <summary>
    ''' Each child list of the orden comes from RefList by the column orden_id, and a list assigned
    ''' through the setter only goes to SetCache.
    ''' </summary>
    Public Property lst_OrdenProducto_stk As List(Of orden_producto_stk)
        Get
            Return RefList(Of orden_producto_stk)("orden_id")
        End Get
        Set(value As List(Of orden_producto_stk))
            SetCache(value)
        End Set
    End Property
    Public Property lst_OrdenTrabajo As List(Of orden_trabajo)
        Get
            Return RefList(Of orden_trabajo)("orden_id")
        End Get
        Set(value As List(Of orden_trabajo))
            SetCache(value)
        End Set
    End Property
    Public Property nro_orden As Integer
    ''' <summary>
    ''' Not a table column: the text is kept under the adicional key condicion_venta and is read and
    ''' written as a String.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vCondicionVentaAdic As String
        Get
            Return getAdicional("condicion_venta")
        End Get
        Set(value As String)
            setAdicional("condicion_venta", value)
        End Set
    End Property
    Public Property vehiculo_id As Integer
    Public Property facturada As Boolean
    Public Property lst_FacturaLinea As List(Of factura_linea)
        Get
            Return RefList(Of factura_linea)("orden_id")
        End Get
        Set(value As List(Of factura_linea))
            SetCache(value)
        End Set
    End Property
    Public Property lst_OrdenCaracteristica As List(Of orden_caracteristica)
        Get
            Return RefList(Of orden_caracteristica)("orden_id")
        End Get
        Set(value As List(Of orden_caracteristica))
            SetCache(value)
        End Set
    End Property
    Public Property sucursal_id As Integer
    Public Property lst_OrdenLinea As List(Of orden_linea)
        Get
            Return RefList(Of orden_linea)("orden_id")
        End Get
        Set(value As List(Of orden_linea))
            SetCache(value)
        End Set
    End Property

    ''' <summary>El estado actual: el de la última línea de estado.</summary>
    Public ReadOnly Property v_Estado As String
        Get
            ' Sorts on every read by fechahora, then by id to break ties, and takes the last line.
            ' Lines at 10:00 with id 5 "ABIERTA" and id 7 "CERRADA" give "CERRADA", and a later
            ' fechahora wins over any id.
            Dim ultima = lst_OrdenLinea.OrderBy(Function(l) l.fechahora).ThenBy(Function(l) l.id).LastOrDefault
            ' An orden with no lines yields an empty string rather than Nothing.
            Return If(ultima Is Nothing, "", ultima.estado)
        End Get
    End Property
End Class
