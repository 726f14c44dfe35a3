''' <summary>Una existencia de producto a elegir: por cantidad en un depósito (producto_cantidad) o una unidad de stock individual (producto_stk).</summary>
Public Class npProductoExistencia

    Public Property Producto As producto
    Public Property ProductoCantidad As producto_cantidad
    Public Property ProductoStk As producto_stk
    Public Property cantidad As Decimal
    Public Property deposito_id As Integer
    Public Property seleccionada As Boolean

    Public Sub New()
    End Sub

    Public Sub New(pc As producto_cantidad)
        ProductoCantidad = pc
        Producto = pc.Producto
        deposito_id = pc.deposito_id
        cantidad = pc.cantidad
    End Sub

    Public Sub New(ps As producto_stk, cantidad As Decimal)
        ProductoStk = ps
        Producto = ps.Producto
        deposito_id = ps.vUltimoDeposito.id
        Me.cantidad = cantidad
    End Sub
    Public Property esIndicacion As Boolean

    ''' <summary>El id del producto; asignar otro id lee ese producto.</summary>
    Public Property producto_id As Integer
        Get
            Return If(Producto Is Nothing, 0, Producto.id)
        End Get
        Set(value As Integer)
            If value = producto_id Then Return
            Producto = New producto
            If value <> 0 Then Producto.Fill(value, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
        End Set
    End Property

    Public ReadOnly Property producto_stk_id As Integer
        Get
            Return If(ProductoStk Is Nothing, 0, ProductoStk.id)
        End Get
    End Property

    ''' <summary>El depósito de la existencia.</summary>
    Public Property Deposito As deposito
        Get
            Return ClsEnumerados.Instancia.lst_DepositoSucursal.Find(Function(d) d.id = deposito_id)
        End Get
        Set(value As deposito)
            deposito_id = If(value Is Nothing, 0, value.id)
        End Set
    End Property

    Public ReadOnly Property vDescripcion As String
        Get
            Return If(Producto Is Nothing, "", Producto.descripcion)
        End Get
    End Property

    ''' <summary>El código web del producto (adicional id_web).</summary>
    Public ReadOnly Property vIdWeb As String
        Get
            Return If(Producto Is Nothing, "", Producto.getAdicional("id_web"))
        End Get
    End Property

    ''' <summary>Las unidades de stock que ya usan las líneas de la factura, para no elegirlas otra vez.</summary>
    Public Shared Function GetBlackList(f As factura) As List(Of npProductoExistencia)
        Return f.lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D" AndAlso l.producto_stk_id > 0).Select(Function(l) New npProductoExistencia(l.Producto_stk, 1)).ToList
    End Function

    ''' <summary>Las unidades de stock que ya tiene el contrato, para no elegirlas otra vez.</summary>
    Public Shared Function GetBlackList(c As contrato) As List(Of npProductoExistencia)
        Return c.lstContratoProductoStk.Where(Function(l) l.EstadoFila <> "D" AndAlso l.producto_stk_id > 0).Select(Function(l) New npProductoExistencia(l.ProductoStk, 1)).ToList
    End Function
End Class
