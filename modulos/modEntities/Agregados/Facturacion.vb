Imports MySql.Data.MySqlClient

' Miembros de las entidades que usa la clase de facturación de venta (ClsFacturaVta).

Partial Public Class planes_financiacion
    Public Property empresa_id As Integer
End Class

Partial Public Class pedido
    ''' <summary>Los pedidos con líneas sin facturar de las sucursales, los vendedores y las zonas del cliente dados (Nothing o vacía: todos).</summary>
    Public Shared Function FillListNoFacturados(lstSucursalId As List(Of Integer), lstVendedorId As List(Of Integer), lstZonaId As List(Of Integer), conn As MySqlConnection) As List(Of pedido)
        Dim w As New List(Of String) From {"id IN (SELECT pedido_id FROM pedido_linea WHERE factura_linea_id = 0)"}
        If lstSucursalId IsNot Nothing AndAlso lstSucursalId.Count > 0 Then w.Add("sucursal_id IN (@p0)")
        If lstVendedorId IsNot Nothing AndAlso lstVendedorId.Count > 0 Then w.Add("vendedor_id IN (@p1)")
        If lstZonaId IsNot Nothing AndAlso lstZonaId.Count > 0 Then w.Add("cliente_sucursal_id IN (SELECT id FROM cliente_sucursal WHERE zona_id IN (@p2))")
        Return FillListWhere(Of pedido)(conn, String.Join(" AND ", w) & " ORDER BY nro_comprobante, id",
                                        If(lstSucursalId, New List(Of Integer)), If(lstVendedorId, New List(Of Integer)), If(lstZonaId, New List(Of Integer)))
    End Function

    <TablaDB.NoColumna>
    Public Property vAdicListaPrecioId As Integer
        Get
            Return CInt(Val(getAdicional("lista_precio_id")))
        End Get
        Set(value As Integer)
            setAdicional("lista_precio_id", value)
        End Set
    End Property
End Class

Partial Public Class producto
    ''' <summary>La existencia del producto en los depósitos de la sucursal de la sesión.</summary>
    Public ReadOnly Property vSucursalStock As Decimal
        Get
            If id = 0 Then Return 0
            Dim depIds = ClsEnumerados.Instancia.lst_DepositoSucursal.Select(Function(d) d.id).ToList
            Return FillListBy(Of producto_cantidad)(Nothing, "producto_id", id, "deposito_id", depIds).Sum(Function(pc) pc.cantidad)
        End Get
    End Property
End Class

Partial Public Class producto_cantidad
    ''' <summary>El depósito de la orden de trabajo de la que sale la cantidad (0: ninguno).</summary>
    <TablaDB.NoColumna>
    Public Property v_DepositoOT As Integer
End Class

Partial Public Class factura
    ''' <summary>El texto del pie de la factura: la descripción de la característica elegida.</summary>
    Public Shared Function generarPie(f As factura, c As caracteristica) As String
        Return If(c Is Nothing, "", c.descripcion)
    End Function

    ''' <summary>Las facturas entre las fechas, de la sucursal de la sesión o de todas, del tipo de entidad, fiscales o no, con o sin anuladas, de los vendedores dados (vacía: todos).</summary>
    Public Shared Function FillListByRankingVentas(conn As MySqlConnection, desde As Date, hasta As Date, todasLasSucursales As Boolean, tipoEntidad As String,
                                                   fiscal As String, incluirAnuladas As Boolean, vendedores As List(Of Integer)) As List(Of factura)
        Dim lst = FillListByParameters(conn, "", desde, hasta, 0, todasLasSucursales, tipoEntidad, 0, fiscal, incluirAnuladas,
                                       If(todasLasSucursales, 0, ClsVariablesSesion.Instancia.Sucursal.id), vendedores:=vendedores)
        ' Los datos del vendedor (V) que el ranking muestra por fila.
        For Each f In lst.Where(Function(x) x.Usuario IsNot Nothing)
            f.ApeyNomV = f.Usuario.ApeyNom : f.CUITV = f.Usuario.cuitOdni : f.DireccionV = f.Usuario.domicilio
            f.TelefonoV = f.Usuario.lstTelefonoEntidad.FirstOrDefault?.numero
        Next
        Return lst
    End Function
End Class

''' <summary>La conciliación de un asiento con el extracto del banco.</summary>
Partial Public Class banco_conciliacion
    Inherits TablaDB.ClsEntidadAbstract
    Public Property libro_diario_id As Integer
