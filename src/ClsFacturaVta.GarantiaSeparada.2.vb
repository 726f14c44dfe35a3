' Builds and persists a second sales invoice from the current invoice (Factura), copying its lines
' except service-only guarantee lines. The second invoice gets its own process record and number,
' is cross-linked to the original by id, is paid in full by one current-account payment, and is
' posted to the fiscal lot and the accounting. ObtenerPtoVtaFacturaGarantiaSeparada picks the
' point of sale that CargarYPersistirFacturaGarantiaSeparada expects as its PtoVta argument. The
' work shares class state (Factura, FacturaDeProductos, FiscalLote, lstPlanFinEmpresa) and runs on
' the connection and transaction from getConn/gettrn. The order of steps matters because each
' insert supplies the id the next one needs.
Option Compare Text
Imports modEntities
Imports modFiscal
Imports modFunciones
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "VARIABLES PRIVADAS"
#Region "Campos Agregados"
#End Region
#End Region
#Region "PROPIEDADES"
#Region "Campos Agregados"
#End Region
#End Region

    ''' <summary>
    ''' Holds an invoice and one of its lines together with zone, seller and brand text, decimal
    ''' client counts for several categories, a portfolio total and a coverage percentage.
    ''' </summary>
    Private Class clsCobertura
        Public Property Factura As factura
        Public Property FacturaLinea As factura_linea
        Public Property vCodZona As String
        Public Property vApeyNomV As String
        Public Property vMarcaDesc As String
        Public Property vCantClieCCAnt As Decimal
        Public Property vCantClieSCAnt As Decimal
        Public Property vCantClieAlta As Decimal
        Public Property vCantNClieCCAnt As Decimal
        Public Property vCantNClieSCAnt As Decimal
        Public Property vCantNClieAlta As Decimal
        Public Property vTotalCartera As Decimal
        Public Property vPorcCobertura As Decimal
        Public Property vCantClieZona As Decimal
        Public Property vCantClieNoZona As Decimal
        Public Property vCantClieSCompra As Decimal
    End Class
