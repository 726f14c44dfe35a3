' Miembros de las entidades que usan la gestión del cliente, sus recibos y las órdenes de beneficio (modVentas).
Imports MySql.Data.MySqlClient

Partial Public Class factura
    ''' <summary>Las órdenes de beneficio del período (fecha), filtradas por socio, proveedor, sucursal (0: todos) y anulación (Nothing: todas).</summary>
    Public Shared Function GetOrdenesBeneficio(conn As MySqlConnection, entidadId As Integer, proveedorId As Integer, sucursalId As Integer, desde As Date, hasta As Date, anulados As Boolean?) As List(Of factura)
        Dim w As New List(Of String) From {"tipo_factura = 'ORDEN BENEFICIO'", "fecha >= @p0", "fecha < @p1"}
        If entidadId > 0 Then w.Add("entidad_id = @p2")
        If proveedorId > 0 Then w.Add("proveedor_id = @p3")
        If sucursalId > 0 Then w.Add("sucursal_id = @p4")
        If anulados.HasValue Then w.Add(If(anulados.Value, "anulado <> 0", "anulado = 0"))
        Return FillListWhere(Of factura)(conn, String.Join(" AND ", w) & " ORDER BY fecha, id", desde.Date, hasta.Date.AddDays(1), entidadId, proveedorId, sucursalId)
    End Function

    ''' <summary>El siguiente número de orden de beneficio del punto de venta.</summary>
    Public Function ReturnLastNroOrdenBeneficio(pto_vta_id As Integer) As Integer
        Using cmd = Comando("SELECT COALESCE(MAX(CAST(SUBSTRING_INDEX(nro_factura, '-', -1) AS UNSIGNED)), 0) FROM factura " &
                            "WHERE pto_vta_id = @p0 AND tipo_factura = 'ORDEN BENEFICIO' AND id <> @p1",
                            ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {pto_vta_id, id})
            Return CInt(cmd.ExecuteScalar) + 1
        End Using
    End Function

    ''' <summary>Las líneas de órdenes de pago que incluyen este comprobante.</summary>
    Public Property lst_OrdenPagoLinea As List(Of orden_pago_linea)
        Get
            Return RefList(Of orden_pago_linea)("factura_id")
        End Get
        Set(value As List(Of orden_pago_linea))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class orden_pago_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property orden_pago_id As Integer
    Public Property factura_id As Integer
    Public Property importe As Decimal
    Public Property Orden_pago As orden_pago
        Get
            Return Ref(Of orden_pago)(NameOf(orden_pago_id))
        End Get
        Set(value As orden_pago)
            SetRef(NameOf(orden_pago_id), value)
        End Set
    End Property
End Class

Partial Public Class orden_pago
    ''' <summary>El número de la orden de pago (su id, a 8 dígitos).</summary>
    Public ReadOnly Property vNroOrden As String
        Get
            Return id.ToString("00000000")
        End Get
    End Property
End Class

Partial Public Class proveedor
    Public Shared Function FillListByIDS(ids As List(Of Integer), conn As MySqlConnection) As List(Of proveedor)
        If ids Is Nothing OrElse ids.Count = 0 Then Return New List(Of proveedor)
        Return FillListWhere(Of proveedor)(conn, "id IN (@p0) ORDER BY id", ids)
    End Function

    ''' <summary>El porcentaje de comisión del proveedor sobre las órdenes de beneficio (adicional comision).</summary>
    <TablaDB.NoColumna>
    Public Property vCaracteristicaProveedorComision As Decimal
        Get
            Return CDec(Val(getAdicional("comision")))
        End Get
        Set(value As Decimal)
            setAdicional("comision", value)
        End Set
    End Property
End Class

Partial Public Class recibo_linea
    Public Property comprobante As String
End Class

Partial Public Class recibo_caracteristica
    Public Property caracteristica_id As Integer
    Public Property inicio As Date
    Public Property observacion_inicio As String = ""
    Public Property Caracteristica As caracteristica
        Get
            Return Ref(Of caracteristica)(NameOf(caracteristica_id))
        End Get
        Set(value As caracteristica)
            SetRef(NameOf(caracteristica_id), value)
        End Set
    End Property
End Class

Partial Public Class gasto_tipo
    Public Property Cuenta As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
        End Set
    End Property
End Class

Partial Public Class combo
    Public Shared Function FillList(conn As MySqlConnection) As List(Of combo)
        Return FillListAll(Of combo)(conn)
    End Function
End Class

Partial Public Class recibo
    ''' <summary>Vuelve a leer el recibo y olvida sus listas.</summary>
    Public Sub Refresh()
        If id > 0 Then Fill(id, ClsVariablesSesion.Instancia.getConn)
    End Sub
End Class