End Class

Partial Public Class forma_pago
    ''' <summary>Forma de pago con que se devuelve el importe de una nota de crédito (adicional devolucion=1).</summary>
    <TablaDB.NoColumna>
    Public Property isDevolucion As Boolean
        Get
            Return getAdicional("devolucion") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("devolucion", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>De contado: no es cuenta corriente ni tiene planes de financiación en cuotas.</summary>
    Public ReadOnly Property vContado As Boolean
        Get
            If String.Equals(If(tipo, "").Trim, "CTA CTE", StringComparison.OrdinalIgnoreCase) Then Return False
            Return Not ClsEnumerados.Instancia.lst_PlanesFinanciacion.Exists(Function(p) p.forma_pago_id = id AndAlso p.cuota > 1)
        End Get
    End Property
End Class

Partial Public Class orden_entrega
    ''' <summary>El siguiente número de orden de entrega de la sucursal (la parte que sigue al guión).</summary>
    Public Shared Function ReturnLastNro(sucursal_id As Integer) As Integer
        Using cmd = Comando("SELECT COALESCE(MAX(CAST(SUBSTRING_INDEX(nro_orden, '-', -1) AS UNSIGNED)), 0) FROM orden_entrega WHERE sucursal_id = @p0",
                            ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {sucursal_id})
            Return CInt(cmd.ExecuteScalar) + 1
        End Using
    End Function
End Class