#Region "FUNCIONES PUBLICAS"
#Region "Otras Autogeneradas"
#Region "Lectura"
#Region "Lectura de Entidades"
#End Region
#End Region
#Region "Persistencia"
#End Region
#End Region
    'Graba, genera y persiste factura por garantía separada
    Public Sub CargarYPersistirFacturaGarantiaSeparada(ByVal conciliada As Boolean, ByVal PtoVta As pto_vta)

        ' The field gets a fresh invoice on every call, so any separate invoice built by an
        ' earlier call is dropped from it.
        FacturaDeProductos = New factura

        Dim lstTipoDeFactura As New List(Of String)
        'CARGA LA FACTURA DE PRODUCTOS
        If conciliada Then
            lstTipoDeFactura = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, Factura.Entidad.iva, False, False, True, True)
        Else
            lstTipoDeFactura.Add("B")
        End If

        Try

            With Me.FacturaDeProductos

                .EstadoFila = "N"
                .tipo_factura = "VENTA"
                .fecha = Factura.fecha
                .pto_vta_id = PtoVta.id
                .tipo = lstTipoDeFactura.First
                .Sucursal = ClsVariablesSesion.Instancia.Sucursal
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                .conciliado = conciliada

                '---------------------------------------
                ' Obtiene el nro de factura del punto de venta seleccionado
                '---------------------------------------
                Dim last_Nro As Integer
                ' Reads the new invoice's Pto_vta object rather than the PtoVta argument. Fiscal
                ' points ask the printer (Epson ticket) or iFiscal for the last number and add
                ' one. Other points take ReturnLastNro by branch, type, conciliation and point,
                ' with no increment added here.
                With .Pto_vta
                    If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                        If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                            Dim epson As New ClsFiscalEPSONTICKET(FacturaDeProductos.Pto_vta)
                            last_Nro = FuncUtiles.CerosAIzq(epson.BuscarUltimoNroGenerado(FacturaDeProductos.tipo, FacturaDeProductos.tipo_factura) + 1, 8, "0", True)
                        Else
                            last_Nro = FuncUtiles.CerosAIzq(iFiscal.getUltimoNroFactura(FacturaDeProductos) + 1, 8, "0", True)
                        End If

                    Else
                        last_Nro = FuncUtiles.CerosAIzq(FacturaDeProductos.ReturnLastNro(FacturaDeProductos.sucursal_id,
                                       FacturaDeProductos.tipo, FacturaDeProductos.conciliado, FacturaDeProductos.pto_vta_id), 8, "0", True)
                    End If
                End With

                ' Joins the point number and the padded invoice number. For example, if vNro is
                ' "0003" and last_Nro is 42, the result is "0003-00000042".
                .nro_factura = PtoVta.vNro & "-" & FuncUtiles.CerosAIzq(last_Nro, 8, 0, True)
                .observacion = Factura.observacion

                ' Crea el proceso de factura de venta 
                .Proceso = New proceso("FACTURA VENTA", .nro_factura, .fecha, "")
                .Proceso.observacion = .observacion
                .Proceso.Insert(getConn, gettrn)

                .entrega_local = True

                .proceso_id = .Proceso.id

                .Entidad = Factura.Entidad
                .entidad_id = .Entidad.id

                ' Requires the original invoice to have a vUltimaPrefactura object, because its id
                ' is read directly.
                .Prefactura = Factura.vUltimaPrefactura
                .prefactura_id = Factura.vUltimaPrefactura.id
                .Usuario = Factura.Usuario
                .usuario_id = Factura.usuario_id

                'ticket ingreso pos unido al principal
                .Comunicacion_linea.comunicacion_id = Factura.Comunicacion_linea.comunicacion_id
                .Comunicacion_linea.Comunicacion = Factura.Comunicacion_linea.Comunicacion
                .ticket_proforma = Factura.ticket_proforma

                .pagado = Factura.pagado
                .marcado = Factura.marcado

                .adicionales = Factura.adicionales

                .vIdClienteSucAdic = Factura.vIdClienteSucAdic
                .vCondicionVentaAdic = Factura.vCondicionVentaAdic
                ' Links back to the original invoice: the new invoice stores the original's id
                ' here.
                .vIdFacturaGarantiaAdic = Factura.id

                ' Together with reg_real = False, this marks the separate invoice as not real.
                .setAdicional(factura.vNombreAdicReal, "0")
                .reg_real = False

                .Insert(getConn, gettrn)

                Factura.vIdFacturaGarantiaAdic = .id
                Factura.InsertUpdate(getConn, gettrn)

            End With

            '-------------------------------
            ' Carga las lineas de factura de productos
            '-------------------------------
            Dim flin As factura_linea
            ' Keeps a line if it has a product or stock product, if it has no service, or if its
            ' service type does not contain "GARANTIA". Only service lines with no product and a
            ' guarantee type are left out.
            For Each fl As factura_linea In Factura.lst_FacturaLinea.FindAll(Function(x) (x.producto_id <> 0 OrElse x.producto_stk_id <> 0) OrElse (x.servicio_id = 0 OrElse Not x.Servicio.tipo.ToUpper.Contains("GARANTIA")))
                flin = New factura_linea
                'seteo antes la factura en el objeto
                flin.Factura = FacturaDeProductos
                ' Read from the already inserted invoice, so every copied line carries its real
                ' id.
                Dim factura_id As Integer = flin.Factura.id
                flin.factura_id = factura_id

                flin.adicionales = fl.adicionales
                flin.suntuario = fl.suntuario

                'obtengo el ID de la linea de factura que estoy devolviendo, guardado en los adicionales
                Dim flid As String = fl.getAdicional("factura_linea_id")
                ' If the source line records a returned line id, the new line is linked to that
                ' line as a credit/debit. If the line is no longer available for return, Exit For
                ' ends the loop: this line and all later ones are not added, and the method still
                ' goes on to the payment.
                If IsNumeric(flid) AndAlso flid > 0 Then
                    flin.CredDeb.factura_linea_id = Val(flid) 'Recupera el ID dela factura que se está devolviendo
                    flin.CredDeb.observaciones = fl.getAdicional("motivo_devolucion") 'obtiene el motivo
                    If Not LineaDisponibleParaDevolucion(flin.CredDeb.Factura_linea, False, False, True) Then
                        Exit For
                    End If


                End If

                ' Si es Servicio de Stock cambio el deposito
                If fl.deposito_id > 0 OrElse fl.producto_stk_id > 0 Then flin.deposito_id = fl.deposito_id

                flin.cod_bar = fl.cod_bar

                flin.Producto_stk = fl.Producto_stk
                flin.producto_stk_id = fl.producto_stk_id

                flin.producto_id = fl.producto_id

                flin.servicio_id = fl.servicio_id
                flin.gasto_tipo_id = fl.gasto_tipo_id
                flin.promocion_linea_id = fl.promocion_linea_id

                flin.orden_id = fl.orden_id

                flin.precio = fl.precio
                ' Currency is always id 1 and interest is zero, whatever the source line had.
                flin.moneda_id = 1
                flin.cantidad = fl.cantidad
                flin.descripcion = fl.descripcion
                flin.bonificacion = fl.bonificacion
                flin.interes = 0
                flin.bonificacion = fl.bonificacion
                flin.cod_bar = fl.cod_bar
                flin.contrato_id = fl.contrato_id
                flin.trabajo_precio_id = fl.trabajo_precio_id
                flin.costo = fl.costo

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Asigna Cheque si existe
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Dim cheque_id As String = fl.getAdicional("cheque_id")
                ' Links the cheque by id and clears the loaded Cheque object.
                If IsNumeric(cheque_id) AndAlso cheque_id > 0 Then
                    flin.Cheque_Movimiento.cheque_id = cheque_id
                    flin.Cheque_Movimiento.Cheque = Nothing
                End If

                '--------------------------------------------------
                'si la factura es concilia busco si hay iva o suntuario
                'por los distintos medios, si es NO conciliada pongo en cero
                '--------------------------------------------------
                If conciliada Then

                    Dim sParamIvaPorDefecto As Decimal = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO

                    ' VAT is chosen in this order: the linked original line, the company's VAT
                    ' calculation on the stock product, the stock product's own VAT, the line's
                    ' VAT, the service's VAT, and the product's calculation. Cheque lines skip the
                    ' rest of the chain without assigning VAT here.
                    If fl.vFacturaLinea.id > 0 Then
                        flin.iva = fl.vFacturaLinea.iva
                        flin.suntuario = fl.vFacturaLinea.suntuario
                    Else
                        'busca el iva de la configuracion del producto de prod. calculo
                        If flin.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 _
                                         And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id _
                                         And x.Tipo_producto_calculo.tipo.ToUpper = "IVA") Then

                            flin.iva = flin.Producto_stk.ObtenerIVA(flin.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)

                        Else
                            'si tiene el producto seteado el iva lo asigna
                            If fl.producto_stk_id > 0 AndAlso fl.Producto_stk.iva > 0 Then
                                flin.iva = fl.Producto_stk.iva
                                flin.suntuario = fl.suntuario
                            ElseIf fl.iva <> 0 Then
                                flin.iva = fl.iva
                            ElseIf flin.servicio_id > 0 AndAlso flin.Servicio.iva > 0 Then
                                'si tiene el servicio seteado el iva lo asigna
                                flin.iva = flin.Servicio.iva
                            ElseIf flin.Cheque_Movimiento.cheque_id > 0 Then
                                'INTENTA BUSCAR CONFORME AL PRODUCTO
                            ElseIf flin.Producto.id > 0 Then
                                flin.iva = flin.Producto.ObtenerIVA(flin.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                            Else
                                '--------------------------
                                'Obtengo en la configuracion del sistema el valor que dice cual va a ser el Iva por defecto
                                '--------------------------
                                If IsNumeric(sParamIvaPorDefecto) Then flin.iva = sParamIvaPorDefecto
                            End If
                        End If

                    End If

                    ' When VAT ended at zero and the type is blank or "G", or when the line has a
                    ' service price (trabajo_precio_id), the default VAT replaces the value found.
                    ' For example, a line priced by service with VAT 10.5 is overwritten with the
                    ' default.
                    Dim poneGravado As Boolean = False

                    'Si las dos condiciciones son ciertas, estoy pasando una linea de factura que no tiene iva, 
                    'por cual debo indicar que toma el iva por defecto. 
                    If flin.iva = 0 AndAlso (String.IsNullOrWhiteSpace(flin.vTipoIvaAdic) OrElse flin.vTipoIvaAdic = "G") Then
                        poneGravado = True
                    End If
                    'Si el servicio tiene definido un precio entra aca
                    If flin.trabajo_precio_id > 0 Then
                        poneGravado = True
                    End If

                    'Si tengo que poner Gravado, debo ver que iva pongo, puede ser el del enum o uno que 
                    ' entro por el cliente, ese valor lo metieron en "vTipoIvaAdic"
                    If poneGravado Then
                        'Busco el IVA con el que fue cargado.
                        'Como puede tomar el gravado que me pasaron, o el del enum, pongo por defecto el del enum
                        If IsNumeric(sParamIvaPorDefecto) Then
                            flin.iva = sParamIvaPorDefecto
                            flin.vTipoIvaAdic = "G"
                        Else
                            flin.vTipoIvaAdic = sParamIvaPorDefecto
                        End If
                    End If

                    'busca el suntuario de la configuracion del producto de prod. calculo
                    If flin.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 _
                                     And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id _
                                     And x.Tipo_producto_calculo.tipo.ToUpper = "SUNTUARIO") Then

                        flin.suntuario = flin.Producto_stk.ObtenerSUNTUARIO(flin.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)

                    End If

                Else
                    '-------------------------------
                    'si la factura no es conciliada pongo en cero
                    'la linea de factura
                    '-------------------------------
                    flin.iva = 0
                    ' A non-conciliated invoice carries neither VAT nor luxury tax on its lines.
                    flin.suntuario = 0
                End If

                'agrego la linea a la factura
                FacturaDeProductos.lst_FacturaLinea.Add(flin)
                ' Rounding happens after the line is added but before it is inserted.
                ' Convert.ToInt32 rounds to even, so 2.5 becomes 2 and 3.5 becomes 4.
                If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then flin.cantidad = Convert.ToInt32(flin.cantidad)

                'persiste la factura_linea
                flin.Insert(getConn, gettrn)
            Next fl

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'PAGO DE FACTURA FICTICIA
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Se paga toda la factura que quecda, mediante CtaCte en la misma FACTURA. 
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim cta_cte_forma_pago As New forma_pago
            ' The payment needs a form of payment of type "CTA CTE" whose conciliated operation is
            ' "OTRO". Without one, the method aborts.
            cta_cte_forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CTA CTE" AndAlso x.operacion_conciliada.Trim.ToUpper = "OTRO")
            If cta_cte_forma_pago Is Nothing OrElse cta_cte_forma_pago.id = 0 Then
                Throw New Exception("No está configurado pago Cta. Cte. para Factura Ficticia.")
            End If

            ' Only single-instalment financing plans qualify, and the first one supplies the
            ' instalment count and the due date.
            Dim lstPlanFinFactura As List(Of planes_financiacion) = lstPlanFinEmpresa.FindAll(Function(x) x.cuota = 1)
            If lstPlanFinFactura Is Nothing OrElse Not lstPlanFinFactura.Any Then
                Throw New Exception("No está configurado los Planes de Financiación para Pagos de Factura Ficticia.")
            End If

            ' The total is read only after all lines were added, so the payment covers the whole
            ' invoice.
            Dim saldoFactura As Decimal = FacturaDeProductos.vTotalFacturaAFecha
            Dim Pago As New pago
            Pago.importe = saldoFactura
            Pago.forma_pago_id = cta_cte_forma_pago.id
            Pago.recargo = 0
            Pago.vuelto = False
            Pago.deposito = False
            Pago.Factura = FacturaDeProductos
            Dim f_id As Integer = Pago.Factura.id
            Pago.factura_id = f_id
            FacturaDeProductos.lst_Pago.Add(Pago)
            With Pago.PagoCtaCte
                .cuotas = lstPlanFinFactura.First.cuota
                .vencimiento = lstPlanFinFactura.First.CalcularVencimiento(Date.MinValue)
                .Pago = Pago
            End With

            ' The invoice due date is taken from the current-account payment built above. It is
            ' persisted by the Update that follows.
            FacturaDeProductos.vencimiento = FacturaDeProductos.vPrimerPagoCtaCte.vencimiento

            'Persiste los datos de la FACTURA SEPARADA (DEVOLUCIONES)
            FacturaDeProductos.Update(getConn, gettrn)

            'Persiste Pago Factura y Cta. Cte. 
            Dim Factura_No_Separada As factura = Factura.CloneAll
            Factura = FacturaDeProductos.CloneAll
            For Each lpago As pago In FacturaDeProductos.lst_Pago
                Dim pagoInsertar As pago = lpago.Clone
                Factura.lst_Pago.Add(lpago)
            Next

            '---------------------------------------------------------
            ' Persiste los pagos en base
            '---------------------------------------------------------
            Call PersistirPagos()
            Factura = Factura_No_Separada.CloneAll
            '--------------------------------------------------
            'Termina de persistir los datos de la FACTURA SEPARADA (DEVOLUCIONES)
            '--------------------------------------------------
            With FacturaDeProductos

                ' A fiscal lot line is written only for conciliated invoices of type "T", or for
                ' fiscal points that do not use the electronic web service. FiscalLote must
                ' already be loaded. Because And does not short-circuit, Pto_vta is read even when
                ' conciliado is false.
                If .conciliado And (.tipo = "T" OrElse (.Pto_vta.vEsFiscal And Not .Pto_vta.v_FEWebService)) Then
                    FiscalLoteLinea = New fiscal_lote_linea
                    FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
                    FiscalLoteLinea.factura_id = .id
                    FiscalLoteLinea.Insert(getConn, gettrn)
                End If

                ' Currency 1 is always included, plus each payment's currency. The list is reduced
                ' to one entry per id, so accounting runs once per distinct currency. For example,
                ' if every payment is in currency 1, there is a single call.
                Dim lstMoneda As New List(Of modEntities.moneda)()
                lstMoneda.Add(New moneda(1))
                lstMoneda.AddRange(.lst_Pago.Select(Function(p) p.Forma_pago.Moneda).ToList())
                For Each mc As modEntities.moneda In lstMoneda _
                   .GroupBy(Function(mo) mo.id, Function(id, a) New With {id, .Group = a}) _
                   .Select(Function(a) a.Group.First()).ToList()

                    'Realiza la venta contable de la FACTURA
                    ClsVentaContable.VentaContable(FacturaDeProductos, mc, ClsVariablesSesion.Instancia, Nothing)

                Next
            End With
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Returns the first point of sale, by orden, that supports "FACTURA", is assigned to the
    ''' session user and matches the requested conciliation. With cash control, points come from the
    ''' session's cash box; otherwise they come from the branch's list.
    ''' </summary>
    Public Function ObtenerPtoVtaFacturaGarantiaSeparada(ByVal conciliada As Boolean, Optional ByRef strError As String = "") As pto_vta

        Dim operacion As String = "FACTURA"

        Dim lstPtoVta As List(Of pto_vta)

        If caja.UsaControlDeCaja() Then
            'operaciones con caja

            lstPtoVta = ClsVariablesSesion.Instancia.CajaOperacion.Caja.lstCajaPtoVta.Where(Function(cpv) cpv.Pto_vta.Operacion.Exists(Function(o) o.tipo = operacion) AndAlso
                                                                         cpv.Pto_vta.Pto_vta_Usuario.Exists(Function(pvu) pvu.usuario_id = ClsVariablesSesion.Instancia.Usuario.id) AndAlso
                                                                         cpv.Pto_vta.conciliado = conciliada).OrderBy(Function(cpv) cpv.Pto_vta.orden).Select(Function(cpv) cpv.Pto_vta).ToList()
        Else
            'operaciones sin caja
            lstPtoVta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pto) pto.Operacion.Exists(Function(o) o.tipo = operacion) AndAlso
                                                       pto.Pto_vta_Usuario.Exists(Function(pvu) pvu.usuario_id = ClsVariablesSesion.Instancia.Usuario.id) AndAlso
                                                       pto.conciliado = conciliada).OrderBy(Function(pt) pt.orden).ToList()
        End If

        Dim oPto_vta As pto_vta = Nothing
        If lstPtoVta.Any Then

            ' The fiscal initialisation check runs only for fiscal points. If it fails, Nothing is
            ' returned and strError explains why.
            If Not lstPtoVta.First.fiscal OrElse iFiscal.ControlarSiTieneFiscal(lstPtoVta.First.PtoVtaFiscal) Then
                oPto_vta = lstPtoVta.First
            Else
                strError = String.Format("El Pto. Vta. {0} no se inicializó correctamente.", lstPtoVta.First.vNro)
            End If
        Else
            ' When no point matches, the result is Nothing, so callers must check it before
            ' passing it on.
            strError = "No se encontró un punto de venta válido para realizar esta operación."
        End If
        Return oPto_vta

    End Function
#End Region
#Region "FUNCIONES PRIVADAS"
#Region "EVENTOS"
#End Region
#End Region
End Class
