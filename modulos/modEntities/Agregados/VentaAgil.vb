Imports MySql.Data.MySqlClient

''' <summary>Nombres de los parámetros que lee la venta ágil.</summary>
Public Class ParamNames
    Public Const PREVISUALIZAR_IMPRESION_COMANDA As String = "PREVISUALIZAR IMPRESION COMANDA"
End Class

''' <summary>Los comprobantes a los que se aplica una línea de promoción (promocion_linea.aplicable).</summary>
Public Module EtiquetasAplicable
    Public Const ETIQ_FACTURA_CLIENTE As String = "FACTURA CLIENTE"
    Public Const ETIQ_NOTA_DE_CREDITO As String = "NOTA DE CREDITO"
    Public Const ETIQ_NOTA_DE_CREDITO_PROVEEDOR As String = "NOTA DE CREDITO PROVEEDOR"
End Module

''' <summary>Condición frente al IVA (códigos de AFIP).</summary>
Partial Public Class condicion_iva
    Inherits TablaDB.ClsEntidadAbstract

    Public Const CondicionIVAResponsableInscripto As Integer = 1

    Public Property descripcion As String
End Class

Partial Public Class proveedor_categoria
    Inherits TablaDB.ClsEntidadAbstract

    Public Property categoria As String
End Class

Partial Public Class proveedor
    Public Property proveedor_categoria_id As Integer

    Public ReadOnly Property v_ProveedorAyN As String
        Get
            Return If(String.IsNullOrWhiteSpace(razon_social), Entidad.ApeyNom, razon_social)
        End Get
    End Property

    ''' <summary>Los proveedores de las categorías dadas (ninguna: todos), sin los dados de baja salvo que se pidan.</summary>
    Public Shared Function FillListByFilter(conn As MySqlConnection, apellido As String, razonSocial As String, cuit As String, localidad_id As Integer,
                                            otro As String, incluirBajas As Boolean, lstCategoriaIds As List(Of Integer)) As List(Of proveedor)
        Dim ids = If(lstCategoriaIds, New List(Of Integer))
        Return FillListWhere(Of proveedor)(conn, "(@p0 = 0 OR proveedor_categoria_id IN (@p1)) AND (@p2 OR entidad_id IN (SELECT e.id FROM entidad e WHERE e.baja = 0)) ORDER BY razon_social",
                                           ids.Count, ids, incluirBajas)
    End Function
End Class

Partial Public Class forma_pago
    Public Property signo As Integer = 1
    Public Property idioma_pais_id As Integer = 1
End Class

