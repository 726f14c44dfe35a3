Imports MySql.Data.MySqlClient

' Miembros que usa ClsFacturaVta (listados, comisiones, anulaciones, costos, retenciones, puntos de venta).

Partial Public Class cliente_cliente_cat
    ''' <summary>Las categorías de los clientes dados.</summary>
    Public Shared Function FillListByClienteIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of cliente_cliente_cat)
        Return FillListBy(Of cliente_cliente_cat)(conn, "cliente_id", ids)
    End Function
End Class

Partial Public Class movimiento
    Public Property orden_linea_id As Integer
    Public Property Orden_linea As orden_linea
        Get
            Return Ref(Of orden_linea)(NameOf(orden_linea_id))
        End Get
        Set(value As orden_linea)
            SetRef(NameOf(orden_linea_id), value)
        End Set
    End Property

    ''' <summary>El último movimiento (por fecha y hora) de cada una de las unidades dadas.</summary>
    Public Shared Function FillListUltimosByProductoStkIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of movimiento)
        Return FillListWhere(Of movimiento)(conn, "producto_stk_id IN (@p0) AND NOT EXISTS (SELECT 1 FROM movimiento m2 WHERE m2.producto_stk_id = movimiento.producto_stk_id AND " &
                                             "(m2.fechahora > movimiento.fechahora OR (m2.fechahora = movimiento.fechahora AND m2.id > movimiento.id))) ORDER BY id", ids)
    End Function
End Class

Partial Public Class orden_linea
    Public Property lstMovimiento As List(Of movimiento)
        Get
            Return RefList(Of movimiento)("orden_linea_id")
        End Get
        Set(value As List(Of movimiento))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class factura
    ''' <summary>La fecha del comprobante, para el tipo de factura de un listado.</summary>
    Public ReadOnly Property vFecha(Optional tipoFactura As String = "") As Date
        Get
            Return fecha
        End Get
    End Property

    ''' <summary>Las hojas extra de pre impreso (proceso FACTURA VENTA TRANSPORTE) de la factura dada: su línea lleva el id de la factura principal.</summary>
    Public Shared Function GetListFacturasTransporteDeHoja(factura_id As Integer, conn As MySqlConnection) As List(Of factura)
        Return FillListWhere(Of factura)(conn, "id <> @p0 AND proceso_id IN (SELECT id FROM proceso WHERE categoria = 'FACTURA VENTA TRANSPORTE') AND " &
                                         "id IN (SELECT factura_id FROM factura_linea WHERE cod_bar = @p1) ORDER BY id", factura_id, CStr(factura_id))
    End Function

    ''' <summary>Las facturas de venta no anuladas entre las fechas; sinCosto deja las que tienen alguna línea de producto sin costo.</summary>
    Public Shared Function FillListByCosto(desde As Date, hasta As Date, sinCosto As Boolean, conn As MySqlConnection) As List(Of factura)
        Return FillListWhere(Of factura)(conn, "proveedor_id = 0 AND anulado = 0 AND fecha >= @p0 AND fecha < @p1 AND " &
                                         "(@p2 = 0 OR id IN (SELECT factura_id FROM factura_linea WHERE costo = 0 AND (producto_id > 0 OR producto_stk_id > 0))) ORDER BY fecha, id",
                                         desde.Date, hasta.Date.AddDays(1), If(sinCosto, 1, 0))
    End Function

    ''' <summary>
    ''' Pone a cada línea de producto el costo actual de su unidad o de su producto (sinCosto: sólo a las que no tienen) y la guarda.
    ''' Suma las líneas actualizadas; las que no encuentran costo van a lstFLError, con su factura en lstFacError.
    ''' </summary>
    Public Sub ActualizarCostos(sinCosto As Boolean, ByRef cantLinAct As Integer, ByRef lstFacError As List(Of factura), ByRef lstFLError As List(Of factura_linea))
        cantLinAct = 0
        For Each l In lst_FacturaLinea.Where(Function(x) x.Producto_id > 0 OrElse x.Producto_stk_id > 0)
            If sinCosto AndAlso l.costo <> 0 Then Continue For
            Dim c = If(l.Producto_stk_id > 0, l.Producto_stk.vCostoBruto, l.Producto.vCostoBruto)
            If c = 0 Then
                lstFLError.Add(l)
                If Not lstFacError.Contains(Me) Then lstFacError.Add(Me)
                Continue For
            End If
            l.costo = c
            l.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
            cantLinAct += 1
        Next
    End Sub

    ''' <summary>Las facturas de la entidad (0: todas) de VENTA (sin proveedor) o COMPRA, entre las fechas, anuladas incluidas o no. Los demás parámetros no filtran.</summary>
    Public Shared Function FillListByTipoEntidadFecha(conn As MySqlConnection, entidad_id As Integer, tipo As String, incluirAnuladas As Boolean, desde As Date, hasta As Date,
                                                      p7 As Integer, p8 As Object, p9 As Integer) As List(Of factura)
        Return FillListByParameters(conn, "", desde, hasta, entidad_id, True, If(tipo = "VENTA", "CLIENTE", "PROVEEDOR"), 0, "AMBOS", incluirAnuladas)
    End Function
