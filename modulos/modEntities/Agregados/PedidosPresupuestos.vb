Imports MySql.Data.MySqlClient

Partial Public Class pedido
    ''' <summary>Número que se muestra del pedido: su comprobante, o su id si no tiene.</summary>
    Public ReadOnly Property nro As String
        Get
            Return CStr(If(nro_comprobante > 0, nro_comprobante, id))
        End Get
    End Property
End Class

Partial Public Class presupuesto
End Class

Partial Public Class presupuesto_linea
    ''' <summary>Precio por cantidad, menos el descuento de la línea.</summary>
    Public ReadOnly Property vTotalLinea As Decimal
        Get
            Return cantidad * precio - descuento
        End Get
    End Property
End Class

Partial Public Class ClsMain
    ''' <summary>El primer día del mes de la fecha (de hoy, sin fecha).</summary>
    Public Function FirstDay(Optional fecha As Date = Nothing) As Date
        If fecha = Nothing Then fecha = FechaHoy
        Return New Date(fecha.Year, fecha.Month, 1)
    End Function

    ''' <summary>El último día del mes de la fecha (de hoy, sin fecha).</summary>
    Public Function LastDay(Optional fecha As Date = Nothing) As Date
        Return FirstDay(fecha).AddMonths(1).AddDays(-1)
    End Function
End Class

