' Models that gather order quantities for a product. PedidoLineaAuxiliar holds the ordered,
' exchange and promotion quantities of one line, plus a "to take out" amount for each, which its
' setter checks against the matching quantity. ProductoResumen groups a product with its orders
' and order lines. It works out the ordered, exchange and promotion totals by sorting the lines
' into those classes and summing their quantities. Its object and list getters create an empty
' instance on first read, so callers never get Nothing from them.
Imports modEntities

Public Class PedidoLineaAuxiliar

    Private _vPedido As Decimal
    Private _vPedido1 As Decimal
    Private _vPedido2 As Decimal
    Private _vKilogramos As Decimal
    Private _vPedidoASacar As Decimal
    Private _vCambio As Decimal
    Private _vBultos As Decimal
    Private _vCambioASacar As Decimal
    Private _vPromocion As Decimal
    Private _vPromocionASacar As Decimal
    Private _vPromedioVentasSemanales As Decimal
    Private _vSemanasDadoDeAlta As Integer
    Private _vMagnitud As String

    Public Property vPedido As Decimal
        Get
            Return _vPedido
        End Get
        Set(ByVal value As Decimal)
            _vPedido = value
        End Set
    End Property

    Public Property vKilogramos As Decimal
        Get
            Return _vKilogramos
        End Get
        Set(ByVal value As Decimal)
            _vKilogramos = value
        End Set
    End Property

    ''' <summary>
    ''' The check reads the current vPedido, so set vPedido first; changing vPedido later does not
    ''' recheck this value. With vPedido = 10: 3.7 stores 3, 12 stores 0 (it is not capped to 10),
    ''' and -1 stores 0.
    ''' </summary>
    Public Property vPedidoASacar As Decimal
        Get
            Return _vPedidoASacar
        End Get
        Set(ByVal value As Decimal)
            If vPedido < value Then
                _vPedidoASacar = 0
            ElseIf value < 0 Then
                _vPedidoASacar = 0
            Else
                _vPedidoASacar = Math.Truncate(value)
            End If
        End Set
    End Property

    Public Property vPromocion As Decimal
        Get
            Return _vPromocion
        End Get
        Set(ByVal value As Decimal)
            _vPromocion = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule as vPedidoASacar, checked against the current vPromocion. Any value above it or
    ''' below zero stores 0, and any other value drops its fractional part.
    ''' </summary>
    Public Property vPromocionASacar As Decimal
        Get
            Return _vPromocionASacar
        End Get
        Set(ByVal value As Decimal)
            If vPromocion < value Then
                _vPromocionASacar = 0
            ElseIf value < 0 Then
                _vPromocionASacar = 0
            Else
                _vPromocionASacar = Math.Truncate(value)
            End If
        End Set
    End Property

    Public Property vCambio As Decimal
        Get
            Return _vCambio
        End Get
        Set(ByVal value As Decimal)
            _vCambio = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule, checked against the current vCambio. For example, with vCambio = 4, a value of
    ''' 4.9 stores 0 because it exceeds 4, while 4 stores 4.
    ''' </summary>
    Public Property vCambioASacar As Decimal
        Get
            Return _vCambioASacar
        End Get
        Set(ByVal value As Decimal)
            If vCambio < value Then
                _vCambioASacar = 0
            ElseIf value < 0 Then
                _vCambioASacar = 0
            Else
                _vCambioASacar = Math.Truncate(value)
            End If
        End Set
    End Property

    Public Property vBultos As Decimal
        Get
            Return _vBultos
        End Get
        Set(ByVal value As Decimal)
            _vBultos = value
        End Set
    End Property

    Public Property vPromedioVentasSemanales As Decimal
        Get
            Return _vPromedioVentasSemanales
        End Get
        Set(ByVal value As Decimal)
            _vPromedioVentasSemanales = value
        End Set
    End Property

    Public Property vSemanasDadoDeAlta As Integer
        Get
            Return _vSemanasDadoDeAlta
        End Get
        Set(ByVal value As Integer)
            _vSemanasDadoDeAlta = value
        End Set
    End Property
    Public Property vMagnitud As String
        Get
            Return _vMagnitud
        End Get
        Set(ByVal value As String)
            _vMagnitud = value
        End Set
    End Property
    ''' <summary>
    ''' These auto-properties have no validation and start as 0 or Nothing until assigned.
    ''' </summary>
    Public Property cliente_sucursal_id As Integer


    Public Property vCliente As String


    Public Property vDireccion As String

