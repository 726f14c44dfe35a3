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
End Class

Partial Public Class ClsMain

End Class

Partial Public Class pedido




End Class

Partial Public Class pedido_linea





    ''' <summary>Línea de cambio (el cliente devuelve la mercadería y se le entrega otra igual).</summary>

    ''' <summary>Línea de promoción que solo lleva el descuento (precio 0) de una promoción FACTURA CLIENTE.</summary>

    ''' <summary>El producto al que corresponde una línea de promoción.</summary>

    ''' <summary>Cantidad elegida para quitar de la línea (no se guarda).</summary>
End Class

Partial Public Class cliente_sucursal
    ''' <summary>El nombre de la sucursal del cliente.</summary>






End Class

Partial Public Class cliente


End Class

Partial Public Class entidad
End Class

Partial Public Class rubro
End Class

Partial Public Class producto




End Class

Partial Public Class promocion_linea


End Class

Partial Public Class log_categoria
End Class

Partial Public Class percepcion
End Class

Partial Public Class impuesto
End Class

Partial Public Class sucursal
End Class

Partial Public Class pto_vta

End Class

Partial Public Class deposito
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
            Return Not lstPresupuestoLinea.Exists(Function(l) l.lstFacturaLinea.Any) AndAlso Not vMarcadoFacturado
        End Get
    End Property

    ''' <summary>Si la factura hecha del presupuesto lo marcó con la característica PRESUPUESTO.FACTURADO.</summary>
    Public ReadOnly Property vMarcadoFacturado As Boolean
        Get
            Return lst_PresupuestoCaracteristica.Exists(Function(c) c.Caracteristica.tipo = "PRESUPUESTO.FACTURADO")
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

    ''' <summary>Pendiente: sin facturar (ni su presupuesto con la característica PRESUPUESTO.FACTURADO que deja la factura) y sin órdenes activas.</summary>
    Public ReadOnly Property vPendiente As Boolean
        Get
            Return id = 0 OrElse (Not lstFacturaLinea.Any AndAlso Not Presupuesto.vMarcadoFacturado AndAlso
                                  vLstOrdenProductoActivos.Count = 0 AndAlso vLstOrdenTrabajoActivos.Count = 0)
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


    Public ReadOnly Property vProductoDescripcion As String
        Get
            Return If(producto_id > 0, Producto.descripcion, descripcion)
        End Get
    End Property

    Public ReadOnly Property vTrabajoDescripcion As String
        Get
            Return If(trabajo_precio_id > 0, TrabajoPrecio.marca & " " & TrabajoPrecio.descripcion, descripcion)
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
            Return baja > #1/1/1900# AndAlso baja <= Date.Now
        End Get
    End Property
End Class

Partial Public Class producto_stk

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
