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

Partial Public Class cfg_Configuracion
    Public Shared ReadOnly Property Param_USA_VENTA_WEB_SIMPLECOMMERCE As Boolean
        Get
            Return parametro.GetValor("USA VENTA WEB SIMPLECOMMERCE", "0", "1=Sincroniza stock y promociones con la tienda web SimpleCommerce.") = "1"
        End Get
    End Property

    Public Shared ReadOnly Property Param_PRODUCTO_CANTIDAD_CON_DECIMALES As Boolean
        Get
            Return parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "0", "1=Las cantidades de productos admiten decimales.") = "1"
        End Get
    End Property
End Class

Partial Public Class producto
    Public Property cod_bar As String
    Public Property descripcion As String
    Public Property rubro_id As Integer
    Public Property marca_id As Integer
    Public Property es_producto_stk As Boolean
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
    Public Property producto_id As Integer
    Public Property deposito_id As Integer
    Public Property cantidad As Decimal
    <TablaDB.NoColumna> Public Property v_factura_linea_id As Integer
    <TablaDB.NoColumna> Public Property v_prefactura_linea_id As Integer
    <TablaDB.NoColumna> Public Property v_CantidadSeleccionada As Decimal

    Public Property Producto As producto
        Get
            Return Ref(Of producto)("producto_id")
        End Get
        Set(value As producto)
            SetRef("producto_id", value)
        End Set
    End Property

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

    Public Property producto_id As Integer
    Public Property deposito_id As Integer
    Public Property cantidad As Decimal
    Public Property fechahora As Date
    Public Property movimiento_estado_id As Integer
    Public Property usuario_id As Integer
    Public Property factura_id As Integer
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
    Public Property producto_id As Integer
    Public Property cod_bar As String
    Public Property vendido As Boolean
    Public Property deposito_id As Integer

    Public Property Producto As producto
        Get
            Return Ref(Of producto)("producto_id")
        End Get
        Set(value As producto)
            SetRef("producto_id", value)
        End Set
    End Property

    Public ReadOnly Property vUltimoDeposito As deposito
        Get
            Return Ref(Of deposito)("deposito_id")
        End Get
    End Property
End Class

Partial Public Class deposito
    Public Property nombre As String
    Public Property sucursal_id As Integer
End Class

Partial Public Class remito
    Public Property fecha As Date
    Public Property entidad_id As Integer
    Public Property sucursal_id As Integer
    Public Property proveedor_id As Integer
    Public Property anulado As Boolean

    Public Property lst_RemitoLinea As List(Of remito_linea)
        Get
            Return RefList(Of remito_linea)("remito_id")
        End Get
        Set(value As List(Of remito_linea))
            SetCache(value)
        End Set
    End Property

    Public ReadOnly Property vTieneLineasSinFacturar As Boolean
        Get
            Return lst_RemitoLinea.Exists(Function(l) Not l.vEstaAnulada AndAlso l.factura_linea_id = 0)
        End Get
    End Property
End Class

Partial Public Class remito_linea
    Public Property remito_id As Integer
    Public Property producto_id As Integer
    Public Property deposito_id As Integer
    Public Property cantidad As Decimal
    Public Property factura_linea_id As Integer
    Public Property anulada As Date

    Public ReadOnly Property vEstaAnulada As Boolean
        Get
            Return anulada <> Date.MinValue
        End Get
    End Property
End Class

Partial Public Class producto_lote
    Public Property producto_id As Integer
    Public Property deposito_id As Integer
    Public Property cantidad As Decimal
    Public Property nro_lote As String
    Public Property vencimiento As Date
End Class

Partial Public Class cliente
    Public Property entidad_id As Integer
End Class

Partial Public Class factura
    Public Property lst_FacturaLinea As List(Of factura_linea)
        Get
            Return RefList(Of factura_linea)("factura_id")
        End Get
        Set(value As List(Of factura_linea))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class factura_linea
    Public Property factura_id As Integer
    Public Property producto_id As Integer
    Public Property producto_stk_id As Integer
    Public Property deposito_id As Integer
    Public Property cantidad As Decimal
    <TablaDB.NoColumna> Public Property v_deposito_id As Integer
    <TablaDB.NoColumna> Public Property v_PendienteStock As Boolean
End Class

Partial Public Class prefactura
    Public Property lst_PrefacturaLinea As List(Of prefactura_linea)
        Get
            Return RefList(Of prefactura_linea)("prefactura_id")
        End Get
        Set(value As List(Of prefactura_linea))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class prefactura_linea
    Public Property prefactura_id As Integer
    Public Property producto_id As Integer
    Public Property deposito_id As Integer
    Public Property cantidad As Decimal
End Class

Partial Public Class promocion
    Public Property descripcion As String
    Public Property tipo As String
    Public Property empresa_id As Integer
    Public Property fecha_inicio As Date
    Public Property fecha_fin As Date
    Public Property fecha_baja As Date

    Public ReadOnly Property vDadaDeBaja As Boolean
        Get
            Return fecha_baja <> Date.MinValue
        End Get
    End Property

    Public Property lstPromocionLinea As List(Of promocion_linea)
        Get
            Return RefList(Of promocion_linea)("promocion_id")
        End Get
        Set(value As List(Of promocion_linea))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class promocion_linea
    Public Property promocion_id As Integer
    Public Property codigo As String
    Public Property descripcion As String
    Public Property tipo As String
    Public Property descuento As Decimal
    Public Property aplicable As String
    Public Property entidad_id As Integer
    Public Property producto_id As Integer

    Public Property Promocion As promocion
        Get
            Return Ref(Of promocion)("promocion_id")
        End Get
        Set(value As promocion)
            SetRef("promocion_id", value)
        End Set
    End Property
End Class

Partial Public Class orden_entrega
    Public Property entidad_id As Integer
    Public Property fechahora As Date
    Public Property cerrada As Boolean
    Public Property anulada As Date

    Public ReadOnly Property vEstaAnulada As Boolean
        Get
            Return anulada <> Date.MinValue
        End Get
    End Property

    Public Property lstOrdenEntregaLinea As List(Of orden_entrega_linea)
        Get
            Return RefList(Of orden_entrega_linea)("orden_entrega_id")
        End Get
        Set(value As List(Of orden_entrega_linea))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class orden_entrega_linea
    Public Property orden_entrega_id As Integer
    Public Property cantidad As Decimal
    Public Property cantidad_entregada As Decimal
    Public Property anulada As Date

    Public ReadOnly Property v_CantidadPendienteEntrega As Decimal
        Get
            Return If(anulada <> Date.MinValue, 0D, cantidad - cantidad_entregada)
        End Get
    End Property
End Class