Partial Public Class factura
    ''' <summary>Fecha y hora en que se procesó el comprobante.</summary>
    Public ReadOnly Property vFechahoraProceso As Date
        Get
            Return Proceso.fechahora
        End Get
    End Property

    ''' <summary>El último número de comanda (ticket_proforma "prefijo número") de la sucursal; con siguiente, el que sigue.</summary>
    Public Shared Function ReturnLastTicketProformaPrefijo(sucursal_id As Integer, prefijo As String, siguiente As Boolean) As Integer
        Using cmd = Comando("SELECT COALESCE(MAX(CAST(SUBSTRING(ticket_proforma, @p2) AS UNSIGNED)), 0) FROM factura WHERE sucursal_id = @p0 AND ticket_proforma LIKE CONCAT(@p1, ' %')",
                            ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {sucursal_id, prefijo, prefijo.Length + 2})
            Return CInt(cmd.ExecuteScalar) + If(siguiente, 1, 0)
        End Using
    End Function

    ''' <summary>Lee los movimientos de cheque de las líneas, para asentarlos con el comprobante.</summary>
    Public Sub PrecargarChequesDeLineas()
        For Each fl In lst_FacturaLinea
            fl.Cheque_Movimiento.factura_linea_id = fl.id
        Next
    End Sub
End Class

Partial Public Class cliente
    ''' <summary>La primera categoría del cliente (una vacía si no tiene).</summary>
    Public ReadOnly Property vPrimerCliCategoria As cliente_cliente_cat
        Get
            Return If(lst_ClienteClienteCat.FirstOrDefault, New cliente_cliente_cat With {.cliente_id = id})
        End Get
    End Property

    ''' <summary>Los clientes cuyo nombre, razón social, documento o id coinciden con el texto.</summary>
    Public Shared Function FillListByStrBusqueda(texto As String, incluirBajas As Boolean, conn As MySqlConnection, Optional limite As Integer = 0, Optional otro As Object = Nothing) As List(Of cliente)
        Dim lst = FillListWhere(Of cliente)(conn, "(ApeyNom LIKE CONCAT('%', @p0, '%') OR razon_social LIKE CONCAT('%', @p0, '%') OR cuitOdni = @p0 OR CAST(id AS CHAR) = @p0) AND (@p1 OR baja = 0) ORDER BY ApeyNom",
                                            If(texto, "").Trim, incluirBajas)
        Return If(limite > 0, lst.Take(limite).ToList, lst)
    End Function
End Class

Partial Public Class producto
    ''' <summary>El precio de venta del producto (en la lista dada, el de su cálculo PRECIO VENTA si tiene).</summary>
    Public ReadOnly Property vPrecioVta(moneda_id As Integer, lista_precio_id As Integer) As Decimal
        Get
            Return ObtenerPrecioVtaCliente(lstProductoCalculo, Nothing)
        End Get
    End Property

    ''' <summary>La primera foto del producto (una vacía si no tiene).</summary>
    Public ReadOnly Property vFirstFoto As foto
        Get
            Return If(lst_Foto.FirstOrDefault, New foto)
        End Get
    End Property

    ''' <summary>Los productos vigentes de los rubros y marcas dados (lista vacía: sin filtro).</summary>
    Public Shared Function FillListByFilter(conn As MySqlConnection, rubroIds As List(Of Integer), marcaIds As List(Of Integer), ParamArray otrosFiltros() As Object) As List(Of producto)
        Dim r = If(rubroIds, New List(Of Integer))
        Dim m = If(marcaIds, New List(Of Integer))
        Return FillListWhere(Of producto)(conn, "baja IS NULL AND (@p0 = 0 OR rubro_id IN (@p1)) AND (@p2 = 0 OR marca_id IN (@p3)) ORDER BY descripcion", r.Count, r, m.Count, m)
    End Function
End Class

Partial Public Class rubro
    Public Property orden As Integer

    Public ReadOnly Property vFirstFoto As foto
        Get
            Return If(lstFoto.FirstOrDefault, New foto)
        End Get
    End Property
End Class

Partial Public Class foto
    Public Shared Function FillListByRubroIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of foto)
        If ids Is Nothing OrElse ids.Count = 0 Then Return New List(Of foto)
        Return FillListBy(Of foto)(conn, "rubro_id", ids)
    End Function
End Class

Partial Public Class promocion_linea
    Public Shared Function FillListByPromocionLinea(id As Integer, conn As MySqlConnection) As List(Of promocion_linea)
        Return FillListBy(Of promocion_linea)(conn, "id", id)
    End Function

    ''' <summary>La línea hace un descuento (porcentaje o importe).</summary>
    Public ReadOnly Property vPromoUtilizaDescuento As Boolean
        Get
            Return (tipo = "PORCENTAJE" OrElse tipo = "IMPORTE") AndAlso descuento <> 0
        End Get
    End Property

    ''' <summary>La línea fija un precio.</summary>
    Public ReadOnly Property vPromPreciosUtilizan As Boolean
        Get
            Return tipo = "PRECIO"
        End Get
    End Property

    ''' <summary>La línea fija un precio a partir de una cantidad.</summary>
    Public ReadOnly Property vPromUtilizaPrecioConCant As Boolean
        Get
            Return tipo = "PRECIO" AndAlso vPLCantDesdeAdic > 0
        End Get
    End Property

    ''' <summary>La línea bonifica por cada cantidad comprada (compra X, lleva Y).</summary>
    Public ReadOnly Property vPromociones_Compra_X_CantidadUtilizan As Boolean
        Get
            Return Val(vPLCantCadaAdic) > 0
        End Get
    End Property