Partial Public Class factura_linea
    ''' <summary>Las últimas líneas de gastos (con tipo de gasto) de las facturas de la entidad, hasta la cantidad dada.</summary>
    Public Shared Function FillListGastoAgrupado(entidad_id As Integer, cantidad As Integer, conn As MySqlConnection) As List(Of factura_linea)
        Return FillListWhere(Of factura_linea)(conn, "gasto_tipo_id > 0 AND factura_id IN (SELECT id FROM factura WHERE entidad_id = @p0) ORDER BY id DESC LIMIT @p1", entidad_id, cantidad)
    End Function

    ''' <summary>
    ''' Las líneas de producto de las facturas entre las fechas (Nothing: sin límite), de los vendedores y las marcas dados y de las entidades dadas
    ''' (Nothing: todas); solo de clientes, sin anuladas y solo facturas, si se pide.
    ''' </summary>
    Public Shared Function FillListByAnalisisCobertura(conn As MySqlConnection, desde As Date?, hasta As Date?, lstUsuarioId As List(Of Integer), lstMarcaId As List(Of Integer),
                                                       lstEntidadId As List(Of Integer), soloClientes As Boolean, sinAnuladas As Boolean, soloFacturas As Boolean) As List(Of factura_linea)
        Dim wf As New List(Of String) From {"f.usuario_id IN (@p0)"}
        If desde.HasValue AndAlso desde.Value > #1/1/1900# Then wf.Add("f.fecha >= @p1")
        If hasta.HasValue AndAlso hasta.Value > #1/1/1900# Then wf.Add("f.fecha < @p2")
        If lstEntidadId IsNot Nothing Then wf.Add("f.entidad_id IN (@p3)")
        If soloClientes Then wf.Add("f.proveedor_id = 0")
        If sinAnuladas Then wf.Add("f.anulado = 0")
        If soloFacturas Then wf.Add("f.tipo_factura = 'FACTURA'")
        Dim where = "factura_id IN (SELECT f.id FROM factura f WHERE " & String.Join(" AND ", wf) & ") AND " &
                    "(producto_id IN (SELECT id FROM producto WHERE marca_id IN (@p4)) OR producto_stk_id IN (SELECT id FROM producto_stk WHERE marca_id IN (@p4))) ORDER BY id"
        Return FillListWhere(Of factura_linea)(conn, where, If(lstUsuarioId, New List(Of Integer)), desde.GetValueOrDefault.Date, hasta.GetValueOrDefault.Date.AddDays(1),
                                               If(lstEntidadId, New List(Of Integer)), If(lstMarcaId, New List(Of Integer)))
    End Function

    ''' <summary>El subtotal de la línea sin IVA ni impuesto suntuario: el precio neto por la cantidad menos la bonificación neta.</summary>
    Public ReadOnly Property vSubtotalSinIva As Decimal
        Get
            Return v_PrecioSinIva * cantidad - v_BonificacionSinIva
        End Get
    End Property

    ''' <summary>El importe unitario neto (sin IVA ni impuesto suntuario), con la bonificación descontada.</summary>
    Public ReadOnly Property ImporteNeto As Decimal
        Get
            Return If(cantidad = 0, v_PrecioSinIva, v_PrecioSinIva - v_BonificacionSinIva / cantidad)
        End Get
    End Property
End Class

Partial Public Class proceso
    Public Sub New(categoria As String)
        Me.New(categoria, "")
    End Sub
End Class

Partial Public Class movimiento_comprobante
    Public Property Movimiento_estado As movimiento_estado
        Get
            Return Ref(Of movimiento_estado)(NameOf(movimiento_estado_id))
        End Get
        Set(value As movimiento_estado)
            SetRef(NameOf(movimiento_estado_id), value)
        End Set
    End Property
End Class

Partial Public Class pago_tarjeta
    ''' <summary>Los movimientos del cupón.</summary>
    Public ReadOnly Property lst_PagoTarjetaMovimiento As List(Of movimiento_comprobante)
        Get
            Return lst_MovimientoComprobante
        End Get
    End Property

    ''' <summary>El cupón está en la sucursal de la sesión: sin movimientos, o su último movimiento es de esta sucursal y no es un egreso.</summary>
    Public ReadOnly Property v_EnSucursal As Boolean
        Get
            Dim ult = lst_MovimientoComprobante.OrderBy(Function(m) m.fechahora).ThenBy(Function(m) m.id).LastOrDefault
            Return ult Is Nothing OrElse (ult.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id AndAlso Not String.Equals(ult.Movimiento_estado.efecto, "EGRESO", StringComparison.OrdinalIgnoreCase))
        End Get
    End Property
End Class

Partial Public Class pago_vale
    ''' <summary>El último movimiento del vale; uno nuevo si no tiene.</summary>
    Public ReadOnly Property vUltimoMovimiento As movimiento_comprobante
        Get
            If id = 0 Then Return New movimiento_comprobante
            Return If(FillListBy(Of movimiento_comprobante)(Nothing, "pago_vale_id", id).OrderBy(Function(m) m.fechahora).ThenBy(Function(m) m.id).LastOrDefault, New movimiento_comprobante)
        End Get
    End Property

    ''' <summary>Los números de comprobante de las cuotas del vale.</summary>
    Public ReadOnly Property vNroComprobante As String
        Get
            Return String.Join("-", lstPagoValeLinea.Select(Function(l) l.nro_comprobante).Distinct)
        End Get
    End Property
End Class

Partial Public Class fiscal_lote
    ''' <summary>
    ''' Los lotes de los controladores del punto de venta abiertos entre las fechas, del controlador y el usuario dados (0: todos),
    ''' solo los abiertos si se pide, y de los ids dados (Nothing: todos).
    ''' </summary>
    Public Shared Function FillListByParameters(pto_vta_id As Integer, desde As Date, hasta As Date, fiscal_id As Integer, usuario_id As Integer,
                                                soloAbiertos As Boolean, ids As List(Of Integer)) As List(Of fiscal_lote)
        Dim w As New List(Of String) From {"fiscal_id IN (SELECT id FROM fiscal WHERE pto_vta_id = @p0)", "fecha_apertura >= @p1", "fecha_apertura < @p2"}
        If fiscal_id > 0 Then w.Add("fiscal_id = @p3")
        If usuario_id > 0 Then w.Add("usuario_id = @p4")
        If soloAbiertos Then w.Add("fecha_cierre IS NULL")
        If ids IsNot Nothing Then w.Add("id IN (@p5)")
        Return FillListWhere(Of fiscal_lote)(Nothing, String.Join(" AND ", w) & " ORDER BY nro_lote, id",
                                             pto_vta_id, desde.Date, hasta.Date.AddDays(1), fiscal_id, usuario_id, If(ids, New List(Of Integer)))
    End Function
End Class

Partial Public Class cliente_sucursal
    ''' <summary>El nombre de la sucursal del cliente y su dirección.</summary>
    Public ReadOnly Property v_NombreDireccion As String
        Get
            Return String.Join(" - ", {If(nombre <> "", nombre, vClienteAyN), direccion}.Where(Function(x) Not String.IsNullOrWhiteSpace(x)))
        End Get
    End Property
