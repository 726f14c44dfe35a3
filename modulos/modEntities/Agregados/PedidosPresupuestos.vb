Imports MySql.Data.MySqlClient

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
        If fecha = Date.MinValue Then fecha = FechaHoy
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

Partial Public Class log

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