End Class

Partial Public Class promocion
    Public Property cuenta_recargo_id As Integer
End Class

Partial Public Class retencion
    Public Property cuenta_id As Integer
End Class

Partial Public Class gasto_tipo
    Public Property descripcion As String
End Class

Partial Public Class factura_linea
    Public ReadOnly Property vGastoTipo As String
        Get
            Return If(gasto_tipo_id > 0, Gasto_tipo.descripcion, "")
        End Get
    End Property
End Class

Partial Public Class convenio
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
    Public Property comision As Decimal
    Public Property cuenta_id As Integer
    Public Property centro_costo_id As Integer
End Class

Partial Public Class pago_vale
    Public Property convenio_id As Integer
    Public Property Convenio As convenio
        Get
            Return Ref(Of convenio)(NameOf(convenio_id))
        End Get
        Set(value As convenio)
            SetRef(NameOf(convenio_id), value)
        End Set
    End Property
End Class

Partial Public Class libro_iva_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property libro_diario_id As Integer
    Public Property excluir As Boolean
End Class

Partial Public Class libro_diario
    ''' <summary>Las cuotas de cuenta corriente del cliente (asientos en las cuentas de las formas de pago CTA CTE y en las de interés de los planes) por ese comprobante ("": todos), sin los asientos dados; conciliado Nothing: ambos.</summary>
    Public Shared Function FillListByCuotasCliente(conn As MySqlConnection, entidad_id As Integer, excluirIds As List(Of Integer), soloCuotas As Boolean, comprobante As String,
                                                   p5 As Object, conciliado As Boolean?, p7 As Object, p8 As Object, p9 As Integer, p10 As Boolean, reg_real As Boolean) As List(Of libro_diario)
        Dim ids = If(excluirIds, New List(Of Integer))
        Return FillListWhere(Of libro_diario)(conn, "entidad_id = @p0 AND (cuenta_id IN (SELECT cuenta_id FROM forma_pago WHERE tipo = @p7 AND cuenta_id <> 0) OR cuenta_id IN (SELECT cuenta_interes_id FROM planes_financiacion WHERE cuenta_interes_id <> 0)) AND (@p1 = '' OR comprobante = @p1) AND (@p2 IS NULL OR conciliado = @p2) AND reg_real = @p3 AND (@p4 = 0 OR cuota > 0) AND (@p5 = 0 OR id NOT IN (@p6)) ORDER BY id",
                                              entidad_id, If(comprobante, ""), conciliado, reg_real, soloCuotas, ids.Count, ids, "CTA CTE")
    End Function
End Class

Partial Public Class cheque
    ''' <summary>El último movimiento del cheque.</summary>
    Public ReadOnly Property vUltimoMovimiento As cheque_movimiento
        Get
            Return If(lstChequeMovimiento.OrderBy(Function(x) x.fechahora).ThenBy(Function(x) x.id).LastOrDefault, New cheque_movimiento With {.cheque_id = id})
        End Get
    End Property

    ''' <summary>Si el cheque sigue en cartera: no rechazado, y su último movimiento no es un egreso.</summary>
    Public ReadOnly Property vEnCartera As Boolean
        Get
            Return rechazado = "" AndAlso vUltimoMovimiento.Movimiento_estado.tipo <> "EGRESO"
        End Get
    End Property

    ''' <summary>Si el cheque entró en un asiento conciliado (su primer movimiento).</summary>
    Public ReadOnly Property vConciliado As Boolean
        Get
            Dim primero = lstChequeMovimiento.OrderBy(Function(x) x.fechahora).ThenBy(Function(x) x.id).FirstOrDefault
            Return primero IsNot Nothing AndAlso primero.LibroDiario.conciliado
        End Get
    End Property
End Class