End Class

Partial Public Class comision
    Public Property sucursal_id As Integer
    Public Property visibleTodasSuc As Boolean
    Public Property visibleTodasCats As Boolean
    Public Property categorias As String
    Public Property lstComision_ComisionCondicion As List(Of comision_comision_condicion)
        Get
            Return RefList(Of comision_comision_condicion)("comision_id")
        End Get
        Set(value As List(Of comision_comision_condicion))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class comision_comision_condicion
    Public Property Comision_condicion As comision_condicion
        Get
            Return Ref(Of comision_condicion)(NameOf(comision_condicion_id))
        End Get
        Set(value As comision_condicion)
            SetRef(NameOf(comision_condicion_id), value)
        End Set
    End Property
End Class

Partial Public Class usuario_comision
    Public Property sucursal_id As Integer
    Public Property porcentaje As Decimal
End Class

Partial Public Class producto_stk
    ''' <summary>Si la unidad es del stock del sistema (las fornituras de terceros no lo son).</summary>
    Public Property isStockSistema As Boolean

    ''' <summary>El precio al público de la unidad: el suyo o, sin él, el de venta del producto.</summary>
    Public ReadOnly Property vTotalPrecioPublico As Decimal
        Get
            Return If(precio <> 0, precio, Producto.vPrecioVta)
        End Get
    End Property

    ''' <summary>Si la unidad está en stock en el depósito de id dado (0: en cualquiera).</summary>
    Public Function isStock(deposito_id As Integer) As Boolean
        Return Not vendido AndAlso Me.deposito_id > 0 AndAlso (deposito_id = 0 OrElse deposito_id = Me.deposito_id)
    End Function

    ''' <summary>Las unidades no vendidas del producto en los depósitos dados, salvo la de id excluido_id.</summary>
    Public Shared Function BuscarStockEnDepositos(producto_id As Integer, deposito_ids As List(Of Integer), excluido_id As Integer) As List(Of producto_stk)
        Return FillListWhere(Of producto_stk)(ClsVariablesSesion.Instancia.getConn, "producto_id = @p0 AND deposito_id IN (@p1) AND vendido = 0 AND id <> @p2 ORDER BY id",
                                              producto_id, If(deposito_ids, New List(Of Integer)), excluido_id)
    End Function

    ''' <summary>El producto de la unidad.</summary>
    Public Shared Widening Operator CType(p As producto_stk) As producto
        Return If(p Is Nothing, Nothing, p.Producto)
    End Operator
End Class

Partial Public Class presupuesto
    Public Property plan_financiacion_id As Integer
End Class

Partial Public Class producto_cantidad
    ''' <summary>
    ''' Las existencias de los productos dados (vacía: todos) en el depósito (0: todos); agrupado suma una fila por producto y depósito;
    ''' soloConStock deja las de cantidad mayor que cero. Los demás parámetros no filtran.
    ''' </summary>
    Public Shared Function FillListByFilter(p1 As String, p2 As String, p3 As String, p4 As Integer, p5 As String, p6 As Boolean, p7 As Boolean, agrupado As Boolean,
                                            deposito_id As Integer, p10 As Boolean, p11 As Boolean, p12 As String, producto_ids As List(Of Integer), p14 As String,
                                            p15 As Integer, p16 As Object, soloConStock As Boolean) As List(Of producto_cantidad)
        Dim ids = If(producto_ids, New List(Of Integer))
        Dim lst = FillListWhere(Of producto_cantidad)(Nothing, "(@p0 = 0 OR producto_id IN (@p1)) AND (@p2 = 0 OR deposito_id = @p2) ORDER BY id",
                                                      If(ids.Count = 0, 0, 1), ids, deposito_id)
        If agrupado Then
            lst = lst.GroupBy(Function(pc) New With {Key pc.producto_id, Key pc.deposito_id}).Select(
                Function(g)
                    Dim pc = g.First
                    pc.cantidad = g.Sum(Function(x) x.cantidad)
                    Return pc
                End Function).ToList
        End If
        If soloConStock Then lst = lst.FindAll(Function(pc) pc.cantidad > 0)
        Return lst
    End Function
End Class

Partial Public Class factura_linea
    ''' <summary>La línea de prefactura a la que se aplicó la seña de esta línea.</summary>
    Public Property np_id_prefactura_linea As Integer

    Public ReadOnly Property v_CodigoBarra As String
        Get
            Return If(String.IsNullOrEmpty(cod_bar), Producto.cod_bar, cod_bar)
        End Get
    End Property

    Public ReadOnly Property cant As Decimal
        Get
            Return cantidad
        End Get
    End Property

    Public ReadOnly Property descrip As String
        Get
            Return descripcion
        End Get
    End Property

    ''' <summary>El precio unitario menos la parte de bonificación de cada unidad.</summary>
    Public ReadOnly Property v_PrecioBonificado As Decimal
        Get
            Return If(cantidad = 0, precio, precio - bonificacion / cantidad)
        End Get
    End Property

    ''' <summary>Las líneas con producto pendiente de entrega de las facturas entre las fechas, de la sucursal (0: todas).</summary>
    Public Shared Function FillListPendientesBySucursal(desde As Date, hasta As Date, sucursal_id As Integer) As List(Of factura_linea)
        Return FillListWhere(Of factura_linea)(Nothing, "(id IN (SELECT factura_linea_id FROM factura_pendiente WHERE pendiente <> 0) OR " &
                                               "factura_pendiente_id IN (SELECT id FROM factura_pendiente WHERE pendiente <> 0)) AND " &
                                               "factura_id IN (SELECT id FROM factura WHERE fecha >= @p0 AND fecha < @p1 AND (@p2 = 0 OR sucursal_id = @p2)) ORDER BY id",
                                               desde.Date, hasta.Date.AddDays(1), sucursal_id)
    End Function
