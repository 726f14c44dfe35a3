Imports MySql.Data.MySqlClient

Partial Public Class factura
    Inherits TablaDB.ClsEntidadAbstract

    Public Property fiscal_lote_linea_id As Integer
    Public Property devengamiento_proceso_id As Integer
    Public Property AyNentidad As String
    Public Property Cliente As cliente
        Get
            Return Ref(Of cliente)(NameOf(entidad_id))
        End Get
        Set(value As cliente)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    Public Property ClienteSucursal As cliente_sucursal
        Get
            Return Ref(Of cliente_sucursal)(NameOf(cliente_sucursal_id))
        End Get
        Set(value As cliente_sucursal)
            SetRef(NameOf(cliente_sucursal_id), value)
        End Set
    End Property
    Public Property Comunicacion_linea As comunicacion_linea
        Get
            Return Ref(Of comunicacion_linea)(NameOf(comunicacion_linea_id))
        End Get
        Set(value As comunicacion_linea)
            SetRef(NameOf(comunicacion_linea_id), value)
        End Set
    End Property
    Public Property DevengamientoProceso As devengamiento_proceso
        Get
            Return Ref(Of devengamiento_proceso)(NameOf(devengamiento_proceso_id))
        End Get
        Set(value As devengamiento_proceso)
            SetRef(NameOf(devengamiento_proceso_id), value)
        End Set
    End Property
    Public Property Entidad As entidad
        Get
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    Public Property FacturaGarantia As String
    Public Property FiscalLoteLinea As fiscal_lote_linea
        Get
            Return Ref(Of fiscal_lote_linea)(NameOf(fiscal_lote_linea_id))
        End Get
        Set(value As fiscal_lote_linea)
            SetRef(NameOf(fiscal_lote_linea_id), value)
        End Set
    End Property
    Public Property JsonFactura As String
    Public Property Prefactura As prefactura
        Get
            Return Ref(Of prefactura)(NameOf(prefactura_id))
        End Get
        Set(value As prefactura)
            SetRef(NameOf(prefactura_id), value)
        End Set
    End Property
    Public Property Proceso As proceso
        Get
            Return Ref(Of proceso)(NameOf(proceso_id))
        End Get
        Set(value As proceso)
            SetRef(NameOf(proceso_id), value)
        End Set
    End Property
    Public Property ProcesoAnulacion As String
    Public Property Proveedor As proveedor
        Get
            Return Ref(Of proveedor)(NameOf(proveedor_id))
        End Get
        Set(value As proveedor)
            SetRef(NameOf(proveedor_id), value)
        End Set
    End Property
    Public Property ProveedorOrdenBeneficio As String
    Public Property Pto_vta As pto_vta
        Get
            Return Ref(Of pto_vta)(NameOf(pto_vta_id))
        End Get
        Set(value As pto_vta)
            SetRef(NameOf(pto_vta_id), value)
        End Set
    End Property
    Public Property Sucursal As sucursal
        Get
            Return Ref(Of sucursal)(NameOf(sucursal_id))
        End Get
        Set(value As sucursal)
            SetRef(NameOf(sucursal_id), value)
        End Set
    End Property
    Public Property Tipo As String
    Public Property Tipo_factura As String
    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property
    Public Property UsuarioNombre As String
    Public Property anulado As Integer
    Public Property cliente_sucursal_id As Integer
    Public Property comunicacion_linea_id As Integer
    Public Property conciliado As Boolean
    Public Property entidad_id As Integer
    Public Property entrega_local As Boolean
    Public Property fe_request As String
    Public Property fe_response As String
    Public Property fecha As Date
    Public Property id_web As String
    Public Property json As String
    Public Property lstHojaRutaComprobante As List(Of hoja_ruta_comprobante)
        Get
            Return RefList(Of hoja_ruta_comprobante)("factura_id")
        End Get
        Set(value As List(Of hoja_ruta_comprobante))
            SetCache(value)
        End Set
    End Property
    Public Property lst_FacturaExtra As List(Of factura_extra)
        Get
            Return RefList(Of factura_extra)("factura_id")
        End Get
        Set(value As List(Of factura_extra))
            SetCache(value)
        End Set
    End Property
    Public Property lst_FacturaImpuesto As List(Of factura_impuesto)
        Get
            Return RefList(Of factura_impuesto)("factura_id")
        End Get
        Set(value As List(Of factura_impuesto))
            SetCache(value)
        End Set
    End Property
    Public Property lst_FacturaLinea As List(Of factura_linea)
        Get
            Return RefList(Of factura_linea)("factura_id")
        End Get
        Set(value As List(Of factura_linea))
            SetCache(value)
        End Set
    End Property
    Public Property lst_Movimiento_cantidad As List(Of movimiento_cantidad)
        Get
            Return RefList(Of movimiento_cantidad)("factura_id")
        End Get
        Set(value As List(Of movimiento_cantidad))
            SetCache(value)
        End Set
    End Property
    Public Property lst_Pago As List(Of pago)
        Get
            Return RefList(Of pago)("factura_id")
        End Get
        Set(value As List(Of pago))
            SetCache(value)
        End Set
    End Property
    Public Property lst_PagoRetencion As List(Of pago_retencion)
        Get
            Return RefList(Of pago_retencion)("factura_id")
        End Get
        Set(value As List(Of pago_retencion))
            SetCache(value)
        End Set
    End Property
    Public Property lst_Prefactura As List(Of prefactura)
        Get
            Return RefList(Of prefactura)("factura_id")
        End Get
        Set(value As List(Of prefactura))
            SetCache(value)
        End Set
    End Property
    Public Property lst_movimiento As List(Of movimiento)
        Get
            Return RefList(Of movimiento)("factura_id")
        End Get
        Set(value As List(Of movimiento))
            SetCache(value)
        End Set
    End Property
    Public Property marcado As Boolean
    Public Property np_id_auxiliar As String
    Public Property nplstGarantesContratoCtaCte As String
    Public Property nro_factura As String
    Public Property observacion As String
    Public Property pagado As Boolean
    Public Property prefactura_id As Integer
    Public Property proceso_id As Integer
    Public Property proveedor_id As Integer
    Public Property pto_vta_id As Integer
    Public Property reg_real As Boolean
    Public Property sucursal_id As Integer
    Public Property ticket_proforma As String
    Public Property usuario_id As Integer
    <TablaDB.NoColumna>
    Public Property vAdicImprimirObservaciones As Boolean
        Get
            Return getAdicional("imprimir_observaciones") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("imprimir_observaciones", If(value, "1", "0"))
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vClienteSucursalAdicc As String
        Get
            Return getAdicional("cliente_sucursal_adicc")
        End Get
        Set(value As String)
            setAdicional("cliente_sucursal_adicc", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vCondicionVentaAdic As String
        Get
            Return getAdicional("condicion_venta")
        End Get
        Set(value As String)
            setAdicional("condicion_venta", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vElvafenActualizadosAdic As String
        Get
            Return getAdicional("elvafen_actualizados")
        End Get
        Set(value As String)
            setAdicional("elvafen_actualizados", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vFCEAnulacionAdic As String
        Get
            Return getAdicional("fceanulacion")
        End Get
        Set(value As String)
            setAdicional("fceanulacion", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vFECodigoComprobanteAdic As String
        Get
            Return getAdicional("fecodigo_comprobante")
        End Get
        Set(value As String)
            setAdicional("fecodigo_comprobante", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vIdClienteSucAdic As String
        Get
            Return getAdicional("id_cliente_suc")
        End Get
        Set(value As String)
            setAdicional("id_cliente_suc", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vIdClienteSucEntregaAdic As String
        Get
            Return getAdicional("id_cliente_suc_entrega")
        End Get
        Set(value As String)
            setAdicional("id_cliente_suc_entrega", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vIdFacturaGarantiaAdic As String
        Get
            Return getAdicional("id_factura_garantia")
        End Get
        Set(value As String)
            setAdicional("id_factura_garantia", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vIdPagoWebAdic As String
        Get
            Return getAdicional("id_pago_web")
        End Get
        Set(value As String)
            setAdicional("id_pago_web", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vIdWebAdic As String
        Get
            Return getAdicional("id_web")
        End Get
        Set(value As String)
            setAdicional("id_web", value)
        End Set
    End Property
    Public Const vNombreAdicCaracteristicaPie As String = "caracteristica_pie"
    Public Const vNombreAdicPie As String = "pie"
    Public Const vNombreAdicReal As String = "real"
    Public Const vNombreAdicTipoNota As String = "tipo_nota"
    <TablaDB.NoColumna>
    Public Property vPieAdic As String
        Get
            Return getAdicional("pie")
        End Get
        Set(value As String)
            setAdicional("pie", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vRealAdic As Boolean
        Get
            Return getAdicional("real") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("real", If(value, "1", "0"))
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vTipoComandaAdic As String
        Get
            Return getAdicional("tipo_comanda")
        End Get
        Set(value As String)
            setAdicional("tipo_comanda", value)
        End Set
    End Property
    Public Property vencimiento As Date
    Public Property ApeyNomV As String
    Public Property CUITV As String
    Public Property DireccionV As String
    Public Property TelefonoV As String
    Public Property canal_venta_sucursal_entidad_id As Integer
    Public Property entidad_sucursal_id As Integer
    Public Property importe_factura As Decimal
    Public Property importe_iva_liquidado As Decimal
    Public Property importe_neto_gravado As Decimal
    Public Property importe_total As Decimal
    Public Property tipo_comprobante As String
    Public Function FillByfactura(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    ''' <summary>La suma de las líneas y de los impuestos que no están borrados.</summary>
    Public ReadOnly Property v_TotalFactura As Decimal
        Get
            Return lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D").Sum(Function(l) l.v_Subtotal) +
                   lst_FacturaImpuesto.Where(Function(i) i.EstadoFila <> "D").Sum(Function(i) i.importe)
        End Get
    End Property

    ''' <summary>Abreviatura del comprobante según su tipo: Fc (venta), NC, ND, OB (orden de beneficio).</summary>
    Public ReadOnly Property v_Prefijo As String
        Get
            Select Case If(tipo_factura, "").ToUpper
                Case "NOTA DE CREDITO" : Return "NC"
                Case "NOTA DE DEBITO" : Return "ND"
                Case "ORDEN BENEFICIO" : Return "OB"
                Case Else : Return "Fc"
            End Select
        End Get
    End Property

    ''' <summary>El comprobante como se muestra: abreviatura, letra y número (Fc A 0001-00000012).</summary>
    Public ReadOnly Property v_PrefijoTipoNro As String
        Get
            Return String.Join(" ", {v_Prefijo, tipo, nro_factura}.Where(Function(s) Not String.IsNullOrWhiteSpace(s)))
        End Get
    End Property

    ''' <summary>El nombre del comprobante con su letra (FACTURA A, NOTA DE CREDITO B...).</summary>
    Public ReadOnly Property v_TipoComprobante As String
        Get
            Dim nombre = If(String.IsNullOrWhiteSpace(tipo_factura) OrElse tipo_factura.ToUpper = "VENTA", "FACTURA", tipo_factura.ToUpper)
            Return (nombre & " " & tipo).Trim
        End Get
    End Property

    ''' <summary>El IVA que contienen las líneas no borradas.</summary>
    Public ReadOnly Property v_TotalIva As Decimal
        Get
            Return lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D").Sum(Function(l) l.v_montoIvaPeso)
        End Get
    End Property

    ''' <summary>
    ''' Las facturas cuyo número es uno de los dados ("0001-00000012", o solo "00000012" en cualquier punto de venta),
    ''' de la entidad (0: cualquiera) y la letra (vacía: cualquiera). Deja en los adicionales vApeyNomC y vTotalFactura.
    ''' </summary>
    Public Shared Function FillListByComprobantes(nros As List(Of String), conn As MySqlConnection, entidad_id As Integer, tipo As String) As List(Of factura)
        Dim conds As New List(Of String)
        Dim vals As New List(Of Object) From {entidad_id, If(tipo, "")}
        For Each n In nros
            conds.Add(If(n.Contains("-"), "nro_factura = @p" & vals.Count, "nro_factura LIKE CONCAT('%-', @p" & vals.Count & ")"))
            vals.Add(n)
        Next
        If conds.Count = 0 Then Return New List(Of factura)
        Dim lst = FillListWhere(Of factura)(conn, "(@p0 = 0 OR entidad_id = @p0) AND (@p1 = '' OR tipo = @p1) AND (" & String.Join(" OR ", conds) & ") ORDER BY id", vals.ToArray)
        For Each f In lst
            f.setAdicional("vApeyNomC", f.Cliente.ApeyNom)
            f.setAdicional("vTotalFactura", f.v_TotalFactura)
        Next
        Return lst
    End Function

    Public Shared Function FillListByProcesoIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of factura)
        Return FillListBy(Of factura)(conn, "proceso_id", ids)
    End Function

    ''' <summary>La suma de las bonificaciones de las líneas no borradas.</summary>
    Public ReadOnly Property v_TotalBonificacion As Decimal
        Get
            Return lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D").Sum(Function(l) l.bonificacion)
        End Get
    End Property

End Class
