Imports MySql.Data.MySqlClient

Partial Public Class factura
    Inherits TablaDB.ClsEntidadAbstract

    Public Property fiscal_lote_linea_id As Integer
    Public Property devengamiento_proceso_id As Integer
    Private _ayNentidad As String
    ''' <summary>El nombre de la entidad del comprobante: el guardado o, si no lo tiene, el de su entidad.</summary>
    Public Property AyNentidad As String
        Get
            Return If(String.IsNullOrWhiteSpace(_ayNentidad) AndAlso entidad_id <> 0, Entidad.ApeyNom, _ayNentidad)
        End Get
        Set(value As String)
            _ayNentidad = value
        End Set
    End Property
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
    ''' <summary>La factura de garantía asociada (adicional id_factura_garantia); Nothing si no hay.</summary>
    <TablaDB.NoColumna>
    Public Property FacturaGarantia As factura
        Get
            Return Cache(Function()
                             If vIdFacturaGarantiaAdic = 0 Then Return Nothing
                             Dim f As New factura
                             Return If(f.Fill(vIdFacturaGarantiaAdic, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva), f, Nothing)
                         End Function)
        End Get
        Set(value As factura)
            SetCache(value)
            vIdFacturaGarantiaAdic = If(value Is Nothing, 0, value.id)
        End Set
    End Property
    ''' <summary>La línea de lote fiscal que asocia la factura a su lote (la última, si se asoció más de una vez); sin ella, una nueva que apunta aquí, sin estado: no se guarda hasta que se la marque "N".</summary>
    Public Property FiscalLoteLinea As fiscal_lote_linea
        Get
            Return Cache(Function() If(FillListWhere(Of fiscal_lote_linea)(Nothing, "factura_id = @p0 AND @p0 > 0 ORDER BY id DESC", id).FirstOrDefault, New fiscal_lote_linea With {.factura_id = id, .EstadoFila = ""}))
        End Get
        Set(value As fiscal_lote_linea)
            SetCache(value)
        End Set
    End Property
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
    Public Property ProcesoAnulacion As proceso
        Get
            Return Ref(Of proceso)(NameOf(anulado))
        End Get
        Set(value As proceso)
            SetRef(NameOf(anulado), value)
        End Set
    End Property
    Public Property Proveedor As proveedor
        Get
            Return Ref(Of proveedor)(NameOf(proveedor_id))
        End Get
        Set(value As proveedor)
            SetRef(NameOf(proveedor_id), value)
        End Set
    End Property
    ''' <summary>El proveedor de la orden de beneficio (proveedor_id).</summary>
    Public Property ProveedorOrdenBeneficio As proveedor
        Get
            Return Proveedor
        End Get
        Set(value As proveedor)
            Proveedor = value
        End Set
    End Property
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
    Public Property id_web As Integer
    Private _json As String = ""
    ''' <summary>Datos adicionales en JSON (ver JsonFactura); al cambiar, se vuelven a leer.</summary>
    Public Property json As String
        Get
            Return _json
        End Get
        Set(value As String)
            _json = value
            SetCache(Nothing, NameOf(JsonFactura))
            SetCache(Nothing, NameOf(nplstGarantesContratoCtaCte))
        End Set
    End Property

    <TablaDB.NoColumna>
    Public Property JsonFactura As DatosJsonComprobante
        Get
            Return Cache(Function() DatosJsonComprobante.Leer(_json))
        End Get
        Set(value As DatosJsonComprobante)
            SetCache(value)
        End Set
    End Property

    ''' <summary>Los garantes del contrato en cuenta corriente guardados en el json; asignarle Nothing hace que se vuelvan a leer.</summary>
    <TablaDB.NoColumna>
    Public Property nplstGarantesContratoCtaCte As List(Of entidad)
        Get
            Return Cache(Function() JsonFactura.Garantes)
        End Get
        Set(value As List(Of entidad))
            SetCache(value)
        End Set
    End Property

    ''' <summary>Pasa los datos de JsonFactura a la columna json.</summary>
    Public Sub ConvertJsonToString()
        _json = Newtonsoft.Json.JsonConvert.SerializeObject(JsonFactura)
    End Sub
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
    Public Property nro_factura As String
    Public Property observacion As String
    Public Property pagado As Boolean
    Public Property prefactura_id As Integer
    Public Property proceso_id As Integer
    Public Property proveedor_id As Integer
    Public Property pto_vta_id As Integer
    ''' <summary>Si el comprobante es del registro real; la factura ficticia lo pone en False.</summary>
    Public Property reg_real As Boolean = True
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
    Public Property vIdFacturaGarantiaAdic As Integer
        Get
            Return CInt(Val(getAdicional("id_factura_garantia")))
        End Get
        Set(value As Integer)
            If value <> vIdFacturaGarantiaAdic Then SetCache(Nothing, NameOf(FacturaGarantia))
            setAdicional("id_factura_garantia", If(value = 0, "", CStr(value)))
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
            Return id_web
        End Get
        Set(value As String)
            id_web = value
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
    ''' <summary>Si el comprobante es real: lo es salvo que se lo marque "0" (comprobante azul).</summary>
    <TablaDB.NoColumna>
    Public Property vRealAdic As Boolean
        Get
            Return getAdicional("real") <> "0"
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

    ''' <summary>El IVA que contienen las líneas no borradas, neto de bonificaciones.</summary>
    Public ReadOnly Property v_TotalIva As Decimal
        Get
            Return lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D").Sum(Function(l) l.v_montoIvaPeso - l.v_iva_bonificacion)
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

    ''' <summary>Si el comprobante es una prefactura (letra X, sin valor fiscal).</summary>
    Public ReadOnly Property v_isPreFactura As Boolean
        Get
            Return If(tipo, "").ToUpper = "X"
        End Get
    End Property

    ''' <summary>Si el comprobante es real (adicional "real").</summary>
    Public ReadOnly Property v_real As Boolean
        Get
            Return vRealAdic
        End Get
    End Property

    ''' <summary>La última prefactura hecha de esta factura, o Nothing.</summary>
    Public ReadOnly Property vUltimaPrefactura As prefactura
        Get
            Return lst_Prefactura.OrderBy(Function(p) p.id).LastOrDefault
        End Get
    End Property

    ''' <summary>El número con que el comprobante figura en los asientos.</summary>
    Public ReadOnly Property vNroComprobanteContable As String
        Get
            Return nro_factura
        End Get
    End Property

    ''' <summary>El número del comprobante (punto de venta y número).</summary>
    Public ReadOnly Property vNroComprobante As String
        Get
            Return nro_factura
        End Get
    End Property

    ''' <summary>El nombre del cliente (o de la entidad) del comprobante.</summary>
    Public ReadOnly Property vEntidadApeYNom As String
        Get
            Return If(String.IsNullOrWhiteSpace(AyNentidad), Entidad.ApeyNom, AyNentidad)
        End Get
    End Property

    ''' <summary>La sucursal del cliente del comprobante (la columna o, si no la tiene, el adicional id_cliente_suc): nombre y dirección.</summary>
    Public ReadOnly Property vClienteSucNombDirecc As String
        Get
            Return Cache(Function()
                             Dim cs As New cliente_sucursal
                             If Not cs.Fill(If(cliente_sucursal_id > 0, cliente_sucursal_id, CInt(Val(vIdClienteSucAdic))), ClsVariablesSesion.Instancia.getConn) Then Return ""
                             Return String.Join(" - ", {cs.nombre, cs.direccion}.Where(Function(x) Not String.IsNullOrWhiteSpace(x)))
                         End Function)
        End Get
    End Property

    ''' <summary>Los nombres de las listas de precios de las líneas.</summary>
    Public ReadOnly Property vListaPrecioNombre As String
        Get
            Return Cache(Function() String.Join(", ", FillListBy(Of lista_precio)(Nothing, "id", lst_FacturaLinea.Select(Function(l) l.vAdicListaPrecioId).Where(Function(x) x > 0).Distinct.ToList).Select(Function(lp) lp.nombre)))
        End Get
    End Property

    ''' <summary>El nombre del vendedor (el usuario del comprobante).</summary>
    Public ReadOnly Property v_ApeyNom As String
        Get
            Return Usuario.ApeyNom
        End Get
    End Property

    ''' <summary>El nombre de la sucursal del comprobante.</summary>
    Public ReadOnly Property v_SucursalNombreSimple As String
        Get
            Return Sucursal.nombre
        End Get
    End Property

    ''' <summary>Los números de las órdenes de entrega no anuladas de las líneas.</summary>
    Public ReadOnly Property v_NroDeOrdenDeEntrega As String
        Get
            Return String.Join(", ", lst_FacturaLinea.Select(Function(l) l.ordenEntregaLinea).Where(Function(o) o IsNot Nothing).Select(Function(o) o.Orden_entrega.nro_orden).Distinct)
        End Get
    End Property

    ''' <summary>Los comprobantes relacionados por sus líneas: de una nota, las facturas que acredita o debita; de una factura, sus notas.</summary>
    Public ReadOnly Property vNroFactRelacionada As String
        Get
            Return Cache(Function() String.Join(", ", FillListWhere(Of factura)(Nothing, "id IN (SELECT o.factura_id FROM cred_deb cd JOIN factura_linea n ON n.id = cd.cred_deb_linea_id " &
                "JOIN factura_linea o ON o.id = cd.factura_linea_id WHERE n.factura_id = @p0 UNION SELECT n.factura_id FROM cred_deb cd JOIN factura_linea n ON n.id = cd.cred_deb_linea_id " &
                "JOIN factura_linea o ON o.id = cd.factura_linea_id WHERE o.factura_id = @p0) ORDER BY id", id).Select(Function(f) f.v_PrefijoTipoNro)))
        End Get
    End Property

    ''' <summary>Si es una nota de crédito por devolución de productos (adicional tipo_nota DEVOLUCION).</summary>
    Public ReadOnly Property vEsDevolucion As Boolean
        Get
            Return getAdicional(vNombreAdicTipoNota).ToUpper = "DEVOLUCION"
        End Get
    End Property

    ''' <summary>Si el comprobante se hizo a consumidor final (adicional).</summary>
    <TablaDB.NoColumna>
    Public Property vConsumidorFinal As Boolean
        Get
            Return getAdicional("consumidor_final") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("consumidor_final", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>El sector de destino del pedido (adicional).</summary>
    <TablaDB.NoColumna>
    Public Property vSectorDestino As String
        Get
            Return getAdicional("sector_destino")
        End Get
        Set(value As String)
            setAdicional("sector_destino", value)
        End Set
    End Property

    ''' <summary>El medio de pago que eligió el cliente de la tienda web (adicional).</summary>
    <TablaDB.NoColumna>
    Public Property vMedioPagoWeb As String
        Get
            Return getAdicional("medio_pago_web")
        End Get
        Set(value As String)
            setAdicional("medio_pago_web", value)
        End Set
    End Property

    ''' <summary>La aclaración de la firma del cliente (adicional).</summary>
    <TablaDB.NoColumna>
    Public Property vAclaracion As String
        Get
            Return getAdicional("aclaracion")
        End Get
        Set(value As String)
            setAdicional("aclaracion", value)
        End Set
    End Property

    ''' <summary>La firma del cliente, tomada para imprimirla con el comprobante.</summary>
    <TablaDB.NoColumna>
    Public Property vFirma As Image

    ''' <summary>El CAE de la autorización electrónica (adicional).</summary>
    <TablaDB.NoColumna>
    Public Property v_CAE As String
        Get
            Return getAdicional("fe_cae")
        End Get
        Set(value As String)
            setAdicional("fe_cae", value)
        End Set
    End Property

    ''' <summary>La característica del tipo de comanda del comprobante (la de tipo TIPO COMANDA con ese nombre); nueva si no tiene.</summary>
    Public ReadOnly Property vCaracteristicaTipoComanda As caracteristica
        Get
            Dim t = vTipoComandaAdic
            If String.IsNullOrWhiteSpace(t) Then Return New caracteristica
            Return If(FillListWhere(Of caracteristica)(Nothing, "tipo = 'TIPO COMANDA' AND descripcion = @p0 ORDER BY id", t).FirstOrDefault, New caracteristica)
        End Get
    End Property

    ''' <summary>La suma de los pagos en pesos.</summary>
    Public ReadOnly Property vTotalPagos As Decimal
        Get
            Return lst_Pago.Where(Function(p) p.EstadoFila <> "D").Sum(Function(p) p.v_total)
        End Get
    End Property

    ''' <summary>Los recargos (intereses) de los pagos en pesos.</summary>
    Public ReadOnly Property vTotalInteresesFactura As Decimal
        Get
            Return lst_Pago.Where(Function(p) p.EstadoFila <> "D").Sum(Function(p) p.vRecargoPesos)
        End Get
    End Property

    ''' <summary>El IVA y el impuesto suntuario de las líneas, y los impuestos del comprobante.</summary>
    Public ReadOnly Property v_TotalImpuestos As Decimal
        Get
            Return v_TotalIva + v_TotalSuntuario + lst_FacturaImpuesto.Where(Function(i) i.EstadoFila <> "D").Sum(Function(i) i.importe)
        End Get
    End Property

    ''' <summary>El impuesto suntuario que contienen las líneas.</summary>
    Public ReadOnly Property v_TotalSuntuario As Decimal
        Get
            Return lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D").Sum(Function(l) l.v_montoSuntuarioPeso)
        End Get
    End Property

    ''' <summary>El impuesto suntuario de las líneas, neto de su parte bonificada.</summary>
    Public ReadOnly Property v_TotalSuntuarioNeto As Decimal
        Get
            Return lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D").Sum(Function(l) l.v_montoSuntuarioPeso - l.v_suntuario_bonificacion)
        End Get
    End Property

    ''' <summary>Las notas de crédito hechas sobre las líneas de esta factura.</summary>
    Public ReadOnly Property vLstNotaCredito As List(Of factura)
        Get
            Return Cache(Function() FillListWhere(Of factura)(Nothing, "tipo_factura = 'NOTA DE CREDITO' AND id IN (SELECT fl.factura_id FROM factura_linea fl " &
                "JOIN cred_deb cd ON cd.cred_deb_linea_id = fl.id JOIN factura_linea o ON o.id = cd.factura_linea_id WHERE o.factura_id = @p0) ORDER BY id", id))
        End Get
    End Property

    Public ReadOnly Property v_isHaveNotaCredito As Boolean
        Get
            Return id > 0 AndAlso vLstNotaCredito.Any
        End Get
    End Property

    ''' <summary>Los números de las notas de crédito de la factura, separados por coma.</summary>
    Public ReadOnly Property vNroNotaCredito As String
        Get
            Return String.Join(", ", vLstNotaCredito.Select(Function(n) n.nro_factura))
        End Get
    End Property

    ''' <summary>El total de la factura menos sus notas de crédito.</summary>
    Public ReadOnly Property vTotalFacturaAFecha As Decimal
        Get
            Return v_TotalFactura - vLstNotaCredito.Where(Function(n) n.anulado = 0).Sum(Function(n) n.v_TotalFactura)
        End Get
    End Property

    ''' <summary>Los recibos que cobraron esta factura (por sus líneas de recibo).</summary>
    Public ReadOnly Property vLstRecibo As List(Of recibo)
        Get
            Return Cache(Function() FillListWhere(Of recibo)(Nothing, "id IN (SELECT recibo_id FROM recibo_linea WHERE factura_id = @p0) ORDER BY id", id))
        End Get
    End Property

    Public ReadOnly Property vTieneReciboAsociado As Boolean
        Get
            Return id > 0 AndAlso vLstRecibo.Any
        End Get
    End Property

    Public ReadOnly Property vNroReciboStr As String
        Get
            Return String.Join(", ", vLstRecibo.Select(Function(r) r.nro_recibo))
        End Get
    End Property

    ''' <summary>El primer pago en cuenta corriente, o Nothing.</summary>
    Public ReadOnly Property vPrimerPagoCtaCte As pago_ctacte
        Get
            Dim p = lst_Pago.FirstOrDefault(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.Trim.ToUpper = "CTA CTE")
            Return If(p Is Nothing, Nothing, p.PagoCtaCte)
        End Get
    End Property

    ''' <summary>El vencimiento del primer pago en cuenta corriente (fecha corta de la cultura actual, la que CDate lee), o "" si no tiene.</summary>
    Public ReadOnly Property vVencimientoCtaCte As String
        Get
            Dim p = vPrimerPagoCtaCte
            Return If(p Is Nothing OrElse p.vencimiento <= #1/1/1900#, "", p.vencimiento.ToShortDateString)
        End Get
    End Property

    ''' <summary>El vencimiento de la factura: el de su cuenta corriente, o su fecha.</summary>
    Public ReadOnly Property vVencimientoFact As Date
        Get
            Dim p = vPrimerPagoCtaCte
            Return If(p Is Nothing OrElse p.vencimiento <= #1/1/1900#, fecha, p.vencimiento)
        End Get
    End Property

    ''' <summary>Las cuotas de cuenta corriente de la factura ya pagadas (asientos de la cuenta del cliente con haber).</summary>
    Public ReadOnly Property v_CantidadCuotasPagadas As Integer
        Get
            If id = 0 Then Return 0
            Return v_LstLibroDiarioComprobanteEntidad.Where(Function(l) l.cuota > 0 AndAlso l.haber > 0 AndAlso l.proceso_id <> proceso_id).Select(Function(l) l.cuota).Distinct.Count
        End Get
    End Property

    ''' <summary>Los asientos del comprobante de la entidad de la factura.</summary>
    Public ReadOnly Property v_LstLibroDiarioComprobanteEntidad As List(Of libro_diario)
        Get
            Return libro_diario.FillListByComprobantes(New List(Of String) From {vNroComprobanteContable}, Nothing, entidad_id)
        End Get
    End Property

    ''' <summary>Si alguna línea tiene orden de entrega.</summary>
    Public ReadOnly Property v_TieneOrdenDeEntrega As Boolean
        Get
            Return lst_FacturaLinea.Any(Function(l) l.lst_OrdenEntregaLinea.Any)
        End Get
    End Property

    ''' <summary>Si el comprobante está en alguna hoja de ruta.</summary>
    Public ReadOnly Property vTieneHRC As Boolean
        Get
            Return lstHojaRutaComprobante.Any
        End Get
    End Property

    ''' <summary>Las hojas de ruta en que esta nota de crédito figura.</summary>
    Public ReadOnly Property lstHojaRutaComprobanteNC As List(Of hoja_ruta_comprobante)
        Get
            Return Cache(Function() FillListBy(Of hoja_ruta_comprobante)(Nothing, "nota_credito_id", id))
        End Get
    End Property

    ''' <summary>Si algún pago es con tarjeta.</summary>
    Public ReadOnly Property v_isHavePagoTarjeta As Boolean
        Get
            Return lst_Pago.Any(Function(p) p.EstadoFila <> "D" AndAlso p.Forma_pago.tipo.Trim.ToUpper = "TARJETA")
        End Get
    End Property

    ''' <summary>Si todos los pagos con tarjeta tienen plan y cupón.</summary>
    Public ReadOnly Property v_isHaveCompleteDataPagoTarjeta As Boolean
        Get
            Return lst_Pago.Where(Function(p) p.EstadoFila <> "D" AndAlso p.Forma_pago.tipo.Trim.ToUpper = "TARJETA").
                All(Function(p) p.PagoTarjeta.tarjeta_cobro_id > 0 AndAlso Val(p.PagoTarjeta.cupon) > 0)
        End Get
    End Property

    ''' <summary>La siguiente numeración del punto de venta para la letra, el tipo de comprobante (sin tipo: VENTA) y su conciliación.</summary>
    Public Function ReturnLastNro(sucursal_id As Integer, tipo As String, conciliado As Boolean, pto_vta_id As Integer) As Integer
        Using cmd = Comando("SELECT COALESCE(MAX(CAST(SUBSTRING_INDEX(nro_factura, '-', -1) AS UNSIGNED)), 0) FROM factura " &
                            "WHERE pto_vta_id = @p0 AND tipo = @p1 AND tipo_factura = @p2 AND conciliado = @p3 AND id <> @p4",
                            ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {pto_vta_id, tipo, If(String.IsNullOrEmpty(tipo_factura), "VENTA", tipo_factura), conciliado, id})
            Return CInt(cmd.ExecuteScalar) + 1
        End Using
    End Function

    ''' <summary>Si ya hay otro comprobante con el mismo número, letra y tipo en el punto de venta (sin contar el de id dado).</summary>
    Public Function nroRepetido(Optional excluir_id As Integer = 0) As Boolean
        Using cmd = Comando("SELECT COUNT(*) FROM factura WHERE nro_factura = @p0 AND tipo = @p1 AND tipo_factura = @p2 AND pto_vta_id = @p3 AND id <> @p4 AND id <> @p5",
                            ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {nro_factura, tipo, If(tipo_factura, ""), pto_vta_id, id, excluir_id})
            Return CInt(cmd.ExecuteScalar) > 0
        End Using
    End Function

    Public Function get_nroRepetido(Optional excluir_id As Integer = 0) As Boolean
        Return nroRepetido(excluir_id)
    End Function

    ''' <summary>
    ''' Las letras de comprobante que corresponden: un punto de venta no conciliado emite X; un emisor no inscripto, C;
    ''' un inscripto, A a un cliente inscripto (o monotributista) y B a los demás (T por impresora fiscal).
    ''' Con exportacion (una factura, no una nota), un cliente del exterior lleva E.
    ''' </summary>
    Public Shared Function getTipoDeFactura(condicionEmpresa As String, condicionCliente As String, exportacion As Boolean, esImpresoraFiscal As Boolean,
                                            incluirB As Boolean, conciliado As Boolean, Optional incluirM As Boolean = False) As List(Of String)
        Dim emp = If(condicionEmpresa, "").ToUpper
        Dim cli = If(condicionCliente, "").ToUpper
        If Not conciliado Then Return New List(Of String) From {"X"}
        If exportacion AndAlso cli.Contains("EXTERIOR") Then Return New List(Of String) From {"E"}
        If Not emp.Contains("INSCRIPTO") Then Return New List(Of String) From {"C"}
        Dim r As New List(Of String)
        If cli.Contains("INSCRIPTO") OrElse cli.Contains("MONOTRIBUT") Then
            r.Add("A")
            If incluirM Then r.Add("M")
        ElseIf incluirB Then
            r.Add("B")
            If esImpresoraFiscal Then r.Add("T")
        End If
        Return r
    End Function

    Public Shared Function FillListByIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of factura)
        Return FillListBy(Of factura)(conn, "id", ids)
    End Function

    Public Shared Function FillListByComunicacion_linea(comunicacion_linea_id As Integer, conn As MySqlConnection) As List(Of factura)
        Return FillListBy(Of factura)(conn, "comunicacion_linea_id", comunicacion_linea_id)
    End Function

    ''' <summary>Las facturas hechas con la factura de garantía dada (adicional id_factura_garantia).</summary>
    Public Shared Function FillListByFacturaGarantia(factura_id As Integer, conn As MySqlConnection) As List(Of factura)
        Return FillListWhere(Of factura)(conn, "CONCAT(',', adicionales, ',') LIKE CONCAT('%,id_factura_garantia=', @p0, ',%') ORDER BY id", factura_id)
    End Function

    Public Shared Function FillListbyIdWeb(id_web As String, conn As MySqlConnection) As List(Of factura)
        Return FillListBy(Of factura)(conn, "id_web", id_web)
    End Function

    ''' <summary>Las facturas de los puntos de venta entre las fechas, conciliadas o no, del tipo (vacío: todos) y el cliente (0: todos).</summary>
    Public Shared Function FillListByPtoVenta(pto_vta_ids As List(Of Integer), desde As Date, hasta As Date, conciliado As Boolean, tipo_factura As String, cliente_id As Integer) As List(Of factura)
        Return FillListWhere(Of factura)(Nothing, "pto_vta_id IN (@p0) AND fecha >= @p1 AND fecha < @p2 AND conciliado = @p3 AND (@p4 = '' OR tipo_factura = @p4) AND (@p5 = 0 OR entidad_id = @p5) ORDER BY pto_vta_id, tipo, nro_factura",
                                         pto_vta_ids, desde.Date, hasta.Date.AddDays(1), conciliado, If(tipo_factura, ""), cliente_id)
    End Function

    ''' <summary>Guarda una sola columna de la factura.</summary>
    Public Sub UpdateCampo(campo As String, valor As Object, conn As MySqlConnection, trn As MySqlTransaction)
        If Tablas(GetType(factura))(0).Columnas.All(Function(p) Not p.Name.Equals(campo, StringComparison.OrdinalIgnoreCase)) Then Throw New ArgumentException("No es una columna de factura: " & campo)
        Using cmd = Comando("UPDATE factura SET `" & campo & "` = @p0 WHERE id = @p1", conn, trn, {valor, id})
            cmd.ExecuteNonQuery()
        End Using
        Me.GetType.GetProperty(campo, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).SetValue(Me, Convert.ChangeType(valor, Me.GetType.GetProperty(campo, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).PropertyType))
    End Sub

    ''' <summary>
    ''' Las facturas que cumplen los filtros dados: número (vacío: cualquiera), fechas (Date.MinValue: sin límite; de la factura,
    ''' o de creación de su proceso si porFechaCreacion), entidad (0: cualquiera), sucursal (si no son todas y es mayor que 0),
    ''' tipo de entidad (CLIENTE: sin proveedor, PROVEEDOR: de proveedor), fiscal (SI, NO, AMBOS, según el punto de venta),
    ''' anuladas incluidas o no, operación de caja del proceso (0: cualquiera) y vendedores incluidos o excluidos (Nothing o vacía: sin filtro).
    ''' Los demás parámetros no filtran.
    ''' </summary>
    Public Shared Function FillListByParameters(conn As MySqlConnection, nroFactura As String, desde As Date, hasta As Date, entidad_id As Integer,
                                                todasLasSucursales As Boolean, Optional tipoEntidad As String = "CLIENTE", Optional pto_vta_id As Integer = 0,
                                                Optional fiscal As String = "AMBOS", Optional incluirAnuladas As Boolean = True, Optional sucursal_id As Integer = 0,
                                                Optional p12 As Integer = 0, Optional p13 As Object = Nothing, Optional p14 As Integer = 0, Optional p15 As Integer = 0,
                                                Optional porFechaCreacion As Boolean = False, Optional p17 As Integer = 0, Optional caja_operacion_id As Integer = 0,
                                                Optional p19 As Object = Nothing, Optional p20 As Integer = 0, Optional p21 As Boolean = False, Optional p22 As Boolean = False,
                                                Optional vendedores As List(Of Integer) = Nothing, Optional p24 As Object = Nothing, Optional p25 As Object = Nothing,
                                                Optional p26 As Object = Nothing, Optional vendedoresExcluidos As List(Of Integer) = Nothing, Optional p28 As Object = Nothing) As List(Of factura)
        Dim w As New List(Of String) From {"1 = 1"}
        Dim v As New List(Of Object)
        Dim fechaCol = If(porFechaCreacion, "(SELECT pr.fechahora FROM proceso pr WHERE pr.id = factura.proceso_id)", "fecha")
        Dim agregar = Sub(cond As String, valor As Object)
                          w.Add(cond.Replace("@p", "@p" & v.Count))
                          v.Add(valor)
                      End Sub
        If Not String.IsNullOrEmpty(nroFactura) Then agregar("nro_factura = @p", nroFactura)
        If desde > #1/1/1900# Then agregar(fechaCol & " >= @p", desde.Date)
        If hasta > #1/1/1900# Then agregar(fechaCol & " < @p", hasta.Date.AddDays(1))
        If entidad_id > 0 Then agregar("entidad_id = @p", entidad_id)
        If Not todasLasSucursales AndAlso sucursal_id > 0 Then agregar("sucursal_id = @p", sucursal_id)
        If pto_vta_id > 0 Then agregar("pto_vta_id = @p", pto_vta_id)
        Select Case If(tipoEntidad, "").ToUpper
            Case "CLIENTE" : w.Add("proveedor_id = 0")
            Case "PROVEEDOR" : w.Add("proveedor_id <> 0")
        End Select
        Select Case If(fiscal, "").ToUpper
            Case "SI" : w.Add("pto_vta_id IN (SELECT id FROM pto_vta WHERE fiscal <> 0)")
            Case "NO" : w.Add("pto_vta_id NOT IN (SELECT id FROM pto_vta WHERE fiscal <> 0)")
        End Select
        If Not incluirAnuladas Then w.Add("anulado = 0")
        If caja_operacion_id > 0 Then agregar("proceso_id IN (SELECT id FROM proceso WHERE caja_operacion_id = @p)", caja_operacion_id)
        If vendedores IsNot Nothing AndAlso vendedores.Count > 0 Then agregar("usuario_id IN (@p)", vendedores)
        If vendedoresExcluidos IsNot Nothing AndAlso vendedoresExcluidos.Count > 0 Then agregar("usuario_id NOT IN (@p)", vendedoresExcluidos)
        Return FillListWhere(Of factura)(conn, String.Join(" AND ", w) & " ORDER BY fecha, id", v.ToArray)
    End Function

    ''' <summary>
    ''' Deja cargadas en las facturas sus líneas (las dadas, o leídas juntas si cargarLineas y no se dan), con cada línea apuntando a su factura.
    ''' </summary>
    Public Shared Function CargarRelaciones(facturas As List(Of factura), Optional lineas As List(Of factura_linea) = Nothing, Optional cargarLineas As Boolean = True) As List(Of factura)
        If facturas Is Nothing OrElse facturas.Count = 0 Then Return facturas
        If lineas Is Nothing Then
            If Not cargarLineas Then Return facturas
            lineas = factura_linea.FillListByFacturaIDS(facturas.Select(Function(f) f.id).Distinct.ToList, ClsVariablesSesion.Instancia.getConn)
        End If
        Dim porFactura = lineas.ToLookup(Function(l) l.factura_id)
        For Each f In facturas
            Dim ls = porFactura(f.id).ToList
            For Each l In ls
                l.Factura = f
            Next
            f.lst_FacturaLinea = ls
        Next
        Return facturas
    End Function

    ''' <summary>Las líneas no borradas, para mostrar en una grilla.</summary>
    Public Function getSourceLineas() As List(Of factura_linea)
        Return lst_FacturaLinea.Where(Function(l) l.EstadoFila <> TablaDB.ClsEntidadAbstract.EstadoFilaEnum.Borrado).ToList
    End Function

End Class
