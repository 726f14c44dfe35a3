''' <summary>La configuración del sistema: el proyecto instalado y los parámetros de uso frecuente.</summary>
Partial Public Class cfg_Configuracion

    ''' <summary>
    ''' Values are numbered implicitly from 0 (ESTANDAR) to 5 (proy_Remises). The proyecto property
    ''' below also accepts those numbers as text, so inserting or reordering members changes which
    ''' project a stored numeric value selects.
    ''' </summary>
    Public Enum cfg_proyecto
        ESTANDAR
        ECOM
        INTERNET
        DIST_BELVITIX
        AltaOrdenBeneficioProveedor
        proy_Remises
    End Enum

    ''' <summary>El proyecto instalado (parámetro PROYECTO: el nombre de un valor de cfg_proyecto).</summary>
    Public ReadOnly Property proyecto As cfg_proyecto
        Get
            ' Starts as ESTANDAR (0) and is overwritten by TryParse; the If below ignores it on
            ' failure anyway.
            Dim v As cfg_proyecto
            ' Parsing ignores case, so a stored "ecom" yields ECOM. Text that is neither a member
            ' name nor a number, such as "ERP", falls back to ESTANDAR instead of throwing, and
            ' numeric text also parses: "2" yields INTERNET. Unlike the Param_ properties, this
            ' one is an instance property, so it needs a cfg_Configuracion object.
            Return If([Enum].TryParse(parametro.GetValor("PROYECTO", "ESTANDAR", "Proyecto instalado: ESTANDAR, ECOM, INTERNET, DIST_BELVITIX, AltaOrdenBeneficioProveedor o proy_Remises."), True, v), v, cfg_proyecto.ESTANDAR)
        End Get
    End Property
    ''' <summary>
    ''' Every Param_ property calls parametro.GetValor on each access, passing the parameter name, a
    ''' fallback text and a description. Nothing is cached in this class; only the conversion
    ''' applied to the returned text differs between properties.
    ''' </summary>
    Public Shared ReadOnly Property Param_ACTIVA_INDICAR_DIAS_VALIDEZ_PRESUPUESTO As Boolean
        Get
            ' EsSi turns the text into a flag: only "1", "SI" or "TRUE" (trimmed, in any case)
            ' give True, so "0", "NO", "S" or "YES" all give False.
            Return EsSi(parametro.GetValor("ACTIVA INDICAR DIAS VALIDEZ PRESUPUESTO", "0", "Pide los días de validez al hacer un presupuesto."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_ADVERTENCIA_EDADES As String
        Get
            ' Returned as raw text with an empty fallback; splitting the comma-separated ages is
            ' left to the caller.
            Return parametro.GetValor("ADVERTENCIA EDADES", "", "Edades (separadas por coma) que se advierten al cargar un cliente.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_AGRUPAR_X_CUENTAS_COBRANZAS As Boolean
        Get
            Return EsSi(parametro.GetValor("AGRUPAR X CUENTAS COBRANZAS", "0", "Agrupa por cuenta las cobranzas."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_AVISO_VENCIMIENTO_FACTURA As Integer
        Get
            ' Val reads only the leading number and stops at the first character it cannot use, so
            ' "7 dias" gives 7 and "" or "abc" gives 0. Val always takes a period as the decimal
            ' point, so "2,5" gives 2. CInt then rounds half to even ("2.5" gives 2, "3.5" gives
            ' 4) and throws OverflowException outside the Integer range. Every other
            ' CInt(Val(...)) property here follows the same rules.
            Return CInt(Val(parametro.GetValor("AVISO VENCIMIENTO FACTURA", "0", "Días antes del vencimiento de una factura en que se avisa.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_BLOQUEA_CTACTE_SIN_CUPO As Boolean
        Get
            Return EsSi(parametro.GetValor("BLOQUEA CTACTE SIN CUPO", "0", "No permite vender en cuenta corriente a un cliente sin cupo."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_CANTIDAD_COMPROBANTES_MASIVOS_A_MOSTRAR As Integer
        Get
            Return CInt(Val(parametro.GetValor("CANTIDAD COMPROBANTES MASIVOS A MOSTRAR", "100", "Cantidad de comprobantes masivos que se muestran.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_CODIGO_CONVENIO_NBCH As String
        Get
            Return parametro.GetValor("CODIGO CONVENIO NBCH", "", "Código de convenio del banco para débito directo.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_CODIGO_SERVICIO_DD_NBCH As String
        Get
            Return parametro.GetValor("CODIGO SERVICIO DD NBCH", "", "Código de servicio del débito directo del banco.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_CONTRATOS_DE_ENTIDADES As Boolean
        Get
            Return EsSi(parametro.GetValor("CONTRATOS DE ENTIDADES", "0", "Los contratos se hacen a entidades."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_CONTRATO_CONCILIADO_DEFECTO As Boolean
        Get
            Return EsSi(parametro.GetValor("CONTRATO CONCILIADO DEFECTO", "1", "Los contratos nuevos se marcan conciliados."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_CTA_CREDITO_NBCH As Integer
        Get
            ' The fallback is empty text, which Val turns into 0, so an unset account reads as 0
            ' rather than failing.
            Return CInt(Val(parametro.GetValor("CTA_CREDITO_NBCH", "", "CUENTA CREDITO BANCO NUEVO BANCO DEL CHACO PARA LA RENDICION")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_DEPOSITO_RECEPCION_PRODUCTOS As String
        Get
            Return parametro.GetValor("DEPOSITO RECEPCION PRODUCTOS", "", "Depósito para ingreso de productos.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_DESCUENTO_EFECTIVO_REPARTO As String
        Get
            Return parametro.GetValor("DESCUENTO EFECTIVO REPARTO", "", "Descuento por pago en efectivo en el reparto.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_DEUDA_MINIMA_PUNITORIOS As Decimal
        Get
            ' Numero, unlike Val, must consume the whole text. "1500,50" becomes 1500.50, while
            ' grouped text such as "1.500,50" turns into "1.500.50" and throws FormatException
            ' instead of giving a partial number.
            Return Numero(parametro.GetValor("DEUDA MINIMA PUNITORIOS", "0", "Deuda mínima sobre la que se devengan punitorios."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_DIAS_AVISO_ALERTA_CUMPLEANIOS As Integer
        Get
            Return CInt(Val(parametro.GetValor("DIAS AVISO ALERTA CUMPLEANIOS", "0", "Días antes del cumpleaños de un cliente en que se avisa.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_DIAS_LIMITE_DEVENGAMIENTO_PUNITORIOS As Integer
        Get
            Return CInt(Val(parametro.GetValor("DIAS LIMITE DEVENGAMIENTO PUNITORIOS", "0", "Días en que no se puede volver a devengar punitorios.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_DIA_CAMBIO_MES_VENCIMIENTO As Integer
        Get
            Return CInt(Val(parametro.GetValor("DIA CAMBIO MES VENCIMIENTO", "31", "Día del mes desde el que el vencimiento pasa al mes siguiente.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_DIA_VENCIMIENTO_DEVENGAMIENTO_PUNITORIOS As Integer
        Get
            Return CInt(Val(parametro.GetValor("DIA VENCIMIENTO DEVENGAMIENTO PUNITORIOS", "10", "Día del mes en que vencen los punitorios.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_EMITE_FACTURA_M As Boolean
        Get
            Return EsSi(parametro.GetValor("EMITE FACTURA M", "0", "La empresa emite facturas M."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_ES_AGENTE_DE_PERCEPCION As Boolean
        Get
            Return EsSi(parametro.GetValor("ES AGENTE DE PERCEPCION", "0", "La empresa es agente de percepción."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_ES_AGENTE_DE_RETENCION As Boolean
        Get
            Return EsSi(parametro.GetValor("ES AGENTE DE RETENCION", "0", "La empresa es agente de retención."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_FACTURAR_CON_STOCK_NEGATIVO As Boolean
        Get
            ' The fallback here is the word "SI" rather than "1"; EsSi accepts both, so with the
            ' fallback this reads True.
            Return EsSi(parametro.GetValor("FACTURAR CON STOCK NEGATIVO", "SI", "SI: para facturar con stock negativo, NO: para facturar solamente los productos para los cuales hay productos en stock"))
        End Get
    End Property

    Public Shared ReadOnly Property Param_FACTURAR_GARANTIA_SEPARADA As Boolean
        Get
            Return EsSi(parametro.GetValor("FACTURAR GARANTIA SEPARADA", "0", "Factura la garantía en un comprobante separado."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_FORMATO_DA_NBCH As Integer
        Get
            Return CInt(Val(parametro.GetValor("FORMATO DA NBCH", "1", "Formato del archivo de débito directo del banco.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_FORMATO_FECHA_VTO_FACTURA As String
        Get
            ' Returned as stored text, a .NET custom date format pattern in its fallback form
            ' ("dd/MM/yyyy"); nothing here checks that a stored pattern is valid.
            Return parametro.GetValor("FORMATO FECHA VTO FACTURA", "dd/MM/yyyy", "Formato de la fecha de vencimiento en la factura.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_FORMA_PAGO_DEFECTO_NOTA_CREDITO As Integer
        Get
            Return CInt(Val(parametro.GetValor("FORMA PAGO DEFECTO NOTA CREDITO", "0", "Forma de pago por defecto de una nota de crédito.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_ID_CLIENTE_CONSUMIDOR_FINAL As Integer
        Get
            Return CInt(Val(parametro.GetValor("ID CLIENTE CONSUMIDOR FINAL", "0", "ID del cliente CONSUMIDOR FINAL.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_ID_CUENTA_COMISION_A_FACTURAR As Integer
        Get
            Return CInt(Val(parametro.GetValor("ID CUENTA COMISION A FACTURAR", "0", "Cuenta de las comisiones a facturar.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_IMPORTAR_PRODUCTO_MARCA_DEFECTO As Integer
        Get
            Return CInt(Val(parametro.GetValor("IMPORTAR PRODUCTO MARCA DEFECTO", "0", "Marca por defecto al importar productos.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_IMPORTAR_PRODUCTO_RUBRO_DEFECTO As Integer
        Get
            Return CInt(Val(parametro.GetValor("IMPORTAR PRODUCTO RUBRO DEFECTO", "0", "Rubro por defecto al importar productos.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_IMPRIME_COMPROBANTE_PREFACTURA As Boolean
        Get
            Return EsSi(parametro.GetValor("IMPRIME COMPROBANTE PREFACTURA", "1", "Imprime el comprobante de la prefactura."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_INDICAR_MOTIVO_DEVOLUCION_NOTA_DE_CREDITO As Boolean
        Get
            Return EsSi(parametro.GetValor("INDICAR MOTIVO DEVOLUCION NOTA DE CREDITO", "0", "Pide el motivo de devolución en una nota de crédito."))
        End Get
    End Property

    ''' <summary>
    ''' Read through Numero, so the fallback "21" gives 21 and a stored "10,5" gives 10.5.
    ''' </summary>
    Public Shared ReadOnly Property Param_IVA_VENTA_POR_DEFECTO As Decimal
        Get
            Return Numero(parametro.GetValor("IVA VENTA POR DEFECTO", "21", "Alícuota de IVA por defecto en la venta."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_LEYENDA_DESCUENTO_REPARTO As String
        Get
            Return parametro.GetValor("LEYENDA DESCUENTO REPARTO", "", "Leyenda del descuento en el reparto.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_LIMITE_ENVIO_MAILS_POR_HORA As Integer
        Get
            Return CInt(Val(parametro.GetValor("LIMITE ENVIO MAILS POR HORA", "100", "Cantidad máxima de mails enviados por hora.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_NOMBRE_CARACTER As String
        Get
            Return parametro.GetValor("NOMBRE CARACTER", "", "Nombre del caracter.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_PERMITE_VENTA_SIN_STOCK As Boolean
        Get
            Return EsSi(parametro.GetValor("PERMITE VENTA SIN STOCK", "1", "Permite vender productos sin stock."))
        End Get
    End Property

    ''' <summary>
    ''' Being Decimal through Numero, fractional percentages such as "37,5" keep their 0.5, which
    ''' the Integer properties built on CInt(Val(...)) would lose.
    ''' </summary>
    Public Shared ReadOnly Property Param_PORCENTAJE_COMISIONABLE As Decimal
        Get
            Return Numero(parametro.GetValor("PORCENTAJE COMISIONABLE", "100", "Porcentaje comisionable de la venta."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_POR_DEFECTO_RESERVAR_PRODUCTOS As Boolean
        Get
            Return EsSi(parametro.GetValor("POR DEFECTO RESERVAR PRODUCTOS", "0", "Reserva por defecto los productos de la venta."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_PREGUNTA_IVA_EN_COMPROBANTE_PRESUPUESTO As Boolean
        Get
            Return EsSi(parametro.GetValor("PREGUNTA IVA EN COMPROBANTE PRESUPUESTO", "0", "Pregunta si el presupuesto muestra el IVA."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_PRESUPUESTO_DIAS_VENCIMIENTO As Integer
        Get
            ' Through CInt(Val(...)) a stored "15.7" becomes 16 days, and "15,7" becomes 15
            ' because Val stops at the comma.
            Return CInt(Val(parametro.GetValor("PRESUPUESTO DIAS VENCIMIENTO", "15", "Días de validez de un presupuesto.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_PRODUCTO_CANTIDAD_CON_DECIMALES As String
        Get
            ' Unlike the flag properties, this returns the raw text ("NO" by fallback) without
            ' EsSi, so callers compare it themselves and a stored "1" is not turned into a Boolean
            ' here.
            Return parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO", "SI: las cantidades de productos admiten decimales.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_REPORTE_COMPROBANTE_PEDIDO As String
        Get
            Return parametro.GetValor("REPORTE COMPROBANTE PEDIDO", "", "Reporte del comprobante de pedido.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_SEGUNDOS_ESPERA_CONEXION_ARCA As Integer
        Get
            Return CInt(Val(parametro.GetValor("SEGUNDOS ESPERA CONEXION ARCA", "30", "Segundos de espera de la conexión con ARCA.")))
        End Get
    End Property

    Public Shared ReadOnly Property Param_TIPO_PRECIO_EN_REMITO As String
        Get
            Return parametro.GetValor("TIPO PRECIO EN REMITO", "", "Precio que se muestra en el remito.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_TOLERANCIA_AJUSTE_CONTABLE As Decimal
        Get
            ' The fallback "0.05" parses to 0.05 under the invariant culture whatever the
            ' machine's regional settings; a stored "0,05" gives the same value because Numero
            ' swaps the comma.
            Return Numero(parametro.GetValor("TOLERANCIA AJUSTE CONTABLE", "0.05", "Diferencia máxima que se ajusta en un asiento."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_COMPROBANTE_PEDIDO As Boolean
        Get
            Return EsSi(parametro.GetValor("USA COMPROBANTE PEDIDO", "0", "Usa comprobante de pedido."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_CONTRATO_CTA_CTE As Boolean
        Get
            Return EsSi(parametro.GetValor("USA CONTRATO CTA CTE", "0", "Usa contratos en cuenta corriente."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_CONTROL_DE_CAJA As String
        Get
            ' Kept as text rather than passed through EsSi. Its fallback is "0" and its
            ' description speaks of "1", so callers must compare the string themselves.
            Return parametro.GetValor("USA CONTROL DE CAJA", "0", "1: controla que el usuario tenga una caja abierta.")
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_COSTOS_TRABAJOS As Boolean
        Get
            Return EsSi(parametro.GetValor("USA COSTOS TRABAJOS", "0", "Usa costos de trabajos."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_EQUIPO As Boolean
        Get
            Return EsSi(parametro.GetValor("USA EQUIPO", "0", "Usa equipos."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_NOTA_CREDITO_CONCEPTO_DIRECTA As Boolean
        Get
            Return EsSi(parametro.GetValor("USA NOTA CREDITO CONCEPTO DIRECTA", "0", "Usa nota de crédito por concepto directa."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_NO_CONCILIADO As Boolean
        Get
            Return EsSi(parametro.GetValor("USA NO CONCILIADO", "0", "Usa comprobantes no conciliados."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_COMBINA_PRODUCTO_STOCK_Y_CANTIDAD As Boolean
        Get
            Return EsSi(parametro.GetValor("COMBINA PRODUCTO STOCK Y CANTIDAD", "0", "Usa a la vez productos de stock individual y productos por cantidad."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_PRODUCTO_CANTIDAD As Boolean
        Get
            Return EsSi(parametro.GetValor("USA PRODUCTO CANTIDAD", "0", "Usa código humano de productos."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_RECIBO_MULTICOLOR As Boolean
        Get
            Return EsSi(parametro.GetValor("USA RECIBO MULTICOLOR", "0", "Usa recibo multicolor."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_REMITO_CLIENTE_DIRECTO As Boolean
        Get
            Return EsSi(parametro.GetValor("USA REMITO CLIENTE DIRECTO", "0", "Usa remito directo al cliente."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_TIENDA_DE_PUNTOS As Boolean
        Get
            Return EsSi(parametro.GetValor("USA TIENDA DE PUNTOS", "0", "Usa la tienda de puntos."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_VEHICULO As Boolean
        Get
            Return EsSi(parametro.GetValor("USA VEHICULO", "0", "Usa vehículos."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_VENCIMIENTO_EN_PRESUPUESTO As Boolean
        Get
            Return EsSi(parametro.GetValor("USA VENCIMIENTO EN PRESUPUESTO", "0", "Usa vencimiento en el presupuesto."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_VENTA_WEB_SIMPLECOMMERCE As Boolean
        Get
            Return EsSi(parametro.GetValor("USA VENTA WEB SIMPLECOMMERCE", "0", "Usa la venta web SimpleCommerce."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_USA_WEBSERVICE_FOTO_PRESUPUESTO As Boolean
        Get
            Return EsSi(parametro.GetValor("USA WEBSERVICE FOTO PRESUPUESTO", "0", "Guarda el presupuesto en el servicio de fotos."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_VERIFICA_STOCK_PEDIDO As Boolean
        Get
            Return EsSi(parametro.GetValor("VERIFICA STOCK PEDIDO", "0", "Verifica el stock al hacer un pedido."))
        End Get
    End Property

    Public Shared ReadOnly Property Param_LISTA_PRECIO_DEFECTO As lista_precio
        Get
            ' Each read builds and fills a new lista_precio, so two reads give two separate
            ' objects; keeping the returned instance avoids filling it again.
            Dim l As New lista_precio
            ' The ID goes through CInt(Val(...)) with fallback "1". Fill runs on the connection
            ' returned by ClsVariablesSesion.Instancia.getConn, so reading this property depends
            ' on that session connection being usable at that moment.
            l.Fill(CInt(Val(parametro.GetValor("LISTA PRECIO DEFECTO", "1", "ID de la lista de precios por defecto."))), ClsVariablesSesion.Instancia.getConn)
            Return l
        End Get
    End Property

    ''' <summary>
    ''' The text must not be Nothing, since Trim is called on it directly and would throw
    ''' NullReferenceException. Each comparison trims again, and OrElse stops at the first match, so
    ''' "1" never reaches ToUpper.
    ''' </summary>
    Private Shared Function EsSi(v As String) As Boolean
        Return v.Trim = "1" OrElse v.Trim.ToUpper = "SI" OrElse v.Trim.ToUpper = "TRUE"
    End Function

    ''' <summary>
    ''' Blank or empty text becomes 0 rather than a parse error. Commas are replaced by periods, so
    ''' "12,5" and "12.5" both give 12.5 under the invariant culture. Decimal.Parse also accepts a
    ''' leading sign and surrounding spaces, while any other text, such as "abc", throws
    ''' FormatException.
    ''' </summary>
    Private Shared Function Numero(v As String) As Decimal
        Return Decimal.Parse(If(v.Trim = "", "0", v.Trim.Replace(",", ".")), Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