End Class

Partial Public Class libro_diario
    ''' <summary>
    ''' Los asientos de las cuentas dadas, entre las fechas (Date.MinValue: sin límite), de la entidad y la sucursal (0: todas),
    ''' conciliados o no (ambosConciliados: los dos) y del comprobante (vacío: todos). Los demás parámetros no filtran.
    ''' </summary>
    Public Shared Function FillListGenerico(conn As MySqlConnection, cuentas As List(Of Integer), desde As Date, hasta As Date, entidad_id As Integer, sucursal_id As Integer,
                                            conciliado As Boolean, p8 As Object, ambosConciliados As Boolean, p10 As Boolean, p11 As Boolean, p12 As Boolean, p13 As Object,
                                            comprobante As String) As List(Of libro_diario)
        Dim w As New List(Of String) From {"cuenta_id IN (@p0)"}
        Dim v As New List(Of Object) From {If(cuentas, New List(Of Integer))}
        Dim agregar = Sub(cond As String, valor As Object)
                          w.Add(cond.Replace("@p", "@p" & v.Count))
                          v.Add(valor)
                      End Sub
        If desde > #1/1/1900# Then agregar("fecha >= @p", desde.Date)
        If hasta > #1/1/1900# Then agregar("fecha < @p", hasta.Date.AddDays(1))
        If entidad_id > 0 Then agregar("entidad_id = @p", entidad_id)
        If sucursal_id > 0 Then agregar("sucursal_id = @p", sucursal_id)
        If Not ambosConciliados Then agregar("conciliado = @p", conciliado)
        If Not String.IsNullOrEmpty(comprobante) Then agregar("comprobante = @p", comprobante)
        Return FillListWhere(Of libro_diario)(conn, String.Join(" AND ", w) & " ORDER BY id", v.ToArray)
    End Function
