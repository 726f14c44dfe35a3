' Summarizes one product across a set of orders. It carries the product, its quantity record, the
' orders and their lines, client-branch and zone identifiers and names, and requested, invoiced
' and selected amounts that are set from outside. The object and list properties create an empty
' instance on first read, so callers can add to LstPedidos or LstPedidoLineas without checking for
' Nothing. The read-only totals are recomputed on every read from LstPedidoLineas, which splits
' its lines into regular, free-promotion and exchange quantities; vStockDisponible reads only the
' first line.
Imports modEntities

Public Class ProductoResumen

    Private _Producto As producto
    Private _PromocionLinea As promocion_linea
    Private _ProductoPromocion As producto
    Private _ProductoCantidad As producto_cantidad
    Private _LstPedidos As List(Of pedido)
    Private _LstPedidoLinea As List(Of pedido_linea)
    Private _CantidadPedida As Decimal
    Private _CantidadAFacturar As Decimal
    Private _CantidadSeleccionada As Decimal
    Private _cliente_sucursal_id As Integer
    Private _zona_id As Integer
    Private _ClienteSucursal As String
    Private _Zona As String

    Public Property Producto As producto
        Get
            ' Lazy creation: even after being set to Nothing, the next read returns a new empty
            ' producto instead of Nothing.
            If _Producto Is Nothing Then
                _Producto = New producto
            End If
            Return _Producto
        End Get
        Set(ByVal value As producto)
            _Producto = value
        End Set
    End Property

    Public Property ProductoCantidad As producto_cantidad
        Get
            If _ProductoCantidad Is Nothing Then
                _ProductoCantidad = New producto_cantidad
            End If
            Return _ProductoCantidad
        End Get
        Set(ByVal value As producto_cantidad)
            _ProductoCantidad = value
        End Set
    End Property

    Public Property LstPedidos As List(Of pedido)
        Get
            If _LstPedidos Is Nothing Then
                _LstPedidos = New List(Of pedido)
            End If
            Return _LstPedidos
        End Get
        Set(ByVal value As List(Of pedido))
            _LstPedidos = value
        End Set
    End Property

    Public Property LstPedidoLineas As List(Of pedido_linea)
        Get
            If _LstPedidoLinea Is Nothing Then
                _LstPedidoLinea = New List(Of pedido_linea)
            End If
            Return _LstPedidoLinea
        End Get
        Set(ByVal value As List(Of pedido_linea))
            _LstPedidoLinea = value
        End Set
    End Property

    Public Property CantidadPedida As Decimal
        Get
            Return _CantidadPedida
        End Get
        Set(ByVal value As Decimal)
            _CantidadPedida = value
        End Set
    End Property

    Public Property CantidadAFacturar As Decimal
        Get
            Return _CantidadAFacturar
        End Get
        Set(ByVal value As Decimal)
            _CantidadAFacturar = value
        End Set
    End Property

    Public Property CantidadSeleccionada As Decimal
        Get
            Return _CantidadSeleccionada
        End Get
        Set(ByVal value As Decimal)
            _CantidadSeleccionada = value
        End Set
    End Property

    Public Property cliente_sucursal_id As Integer
        Get
            Return _cliente_sucursal_id
        End Get
        Set(ByVal value As Integer)
            _cliente_sucursal_id = value
        End Set
    End Property

    Public Property zona_id As Integer
        Get
            Return _zona_id
        End Get
        Set(ByVal value As Integer)
            _zona_id = value
        End Set
    End Property

    Public Property ClienteSucursal As String
        Get
            Return _ClienteSucursal
        End Get
        Set(ByVal value As String)
            _ClienteSucursal = value
        End Set
    End Property

    Public Property Zona As String
        Get
            Return _Zona
        End Get
        Set(ByVal value As String)
            _Zona = value
        End Set
    End Property

    Public ReadOnly Property v_ProductoDescripcion As String
        Get
            ' Producto cannot be Nothing here because its getter creates one. An id of 0 or below
            ' counts as no product and yields an empty string.
            If Producto.id > 0 Then
                Return Producto.vCod_BarDescMarca
            Else
                Return ""
            End If

        End Get
    End Property

    Public ReadOnly Property vPedido As Decimal
        Get
            ' Counts lines that have a product, are under 100 percent promotion and are not
            ' exchanges, so free units are already left out. For example, 10 regular units plus a 2-unit
            ' free line give 10. CInt rounds each quantity to the nearest whole, with halves going
            ' to even, so 2.5 counts as 2.
            Return Me.LstPedidoLineas.Sum(Function(x) CInt(IIf(x.producto_id > 0 AndAlso x.vAdicPorcPromocion < 100 AndAlso Not x.vEsCambio, x.cantidad, 0)))
        End Get
    End Property

    Public ReadOnly Property vCambio As Decimal
        Get
            ' Counts every exchange line, whatever its product id or promotion percentage, so an
            ' exchange line is never also counted in vPedido or vPromocion. With lines of 10
            ' regular, 2 free and 3 exchanged units, vPedido is 10, vPromocion is 2 and vCambio is
            ' 3.
            Return Me.LstPedidoLineas.Sum(Function(x) CInt(IIf(x.vEsCambio, x.cantidad, 0)))
        End Get
    End Property

    Public ReadOnly Property vPromocion As Decimal
        Get
            ' Counts only non-exchange lines at exactly 100 percent promotion. A non-exchange line
            ' above 100 percent, or one with no product below 100 percent, falls in none of the
            ' three totals. Each quantity is rounded by CInt, as in vPedido.
            Return Me.LstPedidoLineas.Sum(Function(x) CInt(IIf(x.vAdicPorcPromocion = 100 AndAlso Not x.vEsCambio, x.cantidad, 0)))
        End Get
    End Property

    Public ReadOnly Property vStockDisponible As Integer
        Get
            ' Expects at least one line: with an empty list, FirstOrDefault gives Nothing and
            ' reading v_ProductoStock throws. The stock comes from the first line alone, and lines
            ' after it are not consulted.
            Return Convert.ToInt32(LstPedidoLineas.FirstOrDefault.v_ProductoStock)
        End Get
    End Property

    Public Sub New()
        ' Assigns the lazily created members up front and zeroes the amounts. LstPedidoLineas is
        ' left to its getter, which creates the list on first read.
        Me.Producto = New producto
        Me.ProductoCantidad = New producto_cantidad
        Me.LstPedidos = New List(Of pedido)
        CantidadPedida = 0
        CantidadAFacturar = 0
        CantidadSeleccionada = 0
    End Sub

End Class