End Class

Partial Public Class orden_producto_stk
    Public Property producto_id As Integer
    Public Property deposito_id As Integer
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property

    ''' <summary>El código de barras de la unidad o, sin unidad, del producto.</summary>
    Public ReadOnly Property v_ProdCodBar As String
        Get
            If producto_stk_id > 0 Then Return Producto_stk.cod_bar
            Return If(producto_id > 0, Producto.cod_bar, "")
        End Get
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
    Public Property vOrdenAdic As Integer
        Get
            Return CInt(Val(getAdicional("orden")))
        End Get
        Set(value As Integer)
            setAdicional("orden", value)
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
End Class

Partial Public Class orden_trabajo
    Public Property observacion As String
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
    Public Property vOrdenAdic As Integer
        Get
            Return CInt(Val(getAdicional("orden")))
        End Get
        Set(value As Integer)
            setAdicional("orden", value)
        End Set
    End Property
End Class

Partial Public Class orden
    ''' <summary>El último estado del vehículo de la orden; uno nuevo si no tiene.</summary>
    Public ReadOnly Property vVehiculoEstado As vehiculo_estado
        Get
            If vehiculo_id = 0 Then Return New vehiculo_estado
            Return vehiculo_estado.getVigenteHasta(Vehiculo.lstVehiculoEstado, Date.MaxValue)
        End Get
    End Property

    ''' <summary>El estado de la orden tal como está guardado: el de su última línea de estado en la base.</summary>
    Public ReadOnly Property vEstadoEnBase As String
        Get
            If id = 0 Then Return ""
            Dim ultima = FillListBy(Of orden_linea)(Nothing, "orden_id", id).OrderBy(Function(l) l.fechahora).ThenBy(Function(l) l.id).LastOrDefault
            Return If(ultima Is Nothing, "", ultima.estado)
        End Get
    End Property

    ''' <summary>Los presupuestos de las operaciones y productos de la orden.</summary>
    Public ReadOnly Property vLstPresupuestos As List(Of presupuesto)
        Get
            Dim ids = lst_OrdenTrabajo.Where(Function(t) t.presupuesto_linea_id > 0).Select(Function(t) t.PresupuestoLinea.presupuesto_id).
                      Union(lst_OrdenProducto_stk.Where(Function(p) p.presupuesto_linea_id > 0).Select(Function(p) p.PresupuestoLinea.presupuesto_id)).
                      Where(Function(i) i > 0).Distinct.ToList
            If ids.Count = 0 Then Return New List(Of presupuesto)
            Return FillListBy(Of presupuesto)(Nothing, "id", ids)
        End Get
    End Property
End Class

Partial Public Class vehiculo_estado
    Public Property km_actual As Integer
End Class