End Class

Partial Public Class orden_entrega
    ''' <summary>Los remitos de las líneas de la orden.</summary>
    Public ReadOnly Property v_lstRemitos As List(Of remito)
        Get
            Dim ids = lstOrdenEntregaLinea.Where(Function(l) l.remito_linea_id > 0).Select(Function(l) l.Remito_linea.remito_id).Distinct.ToList
            Return If(ids.Count = 0, New List(Of remito), FillListBy(Of remito)(ClsVariablesSesion.Instancia.getConn, "id", ids))
        End Get
    End Property
End Class

Partial Public Class transferencia_linea
    Public Shared Function FillListByCheque(cheque_id As Integer, conn As MySqlConnection) As List(Of transferencia_linea)
        Return FillListBy(Of transferencia_linea)(conn, "cheque_id", cheque_id)
    End Function
End Class

Partial Public Class deposito_entidad
    ''' <summary>Si los depósitos del usuario de la sesión se limitan por permiso: tiene asignado alguno del sector del permiso.</summary>
    Public Shared Function FiltrarPermisoDepositos(permiso As ClsEnumerados.PermisoDeposito) As Boolean
        Return ClsVariablesSesion.Instancia.Usuario.lst_DepositoEntidad.Exists(Function(de) de.Deposito.Sector.tipo = permiso.ToString)
    End Function
End Class

Partial Public Class hoja_ruta
    Public Property nro As Integer
    Public Property descarga_validada As Boolean

    ''' <summary>Si la hoja de ruta ya fue descargada o liquidada.</summary>
    Public ReadOnly Property v_descargaValidada As Boolean
        Get
            Return descarga_validada
        End Get
    End Property
End Class

Partial Public Class devengamiento
    Public Property lst_DevengamientoProceso As List(Of devengamiento_proceso)
        Get
            Return RefList(Of devengamiento_proceso)("devengamiento_id")
        End Get
        Set(value As List(Of devengamiento_proceso))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class proceso
    ''' <summary>Guarda el proceso con su fecha y hora (y la fecha de operación de hoy si no tiene).</summary>
    Public Sub UpdateConFecha(conn As MySqlConnection, trn As MySqlTransaction)
        If fecha_operacion <= #1/1/1900# Then fecha_operacion = ClsVariablesSesion.Instancia.FechaHoy
        Update(conn, trn)
    End Sub
End Class

Partial Public Class recibo
    ''' <summary>El número siguiente de recibo del punto de venta, tipo y conciliación del recibo.</summary>
    Public Function ReturnLastNro() As Integer
        Using cmd = Comando("SELECT COALESCE(MAX(nro_recibo), 0) FROM recibo WHERE pto_vta_id = @p0 AND tipo = @p1 AND conciliado = @p2 AND id <> @p3",
                            ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {pto_vta_id, If(tipo, ""), conciliado, id})
            Return CInt(cmd.ExecuteScalar) + 1
        End Using
    End Function
End Class

Partial Public Class trabajo_precio
    Public ReadOnly Property vNroTrabajoObservacion As String
        Get
            Return nro_trabajo & " - " & descripcion
        End Get
    End Property
End Class

Partial Public Class tarjeta_cobro
    ''' <summary>El servicio de interés que se factura por el recargo del plan.</summary>
    Public Property servicio_id As Integer
    Public Property Servicio As servicio
        Get
            Return Ref(Of servicio)(NameOf(servicio_id))
        End Get
        Set(value As servicio)
            SetRef(NameOf(servicio_id), value)
        End Set
    End Property
