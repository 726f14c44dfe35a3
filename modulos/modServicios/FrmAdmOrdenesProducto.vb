Imports modEntities

''' <summary>Órdenes de trabajo con productos de un cliente (o de todos): listado con su estado.</summary>
Public Class FrmAdmOrdenesProducto
    Inherits modStock.FrmAdmPestania

    ''' <summary>
    ''' Nothing means every client; only the second constructor sets it.
    ''' </summary>
    Private ReadOnly _cliente As cliente

    Public Sub New(todas As Boolean)
        MyBase.New("Órdenes de Producto")
    End Sub

    Public Sub New(cliente As cliente, todas As Boolean)
        MyBase.New("Órdenes de Producto")
        _cliente = cliente
    End Sub

    Protected Overrides Function Cargar() As List(Of KeyValuePair(Of Object, Object))
        Dim clienteId = If(_cliente Is Nothing, 0, _cliente.id)
        ' The 500-row limit is applied before dropping orders without product lines, so fewer rows
        ' may be listed. Each key is the orden itself, shown with its number, state, billed flag
        ' and product count.
        Return orden.FillListWhere(Of orden)(ClsVariablesSesion.Instancia.getConn, "(@p0 = 0 OR cliente_id = @p0) ORDER BY id DESC LIMIT 500", clienteId).
            FindAll(Function(o) o.lst_OrdenProducto_stk.Count > 0).
            Select(Function(o) New KeyValuePair(Of Object, Object)(o, New With {o.nro_orden, .Estado = o.v_Estado, o.facturada,
                                                                                .Productos = o.lst_OrdenProducto_stk.Count})).ToList
    End Function
End Class
