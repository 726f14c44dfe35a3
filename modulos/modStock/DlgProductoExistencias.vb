Imports modEntities

''' <summary>
''' Busca y elige existencias de productos: por cantidad en un depósito (producto_cantidad) y unidades de stock individual
''' sin vender (producto_stk), salvo las de la lista negra. Tag: la lista de npProductoExistencia elegidas, con la cantidad
''' que toma cada una (hasta completar la cantidad pedida).
''' </summary>
Public Class DlgProductoExistencias
    Inherits DlgBuscar

    ''' <summary>
    ''' Existences already taken elsewhere, which the search must hide.
    ''' </summary>
    Private ReadOnly _blackList As List(Of npProductoExistencia)
    Private ReadOnly _deposito_id As Integer
    Private ReadOnly _permiteSinStock As Boolean
    Private ReadOnly _cantidad As Decimal

    Public Sub New(blackList As List(Of npProductoExistencia), multiple As Boolean, buscar As String, buscarAlAbrir As Boolean, deposito As deposito,
                   incluirStk As Boolean, soloDisponibles As Boolean, mostrarObservaciones As Boolean, permiteSinStock As Boolean, esVenta As Boolean,
                   cantidad As Decimal, rubro As rubro, soloFavoritos As Boolean, soloBalanza As Boolean, marca As marca, lista_precio_id As Integer,
                   soloPrecioMayorCero As Boolean, soloLotes As Boolean, observacion As String, soloConFoto As Boolean)
        Text = "Existencias de productos"
        ' Nothing becomes an empty list, so EnListaNegra can always call Exists on it.
        _blackList = If(blackList, New List(Of npProductoExistencia))
        _deposito_id = If(deposito Is Nothing, 0, deposito.id)
        _permiteSinStock = permiteSinStock
        _cantidad = If(cantidad > 0, cantidad, 1D)
        ' With multiple selection the user can pick several rows, and Resultado spreads the
        ' requested quantity over them.
        dgvResultados.MultiSelect = multiple
        txtBuscar.Text = buscar
    End Sub

    ''' <summary>
    ''' A stock unit is hidden when the list has the same producto_stk id. A quantity row is hidden
    ''' only when a listed entry for the same producto_cantidad takes at least its whole quantity:
    ''' for a lot of 10, an entry of 4 keeps it visible and an entry of 10 hides it. Ids of 0 never
    ''' match.
    ''' </summary>
    Private Function EnListaNegra(pe As npProductoExistencia) As Boolean
        Return _blackList.Exists(Function(b) (pe.ProductoStk IsNot Nothing AndAlso pe.ProductoStk.id > 0 AndAlso b.ProductoStk IsNot Nothing AndAlso b.ProductoStk.id = pe.ProductoStk.id) OrElse
                                             (pe.ProductoCantidad IsNot Nothing AndAlso pe.ProductoCantidad.id > 0 AndAlso b.ProductoCantidad IsNot Nothing AndAlso b.ProductoCantidad.id = pe.ProductoCantidad.id AndAlso b.cantidad >= pe.ProductoCantidad.cantidad))
    End Function

    Protected Overrides Function Buscar(texto As String) As List(Of KeyValuePair(Of Object, Object))
        Dim lst As New List(Of npProductoExistencia)
        For Each pc In DlgProductoCantidad.Existencias(texto, _deposito_id, Not _permiteSinStock)
            lst.Add(New npProductoExistencia(pc))
        Next
        ' Individual units are searched only for products flagged es_producto_stk; each unsold
        ' unit becomes a row with quantity 1.
        Dim productosStk = DlgProducto.BuscarProductos(texto, 0, 0).FindAll(Function(p) p.es_producto_stk)
        If productosStk.Count > 0 Then
            For Each ps In producto_stk.FillListWhere(Of producto_stk)(ClsVariablesSesion.Instancia.getConn, "producto_id IN (@p0) AND NOT vendido",
                                                                       productosStk.Select(Function(p) p.id).ToList)
                lst.Add(New npProductoExistencia(ps, 1D))
            Next
        End If
        ' Available shows 1 for a single unit and the deposit quantity otherwise.
        Return lst.FindAll(Function(pe) Not EnListaNegra(pe)).
            Select(Function(pe) New KeyValuePair(Of Object, Object)(pe, New With {.Codigo = pe.Producto.cod_bar, .Descripcion = pe.Producto.descripcion,
                .Deposito = pe.deposito_id, .Disponible = If(pe.ProductoStk IsNot Nothing AndAlso pe.ProductoStk.id > 0, 1D, pe.ProductoCantidad.cantidad)})).ToList
    End Function

    ''' <summary>
    ''' Rows arrive in grid order and each takes what it can until the request is covered: a request
    ''' of 5 over rows with 3 and 4 takes 3 and then 2, and a third row is never reached.
    ''' </summary>
    Protected Overrides Function Resultado(elegidos As List(Of Object)) As Object
        Dim resto = _cantidad
        Dim lst As New List(Of npProductoExistencia)
        For Each pe As npProductoExistencia In elegidos
            If resto <= 0 Then Exit For
            Dim disponible = If(pe.ProductoStk IsNot Nothing AndAlso pe.ProductoStk.id > 0, 1D, pe.ProductoCantidad.cantidad)
            ' With stock shortages allowed and a single row, that row takes the whole request, so
            ' a request of 5 on a row with 2 available takes 5.
            Dim toma = If(_permiteSinStock AndAlso elegidos.Count = 1, resto, Math.Min(resto, disponible))
            ' Rows with nothing available are skipped, not marked as selected.
            If toma <= 0 Then Continue For
            pe.cantidad = toma
            pe.seleccionada = True
            resto -= toma
            lst.Add(pe)
        Next
        If lst.Count = 0 Then
            MessageBox.Show("No hay stock disponible en lo elegido.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Returning Nothing keeps the dialog open so the user can choose again.
            Return Nothing
        End If
        Return lst
    End Function
End Class
