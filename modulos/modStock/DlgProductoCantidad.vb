Imports modEntities

''' <summary>
''' Busca y elige la existencia de un producto en un depósito (o en todos). Tag: el producto_cantidad, con su Producto y
''' la cantidad pedida en v_CantidadSeleccionada.
''' </summary>
Public Class DlgProductoCantidad
    Inherits DlgBuscar

    ''' <summary>
    ''' Zero means every deposit, because Existencias skips the deposit filter when it gets 0.
    ''' </summary>
    Private ReadOnly _deposito_id As Integer
    Private ReadOnly _soloConStock As Boolean
    Private ReadOnly _cantidad As Decimal

    Public Sub New(deposito As deposito, deposito_id As Integer, lista_precio As lista_precio, codigo As String, descripcion As String,
                   permiteSinStock As Boolean, cantidad As Decimal, tipo As String, rubro As rubro, soloFavoritos As Boolean,
                   observacion As String, soloBalanza As Boolean, multiple As Boolean)
        Text = "Productos en depósito"
        ' A deposit object, when given, wins over the plain id.
        _deposito_id = If(deposito IsNot Nothing, deposito.id, deposito_id)
        _soloConStock = Not permiteSinStock
        ' A quantity of zero or less becomes 1, so a call with 0 asks for 1 unit.
        _cantidad = If(cantidad > 0, cantidad, 1D)
        ' Setting the text raises TextChanged, which runs the search, so the fields the search
        ' reads are assigned before this line.
        txtBuscar.Text = If(String.IsNullOrEmpty(codigo), descripcion, codigo)
    End Sub

    Protected Overrides Function Buscar(texto As String) As List(Of KeyValuePair(Of Object, Object))
        Return Existencias(texto, _deposito_id, _soloConStock).
            Select(Function(pc) New KeyValuePair(Of Object, Object)(pc, New With {.Codigo = pc.Producto.cod_bar, .Descripcion = pc.Producto.descripcion,
                                                                                  .Deposito = pc.deposito_id, .Stock = pc.cantidad})).ToList
    End Function

    Protected Overrides Function Resultado(elegidos As List(Of Object)) As Object
        ' Only the first chosen row is used, even if several were selected; it carries the
        ' requested quantity back to the caller.
        Dim pc = CType(elegidos.First, producto_cantidad)
        pc.v_CantidadSeleccionada = _cantidad
        Return pc
    End Function

    ''' <summary>Existencias (producto_cantidad) de los productos que coinciden con el texto, en el depósito (0 = todos).</summary>
    Friend Shared Function Existencias(texto As String, deposito_id As Integer, soloConStock As Boolean) As List(Of producto_cantidad)
        ' Products are matched by barcode or description with no rubro or marca filter, up to 200,
        ' and those dado de baja are dropped.
        Dim productos = DlgProducto.BuscarProductos(texto, 0, 0)
        ' No products means no rows, and the query is never run with an empty id list.
        If productos.Count = 0 Then Return New List(Of producto_cantidad)
        ' The whole id list is passed as @p0 for the IN clause; soloConStock also drops existences
        ' whose quantity is not above zero.
        Dim lst = producto_cantidad.FillListWhere(Of producto_cantidad)(ClsVariablesSesion.Instancia.getConn,
            "producto_id IN (@p0) AND (@p1 = 0 OR deposito_id = @p1)" & If(soloConStock, " AND cantidad > 0", ""),
            productos.Select(Function(p) p.id).ToList, deposito_id)
        For Each pc In lst
            ' Each row gets its product from the search result, so the grid and the sort below can
            ' read its barcode and description.
            pc.Producto = productos.Find(Function(p) p.id = pc.producto_id)
        Next
        Return lst.OrderBy(Function(pc) pc.Producto.descripcion).ToList
    End Function
End Class
