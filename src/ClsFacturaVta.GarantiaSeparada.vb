' Option Compare Text makes every string comparison below case-insensitive, such as "FACTURA",
' "EPSON_TICKET", "G" and "SI". This code builds a second, separate sales invoice next to the
' current Factura and stores it. CargarFacturaFromProductoLote turns product lots into lines on
' the shared Factura. CargarYPersistirFacturaGarantiaSeparada then inserts the new invoice, links
' the two invoices to each other, copies the qualifying lines with their VAT, adds one
' current-account payment and posts the accounting. Every write in that method uses the same
' getConn/gettrn pair, and the new invoice must be inserted before its lines and payments because
' they take its id.
Option Compare Text

Imports System.Math
Imports modEntidad
Imports modEntities
Imports modFunciones
Imports modFiscal
Imports modTesoreria
Imports MySql.Data.MySqlClient
Imports Telerik.Reporting
Imports Telerik.WinControls.UI
Imports Telerik.Reporting.Drawing
Imports modReportes
Imports modEstilos
Imports modWebServices
Imports modComunicacion
Imports modProduccion

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Persistir Factura Garantía Separada (con Producto y con Gasto)"

    ''' <summary>
    ''' Builds one invoice line per lot and adds it to Factura.lst_FacturaLinea. The FacturaLinea
    ''' field is replaced on each pass, so the lambdas further down always compare against the line
    ''' being built now.
    ''' </summary>
    Public Function CargarFacturaFromProductoLote(lstProdLote As List(Of producto_lote), Optional conciliado As Boolean? = Nothing, Optional otraEntidad As entidad = Nothing, Optional modificarPrefact As Boolean = False, Optional tipoComprobanteSeleccionado As String = "") As Boolean

        For Each prodLote In lstProdLote
            FacturaLinea = New factura_linea
            With FacturaLinea
                .Producto = prodLote.Producto
                .deposito_id = prodLote.deposito_id
                .producto_id = prodLote.producto_id
                .Producto.listaPrecioId = prodLote.Producto.listaPrecioId
                .cantidad = prodLote.cantidad


                ' Lot number, expiry and lot id are copied only for lot-controlled products; other
                ' lines carry no lot data.
                If prodLote.Producto.control_lote Then
                    .vAdicNroLote = prodLote.nro_lote
                    .vAdicVencimientoLote = prodLote.vencimiento
                    .ProductoCantidad.npNroLote = prodLote.nro_lote
                    .ProductoCantidad.npVencimientoLote = prodLote.vencimiento
                    .ProductoCantidad.npProductoLoteId = prodLote.id
                End If

                ' A lot with quantity 0 still yields a line of quantity 1, so the line is never
                ' empty.
                If prodLote.cantidad = 0 Then
                    .cantidad = 1
                End If

                .ProductoCantidad.Producto.listaPrecioId = prodLote.Producto.listaPrecioId
                .Factura = Factura
                .EstadoFila = "N"

                .descripcion = .vDescripcionOriginal

                .precio = prodLote.Producto.vPrecioVta
                .cod_bar = prodLote.Producto.v_CodigoBarra

                ' VAT is worked out only for a conciliated Factura or a voucher type other than
                ' "FACTURA". Otherwise .iva keeps whatever value the new line started with.
                If Factura.conciliado OrElse tipoComprobanteSeleccionado <> "FACTURA" Then
                    Dim iva As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO

                    ' A stored product (id > 0) takes VAT from its calculations for the session
                    ' company. A product without an id falls back to the default sales VAT
                    ' parameter, but only when that parameter is numeric.
                    If prodLote.Producto.id > 0 Then
                        .iva = prodLote.Producto.ObtenerIVA(prodLote.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id))
                        .vTipoIvaAdic = .vProducto.vTipoIvaAdic
                    ElseIf IsNumeric(iva) Then
                        .iva = iva
                    End If

                    Dim aplico_iva As Boolean = False

                    ' Fallback: zero VAT with an empty or "G" type is replaced by the default. For
                    ' example, iva 0, empty type and parameter "21" give iva 21 and type "G". A
                    ' non-numeric parameter is stored as the type and leaves iva as it was.
                    If .iva = 0 AndAlso (String.IsNullOrWhiteSpace(.vTipoIvaAdic) OrElse .vTipoIvaAdic = "G") Then
                        aplico_iva = True
                    End If

                    If .trabajo_precio_id > 0 Then
                        aplico_iva = True
                    End If

                    If aplico_iva Then
                        If IsNumeric(iva) Then
                            .iva = iva
                            .vTipoIvaAdic = "G"
                        Else
                            .vTipoIvaAdic = iva
                        End If
                    End If

                End If
                .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos

                .setAdicional("lista_precio_id", prodLote.Producto.listaPrecioId)

                ' Lines of non-stock products (producto_id > 0) are merged. When a line with the
                ' same product, deposit, order and prefactura line already exists, its quantity
                ' grows and the new line is dropped. For example, lots of 2 and 3 become one line
                ' of 5, keeping the first line's lot data.
                If .producto_id > 0 AndAlso Not .Producto.es_producto_stk Then
                    If Factura.lst_FacturaLinea.Exists(Function(x) x.producto_id = FacturaLinea.producto_id AndAlso x.deposito_id = FacturaLinea.deposito_id _
                        AndAlso x.orden_id = FacturaLinea.orden_id AndAlso x.prefactura_linea_id = FacturaLinea.prefactura_linea_id) Then

                        With Factura.lst_FacturaLinea.Find(Function(x) x.producto_id = FacturaLinea.producto_id And x.deposito_id = FacturaLinea.deposito_id _
                        AndAlso x.orden_id = FacturaLinea.orden_id AndAlso x.prefactura_linea_id = FacturaLinea.prefactura_linea_id)
                            .cantidad += FacturaLinea.cantidad
                        End With
                    Else
                        Factura.lst_FacturaLinea.Add(FacturaLinea)
                    End If
                Else
                    Factura.lst_FacturaLinea.Add(FacturaLinea)
                End If

            End With
        Next

    End Function

    ''' <summary>
    ''' Creates and stores the separate invoice FacturaDeProductos from Factura within the current
    ''' connection and transaction, then saves Factura with a link to it. Any error is rethrown as a
    ''' plain Exception that keeps only the message.
    ''' </summary>
    Sub CargarYPersistirFacturaGarantiaSeparada(conciliada As Boolean, PtoVta As pto_vta)
        Dim nuevoNro As Integer
        FacturaDeProductos = New factura

        Dim lstTipoFac As List(Of String) = New List(Of String)

        ' A conciliated invoice takes its letter from the company's and customer's VAT conditions;
        ' a non-conciliated one is always "B". First() at the assignment below throws if that list
        ' comes back empty.
        If conciliada Then

            lstTipoFac = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, Factura.Entidad.iva, False, False, True, True)

        Else

            lstTipoFac.Add("B")

        End If

        Try
            With FacturaDeProductos

                .EstadoFila = "N"
                .tipo_factura = "VENTA"
                .fecha = Me.Factura.fecha
                .pto_vta_id = PtoVta.id
                .tipo = lstTipoFac.First()
                .Sucursal = ClsVariablesSesion.Instancia.Sucursal
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                .conciliado = conciliada

                With .Pto_vta
                    ' Numbering: a fiscal point with a fiscal record asks the device side for its
                    ' last number and adds 1, with EPSON_TICKET using its own class. Any other
                    ' point reads the last number from stored invoices through ReturnLastNro,
                    ' without the +1 added here.
                    If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                        If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                            nuevoNro = CerosAIzq((New ClsFiscalEPSONTICKET(FacturaDeProductos.Pto_vta).BuscarUltimoNroGenerado(FacturaDeProductos.tipo, FacturaDeProductos.tipo_factura) + 1), 8)
                        Else
                            nuevoNro = CerosAIzq(iFiscal.getUltimoNroFactura(FacturaDeProductos) + 1, 8)
                        End If
                    Else
                        nuevoNro = CerosAIzq(FacturaDeProductos.ReturnLastNro(FacturaDeProductos.sucursal_id, FacturaDeProductos.tipo, FacturaDeProductos.conciliado, FacturaDeProductos.pto_vta_id), 8)
                    End If
                End With

                ' The number joins the point of sale's vNro and the padded sequence with a dash.
                ' Padding is applied again here because the Integer variable drops the leading
                ' zeros.
                .nro_factura = PtoVta.vNro & "-" & CerosAIzq(nuevoNro, 8)

                .observacion = Factura.observacion
                ' The proceso row is inserted first so that its generated id can be stored in
                ' proceso_id before the invoice itself is inserted.
                .Proceso = New proceso("FACTURA VENTA", .nro_factura, .fecha)
                .Proceso.observacion = .observacion
                .Proceso.Insert(getConn, gettrn)
                .entrega_local = True
                .proceso_id = .Proceso.id

                .Entidad = Factura.Entidad
                .entidad_id = .Entidad.id

                .Prefactura = Factura.vUltimaPrefactura
                .prefactura_id = Factura.vUltimaPrefactura.id
                .Usuario = Factura.Usuario
                .usuario_id = Factura.usuario_id
                .Comunicacion_linea.comunicacion_id = Factura.Comunicacion_linea.comunicacion_id
                .Comunicacion_linea.Comunicacion = Factura.Comunicacion_linea.Comunicacion
                .ticket_proforma = Factura.ticket_proforma
                .pagado = Factura.pagado
                .marcado = Factura.marcado
                .adicionales = Factura.adicionales
                .vIdClienteSucAdic = Factura.vIdClienteSucAdic
                .vCondicionVentaAdic = Factura.vCondicionVentaAdic

                ' The link goes both ways. The new invoice stores Factura.id now, and Factura can
                ' store the new id only after Insert has produced it. Factura is then saved again
                ' to keep that link.
                .vIdFacturaGarantiaAdic = Factura.id

                ' The new invoice is marked as not real, both through the additional field named
                ' by vNombreAdicReal and through reg_real.
                .setAdicional(factura.vNombreAdicReal, "0")
                .reg_real = False

                .Insert(getConn, gettrn)

                Factura.vIdFacturaGarantiaAdic = .id

                Factura.InsertUpdate(getConn, gettrn)

                ' Only lines with a product, a stock product, or a service whose type contains
                ' "GARANTIA" are copied. Any other line stays only on Factura.
                For Each fDet In Factura.lst_FacturaLinea.FindAll(Function(x) x.producto_id <> 0 OrElse x.producto_stk_id <> 0 OrElse (x.servicio_id <> 0 AndAlso x.Servicio.tipo.ToUpper().Contains("GARANTIA")))

                    Dim fd As New factura_linea
                    fd.Factura = FacturaDeProductos
                    fd.factura_id = fd.Factura.id
                    fd.adicionales = fDet.adicionales
                    fd.suntuario = fDet.suntuario

                    ' A numeric factura_linea_id above 0 marks a credit or debit against an
                    ' earlier invoice line. When LineaDisponibleParaDevolucion rejects that line,
                    ' it is left out of the new invoice.
                    Dim CdNroFacturaLineaOrigen As String = fDet.getAdicional("factura_linea_id")

                    If IsNumeric(CdNroFacturaLineaOrigen) Then
                        If Val(CdNroFacturaLineaOrigen) > 0 Then
                            'CREDITO-DEBITO
                            fd.CredDeb.factura_linea_id = Val(CdNroFacturaLineaOrigen)
                            fd.CredDeb.observaciones = fDet.getAdicional("motivo_devolucion")

                            ' When a credited line is not available for return, that line is
                            ' skipped and the loop goes on with the next one.
                            If LineaDisponibleParaDevolucion(fd.CredDeb.Factura_linea, False, False, True) = False Then
                                Continue For
                            End If

                        End If

                    End If

                    ' The deposit is copied only when it is positive or the line is a stock
                    ' product; otherwise fd keeps its own default.
                    If fDet.deposito_id > 0 OrElse fDet.producto_stk_id > 0 Then
                        fd.deposito_id = fDet.deposito_id
                    End If

                    fd.cod_bar = fDet.cod_bar

                    fd.Producto_stk = fDet.Producto_stk
                    fd.producto_stk_id = fDet.producto_stk_id
                    fd.producto_id = fDet.producto_id
                    fd.servicio_id = fDet.servicio_id
                    fd.gasto_tipo_id = fDet.gasto_tipo_id

                    fd.promocion_linea_id = fDet.promocion_linea_id
                    fd.orden_id = fDet.orden_id

                    fd.precio = fDet.precio
                    fd.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    fd.cantidad = fDet.cantidad
                    fd.descripcion = fDet.descripcion
                    fd.bonificacion = fDet.bonificacion

                    ' Interest is always reset to 0 on the copied line, whatever the source line
                    ' had.
                    fd.interes = 0

                    fd.bonificacion = fDet.bonificacion
                    fd.cod_bar = fDet.cod_bar
                    fd.contrato_id = fDet.contrato_id
                    fd.trabajo_precio_id = fDet.trabajo_precio_id
                    fd.costo = fDet.costo

                    Dim chequeIdStr As String = fDet.getAdicional("cheque_id")

                    ' A positive cheque_id links the line to that cheque and clears the loaded
                    ' Cheque object. The VAT chain below skips the product/default step for such
                    ' lines.
                    If IsNumeric(chequeIdStr) Then
                        If Val(chequeIdStr) > 0 Then
                            fd.Cheque_Movimiento.cheque_id = Val(chequeIdStr)
                            fd.Cheque_Movimiento.Cheque = Nothing
                        End If
                    End If

                    ' VAT is chosen by priority for conciliated invoices. First comes the VAT of a
                    ' returned invoice line, then the stock product's company IVA calculation with
                    ' proveedor_id 0. Next are a positive stock-product VAT, the line's own
                    ' non-zero VAT and a positive service VAT. Last, for non-cheque lines only,
                    ' comes the product calculation or the numeric default.
                    If conciliada Then

                        Dim IvaParamStr As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO

                        If fDet.vFacturaLinea.id > 0 Then 'devolucion FACTURACIÓN
                            fd.iva = fDet.vFacturaLinea.iva
                            fd.suntuario = fDet.vFacturaLinea.suntuario
                        Else
                            If fd.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper() = "IVA") Then
                                fd.iva = fd.Producto_stk.ObtenerIVA(fd.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id))
                            ElseIf fDet.producto_stk_id > 0 AndAlso fDet.Producto_stk.iva > 0 Then
                                fd.iva = fDet.Producto_stk.iva
                                fd.suntuario = fDet.suntuario
                            ElseIf fDet.iva <> 0 Then
                                fd.iva = fDet.iva
                            ElseIf fd.servicio_id > 0 AndAlso fd.Servicio.iva > 0 Then
                                fd.iva = fd.Servicio.iva
                            ElseIf fd.Cheque_Movimiento.cheque_id <= 0 Then
                                If fd.Producto.id > 0 Then
                                    fd.iva = fd.Producto.ObtenerIVA(fd.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id))
                                ElseIf IsNumeric(IvaParamStr) Then
                                    fd.iva = IvaParamStr
                                End If
                            End If
                        End If

                        Dim aplico_iva As Boolean = False

                        ' Same zero-VAT fallback as in CargarFacturaFromProductoLote, here driven
                        ' by the default sales VAT parameter. A line with trabajo_precio_id always
                        ' gets the default.
                        If fd.iva = 0 AndAlso (String.IsNullOrWhiteSpace(fd.vTipoIvaAdic) OrElse fd.vTipoIvaAdic = "G") Then
                            aplico_iva = True
                        End If

                        If fd.trabajo_precio_id > 0 Then
                            aplico_iva = True
                        End If

                        If aplico_iva Then
                            If IsNumeric(IvaParamStr) Then
                                fd.iva = IvaParamStr
                                fd.vTipoIvaAdic = "G"
                            Else
                                fd.vTipoIvaAdic = IvaParamStr
                            End If
                        End If


                        ' A company SUNTUARIO calculation on the stock product overrides any
                        ' suntuario copied earlier.
                        If fd.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper() = "SUNTUARIO") Then
                            fd.suntuario = fd.Producto_stk.ObtenerSUNTUARIO(fd.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id))
                        End If

                    Else

                        fd.iva = 0
                        fd.suntuario = 0

                    End If

                    'persistir detalle
                    .lst_FacturaLinea.Add(fd)

                    ' Without decimal quantities, Convert.ToInt32 rounds half to even, so 2.5
                    ' becomes 2 and 3.5 becomes 4. This happens before Insert, so the stored row
                    ' carries the rounded value.
                    If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
                        fd.cantidad = Convert.ToInt32(fd.cantidad)
                    End If

                    fd.Insert(getConn, gettrn)

                Next

                'PAGO
                Dim ecp As forma_pago

                ' The payment must be a "CTA CTE" form whose operacion_conciliada is "OTRO".
                ' Without that form, or without a financing plan for it, the whole method fails.
                ecp = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CTA CTE" AndAlso x.operacion_conciliada.Trim.ToUpper = "OTRO")

                If ecp Is Nothing OrElse ecp.id = 0 Then
                    Throw New Exception("No está configurado pago Cta. Cte. para Factura Ficticia.")
                End If

                Dim lstPlFin As List(Of planes_financiacion) = lstPlanFinEmpresa.FindAll(Function(x) x.forma_pago_id = ecp.id)

                If lstPlFin Is Nothing OrElse Not lstPlFin.Any Then
                    Throw New Exception("No está configurado los Planes de Financiación para Pagos de Factura Ficticia.")
                End If

                ' One payment covers the full total, which is calculated from the lines added
                ' above, so it has to come after the line loop.
                Dim pResta As Decimal = FacturaDeProductos.vTotalFacturaAFecha
                Dim pg As New pago
                pg.importe = pResta
                pg.forma_pago_id = ecp.id
                pg.recargo = 0
                pg.vuelto = 0
                pg.deposito = False
                pg.Factura = FacturaDeProductos
                pg.factura_id = pg.Factura.id
                .lst_Pago.Add(pg)

                With pg.PagoCtaCte
                    ' Instalments and due date come from the first matching financing plan only.
                    .cuotas = lstPlFin.First.cuota
                    .vencimiento = lstPlFin.First.CalcularVencimiento()
                    .Pago = pg
                End With

                ' The invoice due date is read from the first current-account payment, which is
                ' the one just added. Update then saves this date along with the rest of the
                ' header.
                .vencimiento = FacturaDeProductos.vPrimerPagoCtaCte.vencimiento

                .Update(getConn, gettrn)

                'FACTURACION Y GENERACION DE COMPROBANTE DE LA FACTURA DE PRODUCTOS CON TOTALES PERSISTENTES
                Dim FacturaPrefact As factura = Factura.CloneAll()

                ' PersistirPagos works on Factura, so Factura briefly holds a clone of the new
                ' invoice plus cloned payments. It is restored from FacturaPrefact right after.
                ' CloneAll already copies the payments, which the loop below adds once.
                Factura = FacturaDeProductos.CloneAll()
                ' The list is rebuilt from FacturaDeProductos.lst_Pago so that each payment is
                ' handed to PersistirPagos exactly once.
                Factura.lst_Pago = New List(Of pago)

                For Each p In FacturaDeProductos.lst_Pago
                    Dim ClonP As pago = p.Clone

                    Factura.lst_Pago.Add(ClonP)
                Next

                'persistir pagos
                PersistirPagos()

                ' Factura returns to its state from before the payments step, so the code after
                ' this point works on the original invoice again.
                Factura = FacturaPrefact.CloneAll()

                ' A conciliated invoice of type "T", or from a fiscal point without the electronic
                ' web service, is queued in the current FiscalLote. That lot must already have its
                ' id.
                If FacturaDeProductos.conciliado And (FacturaDeProductos.tipo = "T" Or (FacturaDeProductos.Pto_vta.vEsFiscal And Not FacturaDeProductos.Pto_vta.v_FEWebService)) Then

                    FiscalLoteLinea = New fiscal_lote_linea

                    FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
                    FiscalLoteLinea.factura_id = FacturaDeProductos.id

                    FiscalLoteLinea.Insert(getConn, gettrn)

                End If

                'GENERACION DE COMPROBANTE DE FACTURACION

                Dim lstMonedas As New List(Of moneda)

                ' Currency 1 is always included, together with each payment's currency. Duplicates
                ' are removed by id, so VentaContable runs once per distinct currency. With only
                ' currency-1 payments it runs once.
                lstMonedas.Add(New moneda(1))

                lstMonedas.AddRange(FacturaDeProductos.lst_Pago.Select(Function(p) p.Forma_pago.Moneda).ToList())

                For Each m In lstMonedas.GroupBy(Function(mo) mo.id).Select(Function(a) a.First()).ToList()
                    ClsVentaContable.VentaContable(FacturaDeProductos, m, ClsVariablesSesion.Instancia)
                Next

            End With
        Catch ex As Exception
            ' Only the message is kept, so the original exception type and stack trace are lost to
            ' callers.
            Throw New Exception(ex.Message)
        End Try

    End Sub

#End Region

End Class