Partial Public Class pedido




    ''' <summary>Los pedidos entre las fechas, de la sucursal, del vendedor y del cliente dados (0: todos), en los estados PENDIENTE y/o FACTURADO.</summary>
    Public Shared Function FillListByFiltrer(desde As Date, hasta As Date, sucursal_id As Integer, vendedor_id As Integer, cliente_id As Integer, lstEstados As List(Of String)) As List(Of pedido)
        Dim pendiente = lstEstados.Contains("PENDIENTE")
        Dim facturado = lstEstados.Contains("FACTURADO")
        If Not pendiente AndAlso Not facturado Then Return New List(Of pedido)
        Dim where = "fechahora >= @p0 AND fechahora < @p1 AND (@p2 = 0 OR sucursal_id = @p2) AND (@p3 = 0 OR vendedor_id = @p3) AND " &
                    "(@p4 = 0 OR cliente_sucursal_id IN (SELECT id FROM cliente_sucursal WHERE cliente_id = @p4))"
        If pendiente Xor facturado Then
            where &= If(pendiente, " AND NOT", " AND") & " EXISTS (SELECT 1 FROM pedido_linea l WHERE l.pedido_id = pedido.id AND l.factura_linea_id > 0)"
        End If
        Return FillListWhere(Of pedido)(Nothing, where & " ORDER BY fechahora, id", desde.Date, hasta.Date.AddDays(1), sucursal_id, vendedor_id, cliente_id)
    End Function
End Class

Partial Public Class pedido_linea
    ''' <summary>Cantidad por precio, menos la bonificación (precios con IVA).</summary>
    Public ReadOnly Property v_SubTotal As Decimal
        Get
            Return cantidad * precio - bonificacion
        End Get
    End Property

    ''' <summary>El IVA que contiene el importe bruto de la línea.</summary>
    Public ReadOnly Property v_montoIvaPeso As Decimal
        Get
            Return Math.Round(cantidad * precio * iva / (100 + iva), 2)
        End Get
    End Property

    ''' <summary>El IVA que contiene la bonificación de la línea.</summary>
    Public ReadOnly Property v_iva_bonificacion As Decimal
        Get
            Return Math.Round(bonificacion * iva / (100 + iva), 2)
        End Get
    End Property

    Public ReadOnly Property v_ProdCodigo As String
        Get
            Return If(producto_id > 0, Producto.cod_bar, "")
        End Get
    End Property

    ''' <summary>La existencia del producto en los depósitos de la sucursal.</summary>
    Public ReadOnly Property v_ProductoStock As Decimal
        Get
            If producto_id = 0 Then Return 0
            Dim depIds = ClsEnumerados.Instancia.lst_DepositoSucursal.Select(Function(d) d.id).ToList
            Return FillListBy(Of producto_cantidad)(Nothing, "producto_id", producto_id, "deposito_id", depIds).Sum(Function(pc) pc.cantidad)
        End Get
    End Property

    ''' <summary>Línea de cambio (el cliente devuelve la mercadería y se le entrega otra igual).</summary>
    <TablaDB.NoColumna>
    Public Property vEsCambio As Boolean
        Get
            Return getAdicional("es_cambio") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("es_cambio", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>Línea de promoción que solo lleva el descuento (precio 0) de una promoción FACTURA CLIENTE.</summary>
    <TablaDB.NoColumna>
    Public Property vEsLineaPromoFacturaCliente As Boolean
        Get
            Return getAdicional("promo_factura_cliente") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("promo_factura_cliente", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>El producto al que corresponde una línea de promoción.</summary>
    <TablaDB.NoColumna>
    Public Property vProductoIdAdic As Integer
        Get
            Return CInt(Val(getAdicional("producto_id")))
        End Get
        Set(value As Integer)
            setAdicional("producto_id", value)
        End Set
    End Property

    ''' <summary>Cantidad elegida para quitar de la línea (no se guarda).</summary>
    <TablaDB.NoColumna>
    Public Property v_CantidadSeleccionada As Decimal
End Class

Partial Public Class cliente_sucursal
    ''' <summary>El nombre de la sucursal del cliente.</summary>
    <TablaDB.NoColumna>
    Public Property nombre As String
        Get
            Return getAdicional("nombre")
        End Get
        Set(value As String)
            setAdicional("nombre", value)
        End Set
    End Property

    Public ReadOnly Property vBaja As Boolean
        Get
            Return baja <> Date.MinValue AndAlso baja <= Date.Now
        End Get
    End Property

    Public ReadOnly Property vClienteAyN As String
        Get
            Return Cliente.AyN
        End Get
    End Property

    Public ReadOnly Property vClienteApeyNom As String
        Get
            Return Cliente.ApeyNom
        End Get
    End Property

    ''' <summary>El código del cliente: su legajo, o su número.</summary>
    Public ReadOnly Property vClienteCodigo As String
        Get
            Return If(String.IsNullOrWhiteSpace(Cliente.legajo), CStr(cliente_id), Cliente.legajo)
        End Get
    End Property

    Public ReadOnly Property vZonaNombre As String
        Get
            Return If(zona_id > 0, Zona.nombre, "")
        End Get
    End Property

    ''' <summary>Las sucursales de clientes cuyo nombre contiene cada palabra de ayn y cuyo código (legajo o número) es cod; vacíos no filtran.</summary>
    Public Shared Function FillListByStrAyNLegajo(ayn As String, cod As String, incluirBajas As Boolean) As List(Of cliente_sucursal)
        Dim where As New List(Of String) From {"1 = 1"}
        Dim vals As New List(Of Object)
        For Each palabra In If(ayn, "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            where.Add("CONCAT_WS(' ', e.ApeyNom, e.apellido, e.nombre, e.razon_social) LIKE @p" & vals.Count)
            vals.Add("%" & palabra & "%")
        Next
        If Not String.IsNullOrWhiteSpace(cod) Then
            where.Add("(c.legajo = @p" & vals.Count & " OR c.id = @p" & vals.Count & ")")
            vals.Add(cod.Trim)
        End If
        Dim lst = FillListWhere(Of cliente_sucursal)(Nothing, "cliente_id IN (SELECT c.id FROM cliente c INNER JOIN entidad e ON e.id = c.id WHERE " &
                                                     String.Join(" AND ", where) & ") ORDER BY cliente_id, id", vals.ToArray)
        Return If(incluirBajas, lst, lst.FindAll(Function(cs) Not cs.vBaja AndAlso Not cs.Cliente.baja))
    End Function
End Class

Partial Public Class cliente
    Public ReadOnly Property vBaja As Boolean
        Get
            Return baja
        End Get
    End Property

    ''' <summary>Condición del cliente ante Ingresos Brutos, a la que se aplican las percepciones.</summary>
    <TablaDB.NoColumna>
    Public Property iibb As String
        Get
            Return getAdicional("iibb")
        End Get
        Set(value As String)
            setAdicional("iibb", value)
        End Set
    End Property

    Public Shared Function FillListByEntidadIdsCliente(ids As List(Of Integer), conn As MySqlConnection, incluirBajas As Boolean) As List(Of cliente)
        Dim lst = FillListBy(Of cliente)(conn, "id", ids)
        Return If(incluirBajas, lst, lst.FindAll(Function(c) Not c.baja))
    End Function
End Class

Partial Public Class entidad
End Class

Partial Public Class rubro
    Public Shared Function GetListaIdRubros(lst As List(Of rubro)) As List(Of Integer)
        Return lst.Select(Function(r) r.id).ToList
    End Function
End Class

Partial Public Class producto
    ''' <summary>El IVA del producto: el suyo, o el de venta por defecto.</summary>
    Public ReadOnly Property vIva As Decimal
        Get
            Dim v = getAdicional("iva")
            If IsNumeric(v) Then Return CDec(Val(v))
            Return If(IsNumeric(cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO), CDec(Val(cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO)), 21D)
        End Get
    End Property

    Public ReadOnly Property vCod_BarDescMarca As String
        Get
            Return String.Join(" - ", {cod_bar, descripcion, marca}.Where(Function(s) Not String.IsNullOrWhiteSpace(s)))
        End Get
    End Property

    ''' <summary>El precio de venta del producto para el cliente (el de su lista, o el del producto).</summary>
    Public Function getPrecioVentaParaCLiente(fecha As Object, cliente As cliente) As Decimal
        Return vPrecioVta
    End Function

    ''' <summary>Lee el producto de venta de ese código de barras (o id) dentro de los rubros dados.</summary>
    Public Function FillByProductoVenta(codigo As String, idRubros As String, conn As MySqlConnection) As Boolean
        Dim rubros = idRubros.Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) CInt(s)).ToList
        Return FillWhere(conn, Nothing, "(cod_bar = @p0 OR id = @p0) AND (baja IS NULL) AND (@p1 = 0 OR rubro_id IN (@p2))", codigo, rubros.Count, rubros)
    End Function

    ''' <summary>Los productos de ese código de barras (o id), o que contienen el filtro, con existencia en los depósitos de la sucursal.</summary>
    Public Shared Function FillListConStock(conn As MySqlConnection, trn As MySqlTransaction, filtro As String, codigo As String) As List(Of producto)
        Dim depIds = ClsEnumerados.Instancia.lst_DepositoSucursal.Select(Function(d) d.id).ToList
        Return FillListWhere(Of producto)(conn, "((@p0 <> '' AND (cod_bar = @p0 OR id = @p0)) OR (@p1 <> '' AND descripcion LIKE CONCAT('%', @p1, '%'))) AND " &
                                          "id IN (SELECT producto_id FROM producto_cantidad WHERE cantidad > 0 AND deposito_id IN (@p2))", If(codigo, ""), If(filtro, ""), depIds)
    End Function
End Class

Partial Public Class promocion_linea
    ''' <summary>Si la promoción se aplica a ese tipo de comprobante (aplicable: lista separada por comas).</summary>
    Public Function vAplicableA(tipo As String) As Boolean
        Return If(aplicable, "").Split(","c).Any(Function(a) a.Trim.Equals(tipo, StringComparison.OrdinalIgnoreCase))
    End Function

    Public ReadOnly Property vDescripcionLarga As String
        Get
            Return descripcion & If(tipo = "PORCENTAJE", " (" & descuento.ToString("0.##") & "%)", " ($" & descuento.ToString("N2") & ")")
        End Get
    End Property

    ''' <summary>
    ''' Las líneas de promociones automáticas aplicables al comprobante, vigentes para el producto (o sin producto), que alcanzan la
    ''' cantidad desde; categorías, lista y entidad no filtran cuando la promoción no las nombra.
    ''' </summary>
    Public Shared Function getLstPromocionLinea(aplicable As String, producto As producto, lstClienteCategoriaId As Object, lista_precio_id As Integer,
                                                cant As Decimal, Optional tope As Object = Nothing, Optional codigo As String = "", Optional entidad_id As Integer = 0) As List(Of promocion_linea)
        Dim tipos = If(aplicable, "").Split(","c).Select(Function(a) a.Trim).ToList
        Dim prodId = If(producto Is Nothing, 0, producto.id)
        Return FillListAll(Of promocion_linea)(Nothing).FindAll(Function(pl) pl.vAutomaticaAdic AndAlso tipos.Any(Function(t) pl.vAplicableA(t)) AndAlso
                                                                     (pl.producto_id = 0 OrElse pl.producto_id = prodId) AndAlso
                                                                     (pl.entidad_id = 0 OrElse pl.entidad_id = entidad_id) AndAlso
                                                                     (codigo = "" OrElse pl.codigo = codigo) AndAlso
                                                                     (Val(pl.vPLCantCadaAdic) = 0 OrElse cant >= CDec(Val(pl.vPLCantCadaAdic))))
    End Function
End Class

Partial Public Class log_categoria
    Public Property descripcion As String
End Class

Partial Public Class percepcion
    <TablaDB.NoColumna>
    Public Property iibb As String
        Get
            Return getAdicional("iibb")
        End Get
        Set(value As String)
            setAdicional("iibb", value)
        End Set
    End Property
    Public Property rubro_id As Integer
    Public Property impuesto_id As Integer
    Public Property Impuesto As impuesto
        Get
            Return Ref(Of impuesto)(NameOf(impuesto_id))
        End Get
        Set(value As impuesto)
            SetRef(NameOf(impuesto_id), value)
        End Set
    End Property
End Class

Partial Public Class impuesto
    Public Property valor As Decimal
End Class

Partial Public Class sucursal
    Public ReadOnly Property v_EmpresaSucursal As String
        Get
            Return Empresa.nombre & " - " & nombre
        End Get
    End Property
End Class

Partial Public Class pto_vta

End Class

Partial Public Class deposito
    Public ReadOnly Property nro_deposito As Integer
        Get
            Return id
        End Get
    End Property
End Class

Partial Public Class prefactura
End Class

Partial Public Class presupuesto
    ''' <summary>Si otro presupuesto tiene el mismo número.</summary>
    Public ReadOnly Property NroRepetido As Boolean
        Get
            Return FillListWhere(Of presupuesto)(Nothing, "nro_presupuesto = @p0 AND id <> @p1", nro_presupuesto, id).Any
        End Get
    End Property

    ''' <summary>Si el presupuesto ya está guardado con su número.</summary>
    Public ReadOnly Property Exists As Boolean
        Get
            Return NroRepetido
        End Get
    End Property

    ''' <summary>El siguiente número de presupuesto de la sucursal de la sesión (la parte que sigue al guión).</summary>
    Public Function ReturnLastNro() As Integer
        Dim sucId = ClsVariablesSesion.Instancia.Sucursal.id
        Dim nros = FillListWhere(Of presupuesto)(Nothing, "sucursal_id = @p0", sucId).Select(Function(p)
                                                                                           Dim n As Integer
                                                                                           Integer.TryParse(Mid(p.nro_presupuesto, InStr(p.nro_presupuesto, "-") + 1), n)
                                                                                           Return n
                                                                                       End Function)
        Return If(nros.Any, nros.Max, 0) + 1
    End Function

    ''' <summary>El punto de venta de la sucursal del presupuesto que emite presupuestos (o el primero).</summary>
    Public ReadOnly Property PuntoVenta As pto_vta
        Get
            Return Cache(Function()
                             Dim lst = ClsEnumerados.Instancia.lstPtoVtaSucursal
                             Return If(lst.Find(Function(p) p.hasAdicional("comprobante", "PRESUPUESTO")), If(lst.FirstOrDefault, New pto_vta))
                         End Function)
        End Get
    End Property

    Public Property EquipoEstadoPresupuesto As equipo_estado_operacion
        Get
            Return Cache(Function() If(FillListBy(Of equipo_estado_operacion)(Nothing, "presupuesto_id", id).FirstOrDefault, New equipo_estado_operacion))
        End Get
        Set(value As equipo_estado_operacion)
            SetCache(value)
        End Set
    End Property

    Public ReadOnly Property Tramite_linea As tramite_linea
        Get
            Return Cache(Function() If(FillListBy(Of tramite_linea)(Nothing, "presupuesto_id", id).FirstOrDefault, New tramite_linea))
        End Get
    End Property

    Public ReadOnly Property vCliente As String
        Get
            Return Cliente.ApeyNom
        End Get
    End Property

    Public ReadOnly Property vUsuario As String
        Get
            Return Usuario.usuario
        End Get
    End Property

    Public ReadOnly Property vSucursal As String
        Get
            Return Sucursal.nombre
        End Get
    End Property

    Public ReadOnly Property vEmpresaSucursal As String
        Get
            Return Sucursal.v_EmpresaSucursal
        End Get
    End Property

    Public ReadOnly Property vFormaPago As String
        Get
            Return If(forma_pago_id > 0, Forma_pago.nombre, "")
        End Get
    End Property

    Public ReadOnly Property vClienteVehiculo As String
        Get
            Return vCliente & If(vehiculo_id > 0, " - " & Vehiculo.vChapaMarcaModelo, "")
        End Get
    End Property

    ''' <summary>Con alguna línea sin facturar ni en una orden.</summary>
    Public ReadOnly Property vPendiente As Boolean
        Get
            Return lstPresupuestoLinea.Exists(Function(l) l.vPendiente)
        End Get
    End Property

    ''' <summary>Con todas sus líneas pendientes (nada asignado).</summary>
    Public ReadOnly Property vPendienteTotal As Boolean
        Get
            Return lstPresupuestoLinea.TrueForAll(Function(l) l.vPendiente)
        End Get
    End Property

    Public ReadOnly Property vAsignadoParcial As Boolean
        Get
            Return vPendiente AndAlso Not vPendienteTotal
        End Get
    End Property

    Public ReadOnly Property vAsignado As Boolean
        Get
            Return Not vPendienteTotal
        End Get
    End Property

    Public ReadOnly Property v_NoFacturado As Boolean
        Get
            Return Not lstPresupuestoLinea.Exists(Function(l) l.lstFacturaLinea.Any)
        End Get
    End Property

    ''' <summary>Vencido: pendiente y con más días que los de validez del parámetro.</summary>
    Public ReadOnly Property vVencido As Boolean
        Get
            Dim dias = CInt(Val(parametro.GetValor("DIAS VALIDEZ PRESUPUESTO", "15", "Días de validez de un presupuesto", ClsEnumerados.Acceso.Administrador, "PRESUPUESTO")))
            Return vPendiente AndAlso fechahora.Date.AddDays(dias) < Date.Today
        End Get
    End Property

    ''' <summary>La característica que marca un presupuesto vencido (se crea si no existe).</summary>
    Public Shared ReadOnly Property vCaracteristicaVencimiento As caracteristica
        Get
            Dim c = ClsEnumerados.Instancia.lstCaracteristica.Find(Function(x) x.descripcion = "VENCIDO" AndAlso x.tipo = "PRESUPUESTO")
            Return If(c, New caracteristica With {.descripcion = "VENCIDO", .tipo = "PRESUPUESTO"})
        End Get
    End Property

    Public ReadOnly Property vOrdenesTrabajoNro As String
        Get
            Return String.Join(", ", lstPresupuestoLinea.SelectMany(Function(l) l.lstOrdenTrabajo.Select(Function(o) o.Orden.nro_orden).Concat(l.lstOrdenProducto.Select(Function(o) o.Orden.nro_orden))).Distinct)
        End Get
    End Property

    Public ReadOnly Property v_FacturasNro As String
        Get
            Return String.Join(", ", lstPresupuestoLinea.SelectMany(Function(l) l.lstFacturaLinea.Select(Function(f) f.Factura.nro_factura)).Distinct)
        End Get
    End Property

    ''' <summary>Los presupuestos entre las fechas, filtrados por sucursal, cliente, vehículo, equipo y sucursal del cliente (0: todos), rubros de sus productos y, con sinTramite, sin trámite (las órdenes las filtra quien llama).</summary>
    Public Shared Function FillListByFiltros(desde As Date, hasta As Date, sucursal_id As Integer, cliente_id As Integer, vehiculo_id As Integer, sinOT As Boolean?,
                                             lst_rubro_ids As List(Of Integer), lstCaracteristica As Object, equipo_id As Integer, cliente_sucursal_id As Integer, sinTramite As Boolean?) As List(Of presupuesto)
        Dim lst = FillListWhere(Of presupuesto)(Nothing, "fechahora >= @p0 AND fechahora < @p1 AND (@p2 = 0 OR sucursal_id = @p2) AND (@p3 = 0 OR entidad_id = @p3 OR cliente_id = @p3) AND " &
                                                "(@p4 = 0 OR vehiculo_id = @p4) AND (@p5 = 0 OR equipo_id = @p5) AND (@p6 = 0 OR cliente_sucursal_id = @p6) ORDER BY fechahora, id",
                                                desde.Date, hasta.Date.AddDays(1), sucursal_id, cliente_id, vehiculo_id, equipo_id, cliente_sucursal_id)
        If lst_rubro_ids IsNot Nothing AndAlso lst_rubro_ids.Any Then lst = lst.FindAll(Function(p) p.lstPresupuestoLinea.Exists(Function(l) lst_rubro_ids.Contains(l.Producto.rubro_id)))
        If sinTramite.GetValueOrDefault Then lst = lst.FindAll(Function(p) p.Tramite_linea.id = 0)
        Return lst
    End Function

    Public Shared Function FillListByVehiculo(vehiculo_id As Integer, conn As MySqlConnection) As List(Of presupuesto)
        Return FillListBy(Of presupuesto)(conn, "vehiculo_id", vehiculo_id)
    End Function

    ''' <summary>Lee de una vez las líneas de los presupuestos.</summary>
    Public Shared Sub CargarRelaciones(lst As List(Of presupuesto))
        If lst.Count = 0 Then Return
        Dim lineas = FillListBy(Of presupuesto_linea)(Nothing, "presupuesto_id", lst.Select(Function(p) p.id).ToList)
        For Each p In lst
            p.lstPresupuestoLinea = lineas.FindAll(Function(l) l.presupuesto_id = p.id)
        Next
    End Sub
End Class

''' <summary>El estado de un equipo en una operación (un presupuesto).</summary>
Partial Public Class equipo_estado_operacion
    Public Property presupuesto_id As Integer
End Class

''' <summary>El trámite al que se asignó un presupuesto.</summary>
Partial Public Class tramite_linea
    Inherits TablaDB.ClsEntidadAbstract
    Public Property presupuesto_id As Integer
    Public Property tramite_id As Integer
End Class

Partial Public Class presupuesto_linea
    ''' <summary>La línea misma (para las grillas que la agrupan).</summary>
    Public ReadOnly Property presupuestoLinea As presupuesto_linea
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property vDescuento As Decimal
        Get
            Return descuento
        End Get
    End Property

    ''' <summary>Pendiente: sin facturar y sin órdenes activas.</summary>
    Public ReadOnly Property vPendiente As Boolean
        Get
            Return id = 0 OrElse (Not lstFacturaLinea.Any AndAlso vLstOrdenProductoActivos.Count = 0 AndAlso vLstOrdenTrabajoActivos.Count = 0)
        End Get
    End Property

    Public Property lstOrdenProducto As List(Of orden_producto_stk)
        Get
            Return RefList(Of orden_producto_stk)(NameOf(orden_producto_stk.presupuesto_linea_id))
        End Get
        Set(value As List(Of orden_producto_stk))
            SetCache(value)
        End Set
    End Property

    Public ReadOnly Property vLstOrdenProductoActivos As List(Of orden_producto_stk)
        Get
            Return lstOrdenProducto.FindAll(Function(o) Not o.Orden.facturada)
        End Get
    End Property

    Public ReadOnly Property vLstOrdenTrabajoActivos As List(Of orden_trabajo)
        Get
            Return lstOrdenTrabajo.FindAll(Function(o) o.anulado = 0)
        End Get
    End Property

    ''' <summary>La orden de la línea (nueva si no tiene).</summary>
    Public ReadOnly Property vOrden As orden
        Get
            Dim ot = lstOrdenTrabajo.FirstOrDefault
            If ot IsNot Nothing Then Return ot.Orden
            Dim op = lstOrdenProducto.FirstOrDefault
            Return If(op IsNot Nothing, op.Orden, New orden)
        End Get
    End Property

    Public ReadOnly Property v_Codigo As String
        Get
            Return If(producto_id > 0, Producto.cod_bar, If(trabajo_precio_id > 0, CStr(TrabajoPrecio.nro_trabajo), ""))
        End Get
    End Property

    Public ReadOnly Property vProductoDescripcion As String
        Get
            Return If(producto_id > 0, Producto.descripcion, descripcion)
        End Get
    End Property

    Public ReadOnly Property vTrabajoDescripcion As String
        Get
            Return If(trabajo_precio_id > 0, TrabajoPrecio.marca & " " & descripcion, descripcion)
        End Get
    End Property

    ''' <summary>La descripción del producto o trabajo, antes de cambiarla en la línea.</summary>
    Public ReadOnly Property vDescripcionOriginal As String
        Get
            Return If(producto_id > 0, Producto.descripcion, If(trabajo_precio_id > 0, vTrabajoDescripcion, descripcion))
        End Get
    End Property

    Public ReadOnly Property vDescripcionAmbas As String
        Get
            Return If(vDescripcionOriginal = descripcion, descripcion, descripcion & " (" & vDescripcionOriginal & ")")
        End Get
    End Property

    ''' <summary>Bultos de la línea: la cantidad dividida por las unidades por bulto del producto.</summary>
    Public ReadOnly Property vCantBultos As Decimal
        Get
            Dim porBulto = If(producto_id > 0, Val(Producto.getAdicional("unidades_bulto")), 0)
            Return If(porBulto > 0, cantidad / CDec(porBulto), 0)
        End Get
    End Property

    ''' <summary>El total de la línea sin el descuento.</summary>
    Public ReadOnly Property vTotalSinPromo As Decimal
        Get
            Return cantidad * precio
        End Get
    End Property

    Public ReadOnly Property vDescuentoUnitario As Decimal
        Get
            Return If(cantidad <> 0, descuento / cantidad, 0)
        End Get
    End Property

    Public ReadOnly Property vDescuentoMostrar As Decimal
        Get
            Return descuento
        End Get
    End Property


    ''' <summary>Las unidades de stock elegidas para la línea (no se guardan).</summary>
    <TablaDB.NoColumna>
    Public Property v_lstProductoStock As New List(Of producto_stk)
    ''' <summary>Las existencias por cantidad elegidas para la línea (no se guardan).</summary>
    <TablaDB.NoColumna>
    Public Property v_ProductoCantidad As New List(Of producto_cantidad)
End Class

Partial Public Class presupuesto_caracteristica
    Public Property UsuarioInicio As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_inicio_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_inicio_id), value)
        End Set
    End Property