Partial Public Class comunicacion_cat
    Public Property nombre As String
    Public Property tipo As String

    ''' <summary>El id de la categoría de ese nombre y tipo (0 si no existe).</summary>
    Public Shared Function getComunicacionCatId(nombre As String, tipo As String) As Integer
        Dim c = ClsEnumerados.Instancia.lst_ComunicacionCat.Find(Function(x) x.nombre = nombre AndAlso x.tipo = tipo)
        Return If(c Is Nothing, 0, c.id)
    End Function
End Class

Partial Public Class material
    Inherits TablaDB.ClsEntidadAbstract

    Public Property descripcion As String
    Public Property costo As Decimal
    Public Property moneda_id As Integer
End Class

Partial Public Class orden_material
    Inherits TablaDB.ClsEntidadAbstract

    Public Property orden_id As Integer
    Public Property material_id As Integer
    Public Property pertenece As String
    Public Property cantidad As Decimal
    Public Property importe As Decimal
    Public Property bonificacion As Decimal
    Public Property promocion_linea_id As Integer
    Public Property Material As material
        Get
            Return Ref(Of material)(NameOf(material_id))
        End Get
        Set(value As material)
            SetRef(NameOf(material_id), value)
        End Set
    End Property
    Public Property PromocionLinea As promocion_linea
        Get
            Return Ref(Of promocion_linea)(NameOf(promocion_linea_id))
        End Get
        Set(value As promocion_linea)
            SetRef(NameOf(promocion_linea_id), value)
        End Set
    End Property

    Public ReadOnly Property vSubTotal As Decimal
        Get
            Return importe - bonificacion
        End Get
    End Property

    ''' <summary>El costo del material usado, en pesos.</summary>
    Public ReadOnly Property v_costo As Decimal
        Get
            Return cantidad * Material.costo * If(Material.moneda_id > 1, New moneda(Material.moneda_id).cotizacion, 1D)
        End Get
    End Property
End Class

Partial Public Class orden
    Public Property lst_OrdenMaterial As List(Of orden_material)
        Get
            Return RefList(Of orden_material)("orden_id")
        End Get
        Set(value As List(Of orden_material))
            SetCache(value)
        End Set
    End Property

    ''' <summary>El costo de la orden: materiales de taller, fornituras y trabajos.</summary>
    Public ReadOnly Property v_costoConTalleres As Decimal
        Get
            Return lst_OrdenMaterial.FindAll(Function(x) x.pertenece = "TALLER").Sum(Function(x) x.v_costo) +
                   lst_OrdenProducto_stk.FindAll(Function(x) x.tipo = "FORNITURA").Sum(Function(x) x.Producto_stk.v_CostoVariable) +
                   lst_OrdenTrabajo.Sum(Function(x) x.vSubTotalCosto)
        End Get
    End Property
End Class

Partial Public Class producto_stk
    Public ReadOnly Property v_CostoVariable As Decimal
        Get
            Return vCostoBruto
        End Get
    End Property
End Class

Partial Public Class trabajo_precio
    ''' <summary>El costo del trabajo en pesos.</summary>
    Public ReadOnly Property v_costoPesos As Decimal
        Get
            Return costo * If(moneda_id > 1, New moneda(moneda_id).cotizacion, 1D)
        End Get
    End Property
End Class

Partial Public Class orden_trabajo
    Public Property precio_pactado As Decimal
    Public Property bonificacion_cliente As Decimal

    ''' <summary>El precio pactado en pesos (en la moneda del trabajo).</summary>
    Public ReadOnly Property vPrecioPactadoPesos As Decimal
        Get
            Return precio_pactado * If(Trabajo_precio.moneda_id > 1, New moneda(Trabajo_precio.moneda_id).cotizacion, 1D)
        End Get
    End Property

    Public ReadOnly Property vSubTotalPrecio As Decimal
        Get
            Return precio_pactado - bonificacion_cliente
        End Get
    End Property

    Public ReadOnly Property vSubTotalCosto As Decimal
        Get
            Return Trabajo_precio.v_costoPesos
        End Get
    End Property
End Class
