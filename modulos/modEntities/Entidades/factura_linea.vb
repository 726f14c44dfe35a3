Imports MySql.Data.MySqlClient

Partial Public Class factura_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property producto_cantidad_id As Integer
    Public Property pedido_linea_id As Integer
    Public Property factura_pendiente_id As Integer
    ''' <summary>Para una línea de nota: su crédito/débito (el que apunta a ella por cred_deb_linea_id); uno nuevo si no tiene.</summary>
    Public Property CredDeb As cred_deb
        Get
            Return RefHijo(Of cred_deb)("cred_deb_linea_id")
        End Get
        Set(value As cred_deb)
            SetCache(value)
        End Set
    End Property
    Public Property Deposito As deposito
        Get
            Return Ref(Of deposito)(NameOf(deposito_id))
        End Get
        Set(value As deposito)
            SetRef(NameOf(deposito_id), value)
        End Set
    End Property
    Public Property Factura As factura
        Get
            Return Ref(Of factura)(NameOf(factura_id))
        End Get
        Set(value As factura)
            SetRef(NameOf(factura_id), value)
        End Set
    End Property
    Public Property FacturaPendiente As factura_pendiente
        Get
            Return Ref(Of factura_pendiente)(NameOf(factura_pendiente_id))
        End Get
        Set(value As factura_pendiente)
            SetRef(NameOf(factura_pendiente_id), value)
        End Set
    End Property
    Public Property Gasto_tipo As gasto_tipo
        Get
            Return Ref(Of gasto_tipo)(NameOf(gasto_tipo_id))
        End Get
        Set(value As gasto_tipo)
            SetRef(NameOf(gasto_tipo_id), value)
        End Set
    End Property
    Public Property Id_Mig As String
    Public Property Moneda As moneda
        Get
            Return Ref(Of moneda)(NameOf(moneda_id))
        End Get
        Set(value As moneda)
            SetRef(NameOf(moneda_id), value)
        End Set
    End Property
    Public Property Orden As orden
        Get
            Return Ref(Of orden)(NameOf(orden_id))
        End Get
        Set(value As orden)
            SetRef(NameOf(orden_id), value)
        End Set
    End Property
    Public Property Orden_entrega_id As Integer
    Public Property Pedido_linea As pedido_linea
        Get
            Return Ref(Of pedido_linea)(NameOf(pedido_linea_id))
        End Get
        Set(value As pedido_linea)
            SetRef(NameOf(pedido_linea_id), value)
        End Set
    End Property
    Public Property PresupuestoLinea As presupuesto_linea
        Get
            Return Ref(Of presupuesto_linea)(NameOf(presupuesto_linea_id))
        End Get
        Set(value As presupuesto_linea)
            SetRef(NameOf(presupuesto_linea_id), value)
        End Set
    End Property
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    ''' <summary>
    ''' La cantidad de producto que mueve la línea: la existencia elegida al cargarla o, sin ella, el producto, el depósito
    ''' y la cantidad de la línea (leídos una vez).
    ''' </summary>
    Public Property ProductoCantidad As producto_cantidad
        Get
            Return Cache(Function() New producto_cantidad With {.producto_id = producto_id, .deposito_id = deposito_id, .cantidad = cantidad})
        End Get
        Set(value As producto_cantidad)
            SetRef(NameOf(producto_cantidad_id), value)
        End Set
    End Property
    Public Property Producto_id As Integer
    Public Property Producto_stk As producto_stk
        Get
            Return Ref(Of producto_stk)(NameOf(producto_stk_id))
        End Get
        Set(value As producto_stk)
            SetRef(NameOf(producto_stk_id), value)
        End Set
    End Property
    Public Property Producto_stk_id As Integer
    Public Property Promocion_linea As promocion_linea
        Get
            Return Ref(Of promocion_linea)(NameOf(promocion_linea_id))
        End Get
        Set(value As promocion_linea)
            SetRef(NameOf(promocion_linea_id), value)
        End Set
    End Property
    Public Property Servicio As servicio
        Get
            Return Ref(Of servicio)(NameOf(servicio_id))
        End Get
        Set(value As servicio)
            SetRef(NameOf(servicio_id), value)
        End Set
    End Property
    Public Property Servicio_id As Integer
    Public Property TrabajoPrecio As trabajo_precio
        Get
            Return Ref(Of trabajo_precio)(NameOf(trabajo_precio_id))
        End Get
        Set(value As trabajo_precio)
            SetRef(NameOf(trabajo_precio_id), value)
        End Set
    End Property
    Public Property bonificacion As Decimal
    Public Property cantidad As Decimal
    Public Property cod_bar As String
    Public Property contrato_id As Integer
    Public Property costo As Decimal
    Public Property deposito_id As Integer
    Public Property descripcion As String
    Public Property entidad_id As Integer
    Public Property factura_id As Integer
    Public Property gasto_tipo_id As Integer
    Public Property interes As Decimal
    Public Property iva As Decimal
    Public Property lst_CredDeb As List(Of cred_deb)
        Get
            Return RefList(Of cred_deb)("factura_linea_id")
        End Get
        Set(value As List(Of cred_deb))
            SetCache(value)
        End Set
    End Property
    Public Property lst_Factura_Linea_Precio As List(Of factura_linea_precio)
        Get
            Return RefList(Of factura_linea_precio)("factura_linea_id")
        End Get
        Set(value As List(Of factura_linea_precio))
            SetCache(value)
        End Set
    End Property
    Public Property lst_OrdenEntregaLinea As List(Of orden_entrega_linea)
        Get
            Return RefList(Of orden_entrega_linea)("factura_linea_id")
        End Get
        Set(value As List(Of orden_entrega_linea))
            SetCache(value)
        End Set
    End Property
    Public Property moneda_id As Integer
    Public Property np_id_auxiliar As String
    Public Property np_id_reserva_linea As String
    Public Property orden_id As Integer
    Public Property precio As Decimal
    Public Property prefactura_linea_id As Integer
    Public Property presupuesto_linea_id As Integer
    Public Property promocion_linea_id As Integer
    Public Property servicio_linea_id As Integer
    Public Property sucursal_id As Integer
    Public Property suntuario As Decimal
    Public Property trabajo_precio_id As Integer
    <TablaDB.NoColumna>
    Public Property vAdicGarantiaProductoID As Integer
        Get
            Return CInt(Val(getAdicional("garantia_producto_id")))
        End Get
        Set(value As Integer)
            setAdicional("garantia_producto_id", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicImporteFinanciado As Decimal
        Get
            Return CDec(Val(getAdicional("importe_financiado")))
        End Get
        Set(value As Decimal)
            setAdicional("importe_financiado", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicImporteOriginal As Decimal
        Get
            Return CDec(Val(getAdicional("importe_original")))
        End Get
        Set(value As Decimal)
            setAdicional("importe_original", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicListaPrecioId As Integer
        Get
            Return CInt(Val(getAdicional("lista_precio_id")))
        End Get
        Set(value As Integer)
            setAdicional("lista_precio_id", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicNroLote As Integer
        Get
            Return CInt(Val(getAdicional("nro_lote")))
        End Get
        Set(value As Integer)
            setAdicional("nro_lote", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicProductoIDPromocion As Integer
        Get
            Return CInt(Val(getAdicional("producto_idpromocion")))
        End Get
        Set(value As Integer)
            setAdicional("producto_idpromocion", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicPromocionLineaId As Integer
        Get
            Return CInt(Val(getAdicional("promocion_linea_id")))
        End Get
        Set(value As Integer)
            setAdicional("promocion_linea_id", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vAdicVencimientoLote As String
        Get
            Return getAdicional("vencimiento_lote")
        End Get
        Set(value As String)
            setAdicional("vencimiento_lote", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vExcluirMovStockAdic As Boolean
        Get
            Return getAdicional("excluir_mov_stock") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("excluir_mov_stock", If(value, "1", "0"))
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vFacturaAnticipoIdAdic As Integer
        Get
            Return CInt(Val(getAdicional("factura_anticipo_id")))
        End Get
        Set(value As Integer)
            setAdicional("factura_anticipo_id", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public ReadOnly Property vLstNombresAdicionales As List(Of String)
        Get
            Return If(adicionales, "").Split(","c).Where(Function(par) par.IndexOf("="c) > 0).Select(Function(par) par.Substring(0, par.IndexOf("="c)).Trim).ToList
        End Get
    End Property
    Public Const vNombreAdicImporteFinanciado As String = "importe_financiado"
    Public Const vNombreAdicPorcInteres As String = "porc_interes"
    Public Const vNombreAdicPorcPromocion As String = "porc_promocion"
    Public Const vNombreAdicPromocionFactura As String = "promocion_factura"
    <TablaDB.NoColumna>
    Public Property vOrdenAdic As Integer
        Get
            Return CInt(Val(getAdicional("nro_orden")))
        End Get
        Set(value As Integer)
            setAdicional("nro_orden", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public ReadOnly Property vProductoPromocionAdic As producto
        Get
            Dim p = Cache(Function() New producto)
            Dim pid = CInt(Val(vAdicProductoIDPromocion))
            If p.id <> pid Then
                p = New producto
                If pid > 0 Then p.Fill(pid, Nothing)
                SetCache(p)
            End If
            Return p
        End Get
    End Property
    <TablaDB.NoColumna>
    Public Property vPromoQuitadaEnNCAdic As String
        Get
            Return getAdicional("promo_quitada_en_nc")
        End Get
        Set(value As String)
            setAdicional("promo_quitada_en_nc", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public ReadOnly Property vRemitoDirectoLineaAdic As remito_linea
        Get
            Dim rl = Cache(Function() New remito_linea)
            If rl.id <> vRemitoLineaIdAdic Then
                rl = New remito_linea
                If vRemitoLineaIdAdic > 0 Then rl.Fill(vRemitoLineaIdAdic, Nothing)
                SetCache(rl)
            End If
            Return rl
        End Get
    End Property
    <TablaDB.NoColumna>
    Public Property vRemitoLineaIdAdic As Integer
        Get
            Return CInt(Val(getAdicional("remito_linea_id")))
        End Get
        Set(value As Integer)
            setAdicional("remito_linea_id", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vTipoIvaAdic As String
        Get
            Return getAdicional("tipo_iva")
        End Get
        Set(value As String)
            setAdicional("tipo_iva", value)
        End Set
    End Property
    Public Property reserva_linea_id As Integer
    Public Property PrefacturaLinea As prefactura_linea
        Get
            Return Ref(Of prefactura_linea)(NameOf(prefactura_linea_id))
        End Get
        Set(value As prefactura_linea)
            SetRef(NameOf(prefactura_linea_id), value)
        End Set
    End Property
    Public Property ReservaLinea As reserva_linea
        Get
            Return Ref(Of reserva_linea)(NameOf(reserva_linea_id))
        End Get
        Set(value As reserva_linea)
            SetRef(NameOf(reserva_linea_id), value)
        End Set
    End Property
    Public Property combo_id As Integer
    Public Property lista_precio_id As Integer
    ''' <summary>La línea de orden de entrega no anulada de la línea; Nothing si no tiene.</summary>
    Public ReadOnly Property ordenEntregaLinea As orden_entrega_linea
        Get
            Return lst_OrdenEntregaLinea.FirstOrDefault(Function(oel) Not oel.vEstaAnulada)
        End Get
    End Property
    Public Property producto_unidad_afectada_id As Integer
    Public Property remito_id As Integer
    Public Property unidad_id As Integer
    <TablaDB.NoColumna>
    Public Property vAdicPorcPromocion As Decimal
        Get
            Return CDec(Val(getAdicional("porc_promocion")))
        End Get
        Set(value As Decimal)
            setAdicional("porc_promocion", value)
        End Set
    End Property
    Public Function FillByfactura_linea(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    ''' <summary>Cantidad por precio más el interés, menos la bonificación.</summary>
    Public ReadOnly Property v_Subtotal As Decimal
        Get
            Return v_SubtotalSinBonificacion - bonificacion
        End Get
    End Property

    ''' <summary>El IVA que contiene cantidad por precio (el precio lo incluye), antes de la bonificación.</summary>
    Public ReadOnly Property v_montoIvaPeso As Decimal
        Get
            Return Math.Round(cantidad * precio * iva / (100 + iva + suntuario), 2)
        End Get
    End Property

    <TablaDB.NoColumna> Public Property v_deposito_id As Integer
    <TablaDB.NoColumna> Public Property v_PendienteStock As Boolean
    ''' <summary>El impuesto suntuario que contiene cantidad por precio (el precio lo incluye junto al IVA).</summary>
    Public ReadOnly Property v_montoSuntuarioPeso As Decimal
        Get
            Return If(suntuario = 0, 0D, Math.Round(cantidad * precio * suntuario / (100 + iva + suntuario), 2))
        End Get
    End Property

    ''' <summary>La parte de impuesto suntuario de la bonificación.</summary>
    Public ReadOnly Property v_suntuario_bonificacion As Decimal
        Get
            Return If(suntuario = 0, 0D, Math.Round(bonificacion * suntuario / (100 + iva + suntuario), 2))
        End Get
    End Property

    ''' <summary>La parte de IVA de la bonificación.</summary>
    Public ReadOnly Property v_iva_bonificacion As Decimal
        Get
            Return Math.Round(bonificacion * iva / (100 + iva + suntuario), 2)
        End Get
    End Property

    ''' <summary>El IVA de la línea: el que contiene su subtotal, ya bonificado (el que suma factura.v_TotalIva).</summary>
    Public ReadOnly Property vImporteIva As Decimal
        Get
            Return v_montoIvaPeso - v_iva_bonificacion
        End Get
    End Property

    ''' <summary>El precio unitario sin IVA ni impuesto suntuario.</summary>
    Public ReadOnly Property v_PrecioSinIva As Decimal
        Get
            Return Math.Round(precio * 100 / (100 + iva + suntuario), 4)
        End Get
    End Property

    ''' <summary>La bonificación sin IVA ni impuesto suntuario.</summary>
    Public ReadOnly Property v_BonificacionSinIva As Decimal
        Get
            Return Math.Round(bonificacion * 100 / (100 + iva + suntuario), 4)
        End Get
    End Property

    ''' <summary>Cantidad por precio más el interés de la línea (el recargo de financiación que lleva), sin restar la bonificación.</summary>
    Public ReadOnly Property v_SubtotalSinBonificacion As Decimal
        Get
            Return cantidad * precio + interes
        End Get
    End Property

    ''' <summary>El movimiento de cheque de la línea (su cheque), leído una vez; nuevo si no tiene.</summary>
    Public Property Cheque_Movimiento As cheque_movimiento
        Get
            Return RefHijo(Of cheque_movimiento)("factura_linea_id")
        End Get
        Set(value As cheque_movimiento)
            SetCache(value)
        End Set
    End Property

    ''' <summary>El asiento al que se liga la línea mientras se arma el comprobante.</summary>
    <TablaDB.NoColumna>
    Public Property v_LibroDiario As New libro_diario

    ''' <summary>Si es la línea de una promoción sobre el comprobante (sin producto).</summary>
    Public ReadOnly Property vEsLineaPromocion As Boolean
        Get
            Return promocion_linea_id > 0 AndAlso Producto_id = 0 AndAlso Producto_stk_id = 0 AndAlso Servicio_id = 0
        End Get
    End Property

    ''' <summary>Si es la línea de una promoción que nombra un producto (adicional producto_id_promocion).</summary>
    Public ReadOnly Property vEsLineaPromocionProducto As Boolean
        Get
            Return vEsLineaPromocion AndAlso Not String.IsNullOrWhiteSpace(vAdicProductoIDPromocion)
        End Get
    End Property

    ''' <summary>Si la línea aplica un anticipo (seña) ya cobrado en otra factura.</summary>
    Public ReadOnly Property vEsAnticipoUtilizado As Boolean
        Get
            Return vFacturaAnticipoIdAdic > 0
        End Get
    End Property

    ''' <summary>Si la línea es un cambio de producto (adicional cambio).</summary>
    <TablaDB.NoColumna>
    Public Property vEsCambio As Boolean
        Get
            Return getAdicional("cambio") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("cambio", If(value, "1", "0"))
        End Set
    End Property

    Public ReadOnly Property vNoBorrada As Boolean
        Get
            Return EstadoFila <> "D"
        End Get
    End Property

    ''' <summary>El producto de la línea: el suyo o el de su unidad de stock.</summary>
    Public ReadOnly Property vProducto As producto
        Get
            Return If(Producto_id > 0 OrElse Producto_stk_id = 0, Producto, Producto_stk.Producto)
        End Get
    End Property

    ''' <summary>El nombre del servicio de la línea.</summary>
    Public ReadOnly Property vServicio As String
        Get
            Return If(Servicio_id > 0, Servicio.descripcion, descripcion)
        End Get
    End Property

    ''' <summary>La línea misma: la columna FacturaLinea de las grillas de líneas la guarda para leerla de la fila.</summary>
    Public ReadOnly Property FacturaLinea As factura_linea
        Get
            Return Me
        End Get
    End Property

    ''' <summary>Las líneas que agrupa la fila de la grilla (columna lstLineas): cada fila es una línea.</summary>
    Public ReadOnly Property lstLineas As List(Of factura_linea)
        Get
            Return New List(Of factura_linea) From {Me}
        End Get
    End Property

    ''' <summary>El nombre del depósito de la línea (columna Depósito de las grillas de líneas); vacío si no tiene.</summary>
    Public ReadOnly Property vDepositoLinea As String
        Get
            Return If(deposito_id > 0, Deposito.nombre, "")
        End Get
    End Property

    ''' <summary>Los depósitos de los que sale la línea: el suyo o, si no tiene, los de sus líneas de orden de entrega.</summary>
    Public ReadOnly Property v_LstDeposito As String
        Get
            If deposito_id > 0 Then Return vDepositoLinea
            Return String.Join(", ", lst_OrdenEntregaLinea.Where(Function(o) o.deposito_id > 0).Select(Function(o) o.Deposito.nombre).Distinct)
        End Get
    End Property

    ''' <summary>Para una línea de nota: la línea de la factura de origen (por su crédito/débito); nueva si no tiene.</summary>
    Public ReadOnly Property vFacturaLinea As factura_linea
        Get
            Return If(CredDeb.factura_linea_id > 0, CredDeb.Factura_linea, New factura_linea)
        End Get
    End Property

    ''' <summary>Si la línea (de una factura) ya fue devuelta con una nota de crédito no anulada.</summary>
    Public ReadOnly Property vFueDevuelta As Boolean
        Get
            Return id > 0 AndAlso lst_CredDeb.Exists(Function(c) c.Cred_Deb_Linea.Factura.tipo_factura = "NOTA DE CREDITO" AndAlso c.Cred_Deb_Linea.Factura.anulado = 0)
        End Get
    End Property

    ''' <summary>La cantidad que queda sin devolver en notas de crédito.</summary>
    Public ReadOnly Property v_CantidadRemanente As Decimal
        Get
            If id = 0 Then Return cantidad
            Using cmd = Comando("SELECT COALESCE(SUM(fl.cantidad), 0) FROM factura_linea fl JOIN cred_deb cd ON cd.cred_deb_linea_id = fl.id JOIN factura f ON f.id = fl.factura_id " &
                                "WHERE cd.factura_linea_id = @p0 AND f.tipo_factura = 'NOTA DE CREDITO' AND f.anulado = 0", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {id})
                Return cantidad - CDec(cmd.ExecuteScalar)
            End Using
        End Get
    End Property

    ''' <summary>La descripción del producto, servicio o trabajo de la línea, sin agregados.</summary>
    Public ReadOnly Property vDescripcionOriginal As String
        Get
            If Producto_id > 0 OrElse Producto_stk_id > 0 Then Return vProducto.descripcion
            If Servicio_id > 0 Then Return Servicio.descripcion
            If trabajo_precio_id > 0 Then Return TrabajoPrecio.descripcion
            Return descripcion
        End Get
    End Property

    ''' <summary>La descripción guardada antes de agregarle el detalle de una promoción.</summary>
    <TablaDB.NoColumna>
    Public Property vDescripcionResguardo As String = ""

    ''' <summary>La sucursal que originó la venta cuando no es la del comprobante (adicional).</summary>
    <TablaDB.NoColumna>
    Public Property vSucursalOrigenId As Integer
        Get
            Return CInt(Val(getAdicional("sucursal_origen_id")))
        End Get
        Set(value As Integer)
            setAdicional("sucursal_origen_id", value)
        End Set
    End Property

    <TablaDB.NoColumna>
    Public Property v_orden_entrega_linea_id As Integer

    ''' <summary>El vencimiento del lote del producto (adicional).</summary>
    Public ReadOnly Property vVencimientoLote As Date
        Get
            Dim d As Date
            Return If(Date.TryParse(vAdicVencimientoLote, d), d, Date.MinValue)
        End Get
    End Property

    ''' <summary>Si el producto de la línea tiene una orden de entrega.</summary>
    Public ReadOnly Property vProductoTieneOrdenAsociada As Boolean
        Get
            Return lst_OrdenEntregaLinea.Any OrElse orden_id > 0
        End Get
    End Property

    ''' <summary>Si la línea vino de una prefactura.</summary>
    Public ReadOnly Property vProductoTienePrefacturaAsociada As Boolean
        Get
            Return prefactura_linea_id > 0
        End Get
    End Property

    Public ReadOnly Property vBonificacionUnitaria As Decimal
        Get
            Return If(cantidad = 0, 0D, bonificacion / cantidad)
        End Get
    End Property

    ''' <summary>El interés de la línea en pesos (interes es el importe de la línea).</summary>
    Public ReadOnly Property vInteresPeso As Decimal
        Get
            Return interes
        End Get
    End Property

    Public ReadOnly Property vInteresUnitario As Decimal
        Get
            Return If(cantidad = 0, 0D, interes / cantidad)
        End Get
    End Property

    ''' <summary>El IVA que contiene el interés.</summary>
    Public ReadOnly Property vMontoIvaInteresPeso As Decimal
        Get
            Return Math.Round(interes * iva / (100 + iva), 2)
        End Get
    End Property

    ''' <summary>El subtotal sin interés.</summary>
    Public ReadOnly Property v_SubtotalReal As Decimal
        Get
            Return v_Subtotal - interes
        End Get
    End Property

    ''' <summary>El importe de la línea de promoción.</summary>
    Public ReadOnly Property vTotalPromo As Decimal
        Get
            Return v_Subtotal
        End Get
    End Property

    ''' <summary>El descuento de la promoción de la línea (adicional promocion_factura, "id_de_promocion_linea:importe|...").</summary>
    Public Property vAdicPromocionFactura(promocion_linea_id As Integer) As Decimal
        Get
            Return ImportePorPromocion(vNombreAdicPromocionFactura, promocion_linea_id)
        End Get
        Set(value As Decimal)
            SetImportePorPromocion(vNombreAdicPromocionFactura, promocion_linea_id, value)
        End Set
    End Property

    ''' <summary>El descuento de la promoción tal como estaba antes de repartirlo en una nota de crédito (adicional original_promocion_factura, mismo formato).</summary>
    Public Property vAdicPromocionFacturaOriginal(promocion_linea_id As Integer) As Decimal
        Get
            Return ImportePorPromocion("original_" & vNombreAdicPromocionFactura, promocion_linea_id)
        End Get
        Set(value As Decimal)
            SetImportePorPromocion("original_" & vNombreAdicPromocionFactura, promocion_linea_id, value)
        End Set
    End Property

    Private Function ImportePorPromocion(clave As String, promocion_linea_id As Integer) As Decimal
        For Each par In getAdicional(clave).Split("|"c)
            Dim p = par.Split(":"c)
            If p.Length = 2 AndAlso CInt(Val(p(0))) = promocion_linea_id Then Return CDec(Val(p(1)))
        Next
        Return 0
    End Function

    Private Sub SetImportePorPromocion(clave As String, promocion_linea_id As Integer, valor As Decimal)
        Dim pares = getAdicional(clave).Split("|"c).Where(Function(par) par.Contains(":") AndAlso CInt(Val(par.Split(":"c)(0))) <> promocion_linea_id).ToList
        pares.Add(promocion_linea_id & ":" & valor.ToString(Globalization.CultureInfo.InvariantCulture))
        setAdicional(clave, String.Join("|", pares))
    End Sub

    ''' <summary>El porcentaje de promoción guardado en un adicional (texto con punto decimal), como texto para guardar de nuevo.</summary>
    Public Shared Function PorcPromocionDeAdicional(valor As Decimal) As String
        Return valor.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Shared Function FillListByFactura(factura_id As Integer, conn As MySqlConnection) As List(Of factura_linea)
        Return FillListBy(Of factura_linea)(conn, "factura_id", factura_id)
    End Function

    Public Shared Function FillListByFacturaIDS(ids As List(Of Integer), conn As MySqlConnection) As List(Of factura_linea)
        Return FillListBy(Of factura_linea)(conn, "factura_id", ids)
    End Function

    Public Shared Function FillListByPresupuestoLineaIDS(ids As List(Of Integer)) As List(Of factura_linea)
        Return FillListBy(Of factura_linea)(Nothing, "presupuesto_linea_id", ids)
    End Function

    ''' <summary>El código y la descripción de la línea.</summary>
    Public ReadOnly Property vDescripcionCompleta As String
        Get
            Return If(String.IsNullOrEmpty(cod_bar), descripcion, cod_bar & " - " & descripcion)
        End Get
    End Property

End Class