End Class

Partial Public Class caracteristica
    ''' <summary>El ícono de la característica (imagen en base64 en sus adicionales), o Nothing.</summary>
    Public Function vImagen(activa As Boolean, chica As Boolean) As Image
        Dim datos = getAdicional("imagen")
        If datos = "" Then Return Nothing
        Using ms As New IO.MemoryStream(Convert.FromBase64String(datos))
            Return Image.FromStream(ms)
        End Using
    End Function
End Class

Partial Public Class propiedad
    Public Property nombre As String
End Class

Partial Public Class cliente
End Class

Partial Public Class vehiculo

End Class

Partial Public Class equipo
End Class

Partial Public Class vehiculo_estado

    ''' <summary>El último estado con fecha hasta la dada (o uno nuevo).</summary>
    Public Shared Function getVigenteHasta(lst As List(Of vehiculo_estado), fecha As Date) As vehiculo_estado
        Return If(lst.Where(Function(e) e.fecha <= fecha).OrderBy(Function(e) e.fecha).LastOrDefault, New vehiculo_estado)
    End Function
    Public Property fecha As Date
End Class

Partial Public Class equipo_estado
    Public ReadOnly Property vDatosCargados As Boolean
        Get
            Return adicionales <> ""
        End Get
    End Property


    ''' <summary>El último estado con fecha hasta la dada (o uno nuevo).</summary>
    Public Shared Function getVigenteHasta(lst As List(Of equipo_estado), fecha As Date) As equipo_estado
        Return If(lst.Where(Function(e) e.fecha <= fecha).OrderBy(Function(e) e.fecha).LastOrDefault, New equipo_estado)
    End Function
    Public Property fecha As Date
End Class

Partial Public Class cliente_vehiculo
    Public ReadOnly Property vDadoDeBaja As Boolean
        Get
            Return baja <> Date.MinValue AndAlso baja <= Date.Now
        End Get
    End Property
End Class

Partial Public Class producto_stk
    Public ReadOnly Property v_deposito_id As Integer
        Get
            Return deposito_id
        End Get
    End Property

    ''' <summary>Las unidades de stock sin vender de los productos dados, en los depósitos de la sucursal (0: todas).</summary>
    Public Shared Function FillListByParameters(vendido As Boolean, productoIds As List(Of Integer), filtro As String, sucursal_id As Integer, ParamArray otrosFiltros() As Object) As List(Of producto_stk)
        If productoIds Is Nothing OrElse productoIds.Count = 0 Then Return New List(Of producto_stk)
        Return FillListWhere(Of producto_stk)(Nothing, "vendido = @p0 AND producto_id IN (@p1) AND (@p2 = 0 OR deposito_id IN (SELECT id FROM deposito WHERE sucursal_id = @p2)) ORDER BY id",
                                              vendido, productoIds, sucursal_id)
    End Function
