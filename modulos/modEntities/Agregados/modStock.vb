''' <summary>Una existencia de producto a elegir: por cantidad en un depósito (producto_cantidad) o una unidad de stock individual (producto_stk).</summary>
Partial Public Class npProductoExistencia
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

Partial Public Class producto
    Public Property precio_vta As Decimal
    Public Property fecha_baja As Date

    Public ReadOnly Property vDadoDeBajo As Boolean
        Get
            Return fecha_baja <> Date.MinValue AndAlso fecha_baja <= Date.Now
        End Get
    End Property

    Public ReadOnly Property vPrecioVta As Decimal
        Get
            Return precio_vta
        End Get
    End Property

    ''' <summary>La existencia del producto en el depósito (nueva, en cero, si no tiene).</summary>
    Public Function v_ProductoCantidadSucursalDeposito(deposito_id As Integer) As producto_cantidad
        Dim pc = FillListBy(Of producto_cantidad)(Nothing, "producto_id", id, "deposito_id", deposito_id).FirstOrDefault
        If pc Is Nothing Then pc = New producto_cantidad With {.producto_id = id, .deposito_id = deposito_id}
        pc.Producto = Me
        Return pc
    End Function
End Class

Partial Public Class producto_cantidad
    <TablaDB.NoColumna> Public Property v_factura_linea_id As Integer
    <TablaDB.NoColumna> Public Property v_prefactura_linea_id As Integer
    <TablaDB.NoColumna> Public Property v_CantidadSeleccionada As Decimal

    ''' <summary>Suma la cantidad (negativa resta) a la existencia del producto en el depósito, creándola si no existe.</summary>
    Public Shared Sub ActualizarStkCantidad(conn As MySql.Data.MySqlClient.MySqlConnection, trn As MySql.Data.MySqlClient.MySqlTransaction,
                                            producto_id As Integer, cantidad As Decimal, deposito_id As Integer)
        Dim pc = FillListBy(Of producto_cantidad)(conn, "producto_id", producto_id, "deposito_id", deposito_id).FirstOrDefault
        If pc Is Nothing Then
            pc = New producto_cantidad With {.producto_id = producto_id, .deposito_id = deposito_id, .cantidad = cantidad}
            pc.Insert(conn, trn)
        Else
            pc.cantidad += cantidad
            pc.Update(conn, trn)
        End If
    End Sub
End Class

''' <summary>Movimiento de stock por cantidad: producto, depósito, cantidad (+ingreso, -egreso), estado y comprobante.</summary>
Partial Public Class movimiento_cantidad
    Inherits TablaDB.ClsEntidadAbstract

    Public Property prefactura_id As Integer
    Public Property contrato_id As Integer
End Class

''' <summary>Estado (motivo) de un movimiento de stock dentro de su tipo (INGRESO o EGRESO).</summary>
Partial Public Class movimiento_estado
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
    Public Property tipo As String

    ''' <summary>El id del estado de ese nombre y tipo; lo crea si no existe.</summary>
    Public Shared Function getIdEstado(nombre As String, tipo As String) As Integer
        Dim e = FillListBy(Of movimiento_estado)(Nothing, "nombre", nombre, "tipo", tipo).FirstOrDefault
        If e IsNot Nothing Then Return e.id
        e = New movimiento_estado With {.nombre = nombre, .tipo = tipo}
        Return e.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
    End Function
End Class

Partial Public Class producto_stk

    Public ReadOnly Property vUltimoDeposito As deposito
        Get
            Return Ref(Of deposito)("deposito_id")
        End Get
    End Property
End Class

Partial Public Class deposito
    Public Property sucursal_id As Integer
End Class

Partial Public Class remito
    Public Property fecha As Date
    Public Property entidad_id As Integer
    Public Property sucursal_id As Integer
    Public Property proveedor_id As Integer

    Public ReadOnly Property vTieneLineasSinFacturar As Boolean
        Get
            Return lst_RemitoLinea.Exists(Function(l) Not l.vEstaAnulada AndAlso l.factura_linea_id = 0)
        End Get
    End Property
End Class

Partial Public Class remito_linea
    Public Property deposito_id As Integer
    Public Property anulada As Date

    Public ReadOnly Property vEstaAnulada As Boolean
        Get
            Return anulada <> Date.MinValue
        End Get
    End Property
End Class

Partial Public Class factura_linea
    <TablaDB.NoColumna> Public Property v_deposito_id As Integer
    <TablaDB.NoColumna> Public Property v_PendienteStock As Boolean
End Class

Partial Public Class promocion
    Public Property fecha_baja As Date

    Public ReadOnly Property vDadaDeBaja As Boolean
        Get
            Return fecha_baja <> Date.MinValue
        End Get
    End Property

End Class

Partial Public Class orden_entrega
    Public ReadOnly Property vEstaAnulada As Boolean
        Get
            Return anulada
        End Get
    End Property
End Class

Partial Public Class orden_entrega_linea
    Public Property cantidad_entregada As Decimal

    Public ReadOnly Property v_CantidadPendienteEntrega As Decimal
        Get
            Return If(anulada, 0D, cantidad - cantidad_entregada)
        End Get
    End Property
End Class