Partial Public Class presupuesto
    ''' <summary>La patente, marca y modelo del vehículo del presupuesto.</summary>
    Public ReadOnly Property vVehiculo As String
        Get
            Return If(vehiculo_id > 0, Vehiculo.vChapaMarcaModelo, "")
        End Get
    End Property
End Class

Partial Public Class afip_tablas
    ''' <summary>Si el código de comprobante de ARCA es de factura de crédito electrónica MiPyMEs (factura, nota de débito o de crédito A, B o C).</summary>
    Public Shared Function TipoCbteEsFacturaCredito(codigo As String) As Boolean
        Return {201, 202, 203, 206, 207, 208, 211, 212, 213}.Contains(CInt(Val(codigo)))
    End Function

    ''' <summary>Si el comprobante va como factura de crédito electrónica: lo es su propio código o el del comprobante que asocia.</summary>
    Public Shared Function HacerFacturaCreditoElectronica(f As factura, codComprobanteAsociado As String) As Boolean
        Return TipoCbteEsFacturaCredito(f.vFECodigoComprobanteAdic) OrElse TipoCbteEsFacturaCredito(codComprobanteAsociado)
    End Function
End Class

Partial Public Class cliente_usuario_sucursal
    ''' <summary>1 si el usuario tiene el rol dado con el cliente (adicional roles, separados por |); si no, 0.</summary>
    Public Function getPermisoRol(rol As String) As Integer
        Return If(hasAdicional("roles", rol), 1, 0)
    End Function

    ''' <summary>Le da al usuario el rol dado con el cliente.</summary>
    Public Sub setPermisoRol(rol As String)
        If getPermisoRol(rol) = 1 Then Return
        Dim roles = getAdicional("roles")
        setAdicional("roles", If(roles = "", rol, roles & "|" & rol))
    End Sub
End Class

Partial Public Class movimiento
    Public Property Movimiento_estado As movimiento_estado
        Get
            Return Ref(Of movimiento_estado)(NameOf(movimiento_estado_id))
        End Get
        Set(value As movimiento_estado)
            SetRef(NameOf(movimiento_estado_id), value)
        End Set
    End Property
End Class

Partial Public Class movimiento_estado
    Public ReadOnly Property es_ingreso As Boolean
        Get
            Return String.Equals(If(tipo, "").Trim, "INGRESO", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property
End Class

Partial Public Class reserva
    Public ReadOnly Property vHaveCheckOut As Boolean
        Get
            Return checkout > #1/1/1900#
        End Get
    End Property
End Class

''' <summary>Un trámite (agrupa presupuestos).</summary>
Partial Public Class tramite
    Inherits TablaDB.ClsEntidadAbstract
    Public Property estado As String
End Class

Partial Public Class tramite_linea
    Public Property Tramite As tramite
        Get
            Return Ref(Of tramite)(NameOf(tramite_id))
        End Get
        Set(value As tramite)
            SetRef(NameOf(tramite_id), value)
        End Set
    End Property
End Class

Partial Public Class usuario
    ''' <summary>Los clientes asignados al usuario, por sucursal.</summary>
    Public ReadOnly Property vListaClientesSucursal As List(Of cliente_usuario_sucursal)
        Get
            Return Cache(Function() If(id = 0, New List(Of cliente_usuario_sucursal), FillListBy(Of cliente_usuario_sucursal)(Nothing, "usuario_id", id)))
        End Get
    End Property
End Class

Partial Public Class remito_linea
    Public Property Remito As remito
        Get
            Return Ref(Of remito)(NameOf(remito_id))
        End Get
        Set(value As remito)
            SetRef(NameOf(remito_id), value)
        End Set
    End Property
End Class

''' <summary>Lectura de los descuentos de promoción de una línea como método.</summary>
Public Module FacturaLineaPromocion
    <System.Runtime.CompilerServices.Extension>
    Public Function get_vAdicPromocionFactura(fl As factura_linea, promocion_linea_id As Integer) As Decimal
        Return fl.vAdicPromocionFactura(promocion_linea_id)
    End Function
End Module