End Class

Partial Public Class pago_retencion
    ''' <summary>
    ''' Las retenciones entre las fechas; deVenta deja las de facturas: las que la nombran o cuyo pago es de una factura
    ''' (la venta guarda la retención sólo con su pago). Leídas de la conexión dada (Nothing: la de la sesión).
    ''' </summary>
    Public Shared Function FillListByParameters(desde As Date, hasta As Date, deVenta As Boolean, conn As MySqlConnection) As List(Of pago_retencion)
        Return FillListWhere(Of pago_retencion)(conn, "fecha >= @p0 AND fecha < @p1 AND (@p2 = 0 OR factura_id > 0 OR pago_id IN (SELECT id FROM pago WHERE factura_id > 0)) ORDER BY fecha, id",
                                                desde.Date, hasta.Date.AddDays(1), If(deVenta, 1, 0))
    End Function

    ''' <summary>Lee de una vez las facturas de las retenciones: la suya o, si no la nombra, la de su pago.</summary>
    Public Shared Sub CargarRelacion(lst As List(Of pago_retencion))
        Dim facturaId = Function(r As pago_retencion) If(r.factura_id > 0, r.factura_id, r.Pago.factura_id)
        Dim facs = factura.FillListByIds(lst.Select(facturaId).Where(Function(i) i > 0).Distinct.ToList, ClsVariablesSesion.Instancia.getConn)
        For Each r In lst
            Dim f = facs.Find(Function(x) x.id = facturaId(r))
            If f IsNot Nothing Then r.Factura = f
        Next
    End Sub

    ''' <summary>El comprobante de la retención: su factura o, si no la nombra, la de su pago.</summary>
    Private ReadOnly Property vFactura As factura
        Get
            Return If(factura_id > 0, Factura, Pago.Factura)
        End Get
    End Property

    ''' <summary>Columnas de la lista de retenciones: la retención, el comprobante, su cliente y la marca.</summary>
    Public ReadOnly Property v_RetencionNombre As String
        Get
            Return Retencion.nombre
        End Get
    End Property

    Public ReadOnly Property v_Comprobante As String
        Get
            Return vFactura.nro_factura
        End Get
    End Property

    Public ReadOnly Property v_Cliente As String
        Get
            Return vFactura.vEntidadApeYNom
        End Get
    End Property

    Public ReadOnly Property v_Marcado As String
        Get
            Return getAdicional("marcado")
        End Get
    End Property
End Class

Partial Public Class planes_financiacion
    ''' <summary>El vencimiento de la primera cuota desde hoy.</summary>
    Public Function CalcularVencimiento() As Date
        Return CalcularVencimiento(Date.MinValue)
    End Function
End Class

Partial Public Class pto_vta
    ''' <summary>El comprobante que emite el punto de venta (FACTURA...).</summary>
    Public Property nomComp As String
End Class

Partial Public Class factura
    ''' <summary>Las líneas de la factura que vienen de un contrato (su contrato_id).</summary>
    Public ReadOnly Property Lst_factura_contrato As List(Of factura_linea)
        Get
            Return lst_FacturaLinea.FindAll(Function(l) l.contrato_id > 0)
        End Get
    End Property
End Class

Partial Public Class orden_entrega_linea
    Public Property lstOrdenEntregaRetiroLinea As List(Of orden_entrega_retiro_linea)
        Get
            Return RefList(Of orden_entrega_retiro_linea)("orden_entrega_linea_id")
        End Get
        Set(value As List(Of orden_entrega_retiro_linea))
            SetCache(value)
        End Set
    End Property
End Class