End Class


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
            ' The object is created on the first read, so code such as Producto.id is safe even
            ' after the property has been set to Nothing.
            If _Producto Is Nothing Then _Producto = New producto
            Return _Producto
        End Get

        Set(value As producto)
            _Producto = value
        End Set
    End Property

    Public Property ProductoCantidad As producto_cantidad
        Get
            If _ProductoCantidad Is Nothing Then _ProductoCantidad = New producto_cantidad
            Return _ProductoCantidad
        End Get
        Set(value As producto_cantidad)
            _ProductoCantidad = value
        End Set
    End Property


    ''' <summary>
    ''' Like the other list properties, this returns a new empty list when none is set. Code that
    ''' adds to the returned list changes the list this object stores.
    ''' </summary>
    Public Property LstPedidos As List(Of pedido)
        Get
            If _LstPedidos Is Nothing Then _LstPedidos = New List(Of pedido)
            Return _LstPedidos
        End Get
        Set(value As List(Of pedido))
            _LstPedidos = value
        End Set
    End Property


    Public Property LstPedidoLineas As List(Of pedido_linea)
        Get
            If _LstPedidoLinea Is Nothing Then _LstPedidoLinea = New List(Of pedido_linea)
            Return _LstPedidoLinea
        End Get
        Set(value As List(Of pedido_linea))
            _LstPedidoLinea = value
        End Set
    End Property

    Public Property CantidadPedida As Decimal
        Get
            Return _CantidadPedida
        End Get
        Set(value As Decimal)
            _CantidadPedida = value
        End Set
    End Property

    Public Property CantidadAFacturar As Decimal
        Get
            Return _CantidadAFacturar
        End Get
        Set(value As Decimal)
            _CantidadAFacturar = value
        End Set
    End Property

    Public Property CantidadSeleccionada As Decimal
        Get
            Return _CantidadSeleccionada
        End Get
        Set(value As Decimal)
            _CantidadSeleccionada = value
        End Set
    End Property

    Public Property cliente_sucursal_id As Integer
        Get
            Return _cliente_sucursal_id
        End Get
        Set(value As Integer)
            _cliente_sucursal_id = value
        End Set
    End Property
    Public Property zona_id As Integer
        Get
            Return _zona_id
        End Get
        Set(value As Integer)
            _zona_id = value
        End Set
    End Property
    Public Property ClienteSucursal As String
        Get
            Return _ClienteSucursal
        End Get
        Set(value As String)
            _ClienteSucursal = value
        End Set
    End Property
    Public Property Zona As String
        Get
            Return _Zona
        End Get
        Set(value As String)
            _Zona = value
        End Set
    End Property
    ''' <summary>
    ''' LstPedidoLineas is not assigned here; its getter creates the list the first time it is read.
    ''' </summary>
    Public Sub New()
        Me.Producto = New producto()
        Me.ProductoCantidad = New producto_cantidad
        Me.LstPedidos = New List(Of pedido)
        Me.CantidadPedida = 0
        Me.CantidadAFacturar = 0
        Me.CantidadSeleccionada = 0
    End Sub

    Public ReadOnly Property v_ProductoDescripcion As String
        Get
            ' A product whose id is 0 or less, such as the default one from the constructor, gives
            ' an empty description.
            Return If(Me.Producto.id > 0, Me.Producto.vCod_BarDescMarca, "")
        End Get
    End Property

    Public ReadOnly Property vPedido As Decimal
        Get
            ' Only lines with a positive producto_id that are not exchanges and have a promotion
            ' below 100 count here. Lines at exactly 100 go to vPromocion instead. Each quantity
            ' passes through CInt before the sum, which rounds halves to even: 2.5 adds 2, while
            ' 3.5 adds 4.
            Dim result = Me.LstPedidoLineas.Sum(Function(x) CInt(IIf(x.producto_id > 0 AndAlso x.vAdicPorcPromocion < 100 AndAlso x.vEsCambio = False, x.cantidad, 0)))
            Return result
        End Get

    End Property

    Public ReadOnly Property vCambio As Decimal
        Get
            ' Every exchange line counts here, whatever its product id or promotion percentage.
            ' Quantities are rounded to whole numbers in the same way as in vPedido.
            Dim result As Decimal = Me.LstPedidoLineas.Sum(Function(x) CInt(IIf(x.vEsCambio = True, x.cantidad, 0)))
            Return result

        End Get

    End Property

    Public ReadOnly Property vPromocion As Decimal
        Get
            ' A line counts here only when its promotion is exactly 100 and it is not an exchange;
            ' producto_id is not checked. For example, lines of 5 at 100% and 2 at 50% give 5
            ' here, and the 2 goes to vPedido.
            Dim result As Decimal = Me.LstPedidoLineas.Sum(Function(x) CInt(IIf(x.vAdicPorcPromocion = 100 AndAlso x.vEsCambio = False, x.cantidad, 0)))
            Return result

        End Get

    End Property

    Public ReadOnly Property vStockDisponible As Integer
        Get
            ' Reads only the first line's v_ProductoStock, so it assumes every line in the summary
            ' shares the same product stock. At least one line must exist, because with none
            ' FirstOrDefault returns Nothing before the member is read.
            Return Convert.ToInt32(Me.LstPedidoLineas.FirstOrDefault().v_ProductoStock)
        End Get

    End Property


End Class