End Class

Partial Public Class producto_cantidad
    Public ReadOnly Property v_Descripcion As String
        Get
            Return Producto.descripcion
        End Get
    End Property

    Public Shared Function FillListByProductoDepositoSucursalIds(productoIds As List(Of Integer), depositoIds As List(Of Integer), sucursalIds As List(Of Integer), conn As MySqlConnection) As List(Of producto_cantidad)
        If productoIds.Count = 0 OrElse depositoIds.Count = 0 Then Return New List(Of producto_cantidad)
        Return FillListBy(Of producto_cantidad)(conn, "producto_id", productoIds, "deposito_id", depositoIds)
    End Function
End Class


Partial Public Class producto
    ''' <summary>Los productos cuyo código de barras es el texto o cuya descripción lo contiene (los demás filtros no se usan aquí).</summary>
    Public Shared Function FillListByFilter(conn As MySqlConnection, codigo As String, texto As String, ParamArray otrosFiltros() As Object) As List(Of producto)
        Dim t = If(String.IsNullOrWhiteSpace(texto), codigo, texto)
        Return FillListWhere(Of producto)(conn, "baja IS NULL AND (cod_bar = @p0 OR descripcion LIKE CONCAT('%', @p0, '%')) ORDER BY descripcion", If(t, ""))
    End Function
End Class

Partial Public Class trabajo_precio
    ''' <summary>Los trabajos cuyo número es el texto o cuya marca lo contiene.</summary>
    Public Shared Function FillListByFilter(conn As MySqlConnection, incluirBajas As Boolean, texto As String) As List(Of trabajo_precio)
        Return FillListWhere(Of trabajo_precio)(conn, "nro_trabajo = @p0 OR marca LIKE CONCAT('%', @p0, '%') ORDER BY nro_trabajo", texto)
    End Function