Partial Public Class recibo
    ''' <summary>El cobrador del recibo.</summary>
    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property

    ''' <summary>El cobrador del recibo por su nombre (AyN), como lo elige la gestión del cliente.</summary>
    Public ReadOnly Property vCobrador As String
        Get
            Return Usuario.AyN
        End Get
    End Property

    ''' <summary>El usuario del recibo (el de la sesión que lo registró, usuario_id) por su nombre de usuario.</summary>
    Public ReadOnly Property vUsuarioNombre As String
        Get
            Return Usuario.usuario
        End Get
    End Property

    ''' <summary>Cuándo se registró el recibo: la fecha y hora de su proceso (sin proceso, la del recibo).</summary>
    Public ReadOnly Property vFechaHoraRegistracion As Date
        Get
            Return If(proceso_id > 0, Ref(Of proceso)(NameOf(proceso_id)).fechahora, fechahora)
        End Get
    End Property

    ''' <summary>El nombre de la sucursal del recibo.</summary>
    Public ReadOnly Property vSucursalNombre As String
        Get
            Return Ref(Of sucursal)(NameOf(sucursal_id)).nombre
        End Get
    End Property
End Class

Partial Public Class producto
    ''' <summary>Los productos con ese código de barras (no dados de baja).</summary>
    Public Shared Function FillListByCodBar(cod_bar As String, conn As MySqlConnection) As List(Of producto)
        Return FillListWhere(Of producto)(conn, "cod_bar = @p0 AND baja IS NULL ORDER BY id", cod_bar)
    End Function

    ''' <summary>Las variantes (hijos) del producto dado.</summary>
    Public Shared Function FillListByPadreProducto(padre_producto_id As Integer, conn As MySqlConnection) As List(Of producto)
        Return FillListBy(Of producto)(conn, "padre_producto_id", padre_producto_id)
    End Function

    Public Property PadreProducto As producto
        Get
            Return Ref(Of producto)(NameOf(padre_producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(padre_producto_id), value)
        End Set
    End Property

    Public Property lst_HijoProducto As List(Of producto)
        Get
            Return RefList(Of producto)("padre_producto_id")
        End Get
        Set(value As List(Of producto))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class producto_cantidad
    Public ReadOnly Property v_cod_bar As String
        Get
            Return Producto.cod_bar
        End Get
    End Property

    Public ReadOnly Property vProductoDescripcion As String
        Get
            Return Producto.descripcion
        End Get
    End Property

    ''' <summary>
    ''' Las existencias por código y descripción del producto, depósito, productos dados y, con soloConStock,
    ''' solo las de cantidad positiva. Los filtros vacíos o en cero no filtran.
    ''' </summary>
    Public Shared Function FillListByFilter(codigo As String, descripcion As String, marca As String, rubro_id As Integer, magnitud As String,
                                            incluirBajas As Boolean, soloProductosStk As Boolean, soloProductosCantidad As Boolean, deposito_id As Integer,
                                            agruparPorDeposito As Boolean, conLotes As Boolean, nroLote As String, productoIds As List(Of Integer),
                                            idWeb As String, sucursal_id As Integer, lstDepositoIds As List(Of Integer), soloConStock As Boolean) As List(Of producto_cantidad)
        Dim w As New List(Of String) From {"1 = 1"}
        If Not String.IsNullOrEmpty(codigo) Then w.Add("producto_id IN (SELECT id FROM producto WHERE cod_bar = @p0)")
        If Not String.IsNullOrEmpty(descripcion) Then w.Add("producto_id IN (SELECT id FROM producto WHERE descripcion LIKE CONCAT('%', @p1, '%'))")
        If deposito_id > 0 Then w.Add("deposito_id = @p2")
        If productoIds IsNot Nothing AndAlso productoIds.Count > 0 Then w.Add("producto_id IN (@p3)")
        If lstDepositoIds IsNot Nothing AndAlso lstDepositoIds.Count > 0 Then w.Add("deposito_id IN (@p4)")
        If soloConStock Then w.Add("cantidad > 0")
        Return FillListWhere(Of producto_cantidad)(Nothing, String.Join(" AND ", w) & " ORDER BY id", If(codigo, ""), If(descripcion, ""), deposito_id,
                                                   If(productoIds, New List(Of Integer)), If(lstDepositoIds, New List(Of Integer)))
    End Function
End Class

Partial Public Class cliente
    ''' <summary>Los clientes de la categoría (sin los dados de baja, salvo incluirBajas).</summary>
    Public Shared Function FillListByCategoria(conn As MySqlConnection, cliente_categoria_id As Integer, incluirBajas As Boolean, Optional trn As MySqlTransaction = Nothing) As List(Of cliente)
        Dim lst = FillListWhere(Of cliente)(conn, "id IN (SELECT cliente_id FROM cliente_cliente_cat WHERE cliente_categoria_id = @p0) ORDER BY id", cliente_categoria_id)
        Return If(incluirBajas, lst, lst.FindAll(Function(c) Not c.baja))
    End Function
End Class
