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
End Class