End Class

Partial Public Class orden_producto_stk
    Public Property Orden As orden
        Get
            Return Ref(Of orden)(NameOf(orden_id))
        End Get
        Set(value As orden)
            SetRef(NameOf(orden_id), value)
        End Set
    End Property
End Class

Partial Public Class orden
    Public Shared Function FillListBySucursal(sucursal_id As Integer, conn As MySqlConnection) As List(Of orden)
        Return FillListBy(Of orden)(conn, "sucursal_id", sucursal_id)
    End Function
End Class

Partial Public Class foto
    ''' <summary>El contenido a guardar (no es columna).</summary>
    <TablaDB.NoColumna>
    Public Property vArchivoAGuardar As Byte()
End Class

Partial Public Class pto_vta
    ''' <summary>El reporte de presupuesto configurado en el punto de venta.</summary>
    Public ReadOnly Property vComprobantePresupuestoAdic As String
        Get
            Return getAdicional("comprobante_presupuesto")
        End Get
    End Property
End Class

''' <summary>Propiedades configuradas por formulario (en parametro, "FORMULARIO formulario.propiedad").</summary>
Public Class formulario_configuracion
    Public Shared Function vGetPropiedad(formulario As String, propiedad As String, sucursal As Object, usuario As Object) As Object
        Return parametro.GetValor("FORMULARIO " & formulario & "." & propiedad, "", "Propiedad " & propiedad & " del formulario " & formulario, ClsEnumerados.Acceso.Administrador, "FORMULARIO")
    End Function
End Class

Partial Public Class rubro
    ''' <summary>Los rubros padres, del inmediato a la raíz.</summary>
    Public ReadOnly Property RubrosPadres As List(Of rubro)
        Get
            Return Cache(Function()
                             Dim lst As New List(Of rubro)
                             Dim r = Me
                             While r.rubro_padre_id > 0 AndAlso Not lst.Exists(Function(x) x.id = r.rubro_padre_id) AndAlso r.rubro_padre_id <> id
                                 Dim padre As New rubro
                                 If Not padre.Fill(r.rubro_padre_id, Nothing) Then Exit While
                                 lst.Add(padre)
                                 r = padre
                             End While
                             Return lst
                         End Function)
        End Get
    End Property
End Class

Partial Public Class presupuesto
    ''' <summary>El medio por el que llegó el pedido de presupuesto.</summary>
    <TablaDB.NoColumna>
    Public Property medio As String
        Get
            Return getAdicional("medio")
        End Get
        Set(value As String)
            setAdicional("medio", value)
        End Set
    End Property
End Class

Partial Public Class producto
    ''' <summary>El precio de venta para el cliente; los cálculos del producto no lo cambian aquí.</summary>
    Public Function ObtenerPrecioVtaCliente(lstCalculo As Object, cliente As cliente) As Decimal
        Return getPrecioVentaParaCLiente(Nothing, cliente)
    End Function
End Class

Partial Public Class pago_tarjeta
    Public ReadOnly Property v_TarjetaNombre As String
        Get
            Return If(tarjeta_cobro_id > 0, Tarjeta_Cobro.Tarjeta.nombre, "")
        End Get
    End Property
End Class
