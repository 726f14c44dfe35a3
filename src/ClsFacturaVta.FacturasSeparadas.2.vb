' Splits the current pre-invoice into two invoices, one for warranty services and one for products
' and everything else, each numbered from its own point of sale and number argument. The warranty
' invoice is built first: its header, then its lines, then payments drawn from the pre-invoice
' payments up to its total, with each payment's share recorded in dicImporteUsadoG. The product
' invoice is built next and receives only what the warranty invoice did not take, so the two
' invoices must be built in this order. On both invoices, IVA is set only when the point of sale
' is conciliado, and deposit (seña) lines may be turned into payments or dropped. Option Compare
' Text makes every string = and <> below ignore case, so "CTA CTE", "VENTA" and the note types
' match in any casing.
Option Compare Text

Imports modEntities
Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing
Imports modServicios
Imports modCuentas
Imports modFunciones.FuncUtiles
Imports modEntities.ClsEnumerados
Imports System.Windows.Forms
Imports modComunicacion

Partial Public Class ClsFacturaVta : Inherits modEntities.ClsMain

#Region "Facturar"

    ''' <summary>
    ''' Carga las facturas pendientes generadas a la fecha de entrega
    ''' </summary>
    Public Function CargarFacturasSeparadasFromPrefactura(ptoVtaG As pto_vta, nroFactG As String, ptoVtaP As pto_vta, nroFactP As String)
        ' The parameter comes back as a string and is compared with 0 through implicit conversion.
        ' With the default "0", the method throws before either invoice is touched.
        Dim vDepositoReservados As String = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Usuario, "VENTA")
        If vDepositoReservados = 0 Then Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")


        Dim vDeposito As deposito

        ' If no deposit in the cached list has the configured id, an empty deposito is used
        ' instead. The stock check and the error message for product lines then run against that
        ' empty deposit.
        vDeposito = ClsEnumerados.Instancia.lst_Deposito.Find(Function(x) x.id = vDepositoReservados)

        'obtengo el deposito de la sucursal
        If vDeposito Is Nothing Then
            vDeposito = New deposito
        End If


        '*controlo cargar las prefacturas pendientes de entrega 
        Dim lstPagoxCtacte As List(Of prefactura_pago) = Prefactura.lst_PrefacturaPago.FindAll(Function(x) x.FormaPago.tipo = "CTA CTE")
        Dim lstPagoRestante As List(Of prefactura_pago) = Prefactura.lst_PrefacturaPago.FindAll(Function(x) x.FormaPago.tipo <> "CTA CTE")


        ' The warranty invoice header: type, date, number, customer, user, communication and
        ' branch all come from the pre-invoice or the session.
        Dim FacturaG As factura = FacturaDeGarantias
        FacturaG.EstadoFila = "N"c

        ' An empty pre-invoice type falls back to "VENTA". The type chosen here decides which
        ' lines are always added further down.
        If Prefactura.tipo_factura <> "" Then
            FacturaG.tipo_factura = Prefactura.tipo_factura
        Else
            FacturaG.tipo_factura = "VENTA"
        End If
        FacturaG.fecha = Prefactura.fecha
        ' CInt throws when nroFactG is not numeric, so an invalid number stops the method after
        ' the type and date are set.
        FacturaG.nro_factura = ptoVtaG.vNro & "-" & CerosAIzq(CInt(nroFactG), 8, 0, True)
        FacturaG.pto_vta_id = ptoVtaG.id
        FacturaG.observacion = Prefactura.observaciones
        FacturaG.Entidad = Prefactura.Entidad
        FacturaG.entidad_id = FacturaG.Entidad.id
        FacturaG.Prefactura = Prefactura
        FacturaG.prefactura_id = Prefactura.id
        FacturaG.Usuario = Prefactura.Usuario
        FacturaG.usuario_id = Prefactura.usuario_id
        FacturaG.Comunicacion_linea.comunicacion_id = Prefactura.Comunicacion_linea.comunicacion_id
        FacturaG.Comunicacion_linea.Comunicacion = Prefactura.Comunicacion_linea.Comunicacion
        ' The conciliado flag copied from the point of sale decides both whether IVA is applied to
        ' the lines and whether a used deposit becomes a payment.
        FacturaG.conciliado = ptoVtaG.conciliado
        FacturaG.Sucursal = ClsVariablesSesion.Instancia.Sucursal
        FacturaG.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
        FacturaG.ticket_proforma = Prefactura.ticket_proforma
        FacturaG.adicionales = Prefactura.adicionales
        FacturaG.vIdClienteSucAdic = Prefactura.vIdClienteSucAdic
        FacturaG.vCondicionVentaAdic = Prefactura.vCondicionVentaAdic
        CargarPrefacturasPendientes(False)

        ''*esta es la factura de garantia 

        For Each vPreLineaSer As prefactura_linea In Prefactura.lst_PrefacturaLinea.FindAll(Function(x) x.servicio_id <> 0 AndAlso x.Servicio.tipo.ToUpper.Contains("GARANTIA"))
            ' FacturaDeNota is taken from the first line that points to a note line, and only
            ' while it is still unset. The product loop applies the same rule, so a note found
            ' here blocks any later assignment there.
            If FacturaDeNota.id = 0 AndAlso vPreLineaSer.vFacturaLineaDeNota.id > 0 Then FacturaDeNota = vPreLineaSer.vFacturaLineaDeNota.Factura
            Dim vFacLineaSer As New factura_linea
            vFacLineaSer.Factura = FacturaDeGarantias
            vFacLineaSer.adicionales = vPreLineaSer.adicionales
            vFacLineaSer.suntuario = vPreLineaSer.suntuario
            vFacLineaSer.prefactura_linea_id = vPreLineaSer.id

            'AGREGADO 21-02-2017 POR DEVOLUCION
            Dim vAdicFLIdFactLineaDev As String = vPreLineaSer.getAdicional("factura_linea_id")
            ' A line that refers to a prior invoice line is a return. If that line is no
            ' longer available for return, it is skipped and the rest of the warranty lines
            ' are still copied.
            If IsNumeric(vAdicFLIdFactLineaDev) AndAlso vAdicFLIdFactLineaDev > 0 Then
                vFacLineaSer.CredDeb.factura_linea_id = Val(vAdicFLIdFactLineaDev)
                vFacLineaSer.CredDeb.observaciones = vPreLineaSer.getAdicional("motivo_devolucion")
                If Not LineaDisponibleParaDevolucion(vFacLineaSer.CredDeb.Factura_linea, False, False, True) Then
                    Continue For
                End If
            End If

            vFacLineaSer.cod_bar = vPreLineaSer.cod_bar
            vFacLineaSer.Producto_stk = vPreLineaSer.Producto_stk
            vFacLineaSer.producto_stk_id = vPreLineaSer.producto_stk_id
            vFacLineaSer.producto_id = vPreLineaSer.producto_id
            vFacLineaSer.servicio_id = vPreLineaSer.servicio_id
            vFacLineaSer.gasto_tipo_id = vPreLineaSer.gasto_tipo_id
            vFacLineaSer.promocion_linea_id = vPreLineaSer.promocion_linea_id
            vFacLineaSer.orden_id = vPreLineaSer.orden_id
            vFacLineaSer.precio = vPreLineaSer.precio
            vFacLineaSer.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
            vFacLineaSer.cantidad = vPreLineaSer.cantidad
            vFacLineaSer.descripcion = vPreLineaSer.descripcion
            vFacLineaSer.bonificacion = vPreLineaSer.bonificacion
            vFacLineaSer.interes = vPreLineaSer.interes
            vFacLineaSer.cod_bar = vPreLineaSer.cod_bar
            vFacLineaSer.contrato_id = vPreLineaSer.contrato_id
            vFacLineaSer.trabajo_precio_id = vPreLineaSer.trabajo_precio_id

            ' A numeric, positive cheque_id stored in the line's extra data ties the invoice line
            ' to a cheque movement. The cheque object itself is cleared and only the id is kept.
            Dim vAdicIdCheque As String = vPreLineaSer.getAdicional("cheque_id")

            vFacLineaSer.vAdicGarantiaProductoID = vPreLineaSer.vAdicGarantiaProductoID

            If IsNumeric(vAdicIdCheque) AndAlso vAdicIdCheque > 0 Then
                vFacLineaSer.Cheque_Movimiento.cheque_id = vAdicIdCheque
                vFacLineaSer.Cheque_Movimiento.Cheque = Nothing
            End If

            '*[cargar Prefactura y factura con iva]

            If ptoVtaG.conciliado Then
                If vPreLineaSer.vFacturaLineaOrigen.id > 0 Then
                    vFacLineaSer.iva = vPreLineaSer.vFacturaLineaOrigen.iva
                    vFacLineaSer.suntuario = vPreLineaSer.vFacturaLineaOrigen.suntuario
                Else
                    If vPreLineaSer.iva <> 0 Then 'Agregado 24.08.2015 para corregir soporte 901762
                        vFacLineaSer.iva = vPreLineaSer.iva
                    ElseIf vFacLineaSer.servicio_id > 0 AndAlso vFacLineaSer.Servicio.iva > 0 Then
                        vFacLineaSer.iva = vFacLineaSer.Servicio.iva
                    ElseIf vFacLineaSer.Cheque_Movimiento.cheque_id <= 0 Then
                        Dim vivaVentaPorDefecto As Decimal = Param_IVA_VENTA_POR_DEFECTO
                        If vFacLineaSer.Producto.id > 0 Then
                            vFacLineaSer.iva = vFacLineaSer.Producto.ObtenerIVA(vFacLineaSer.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Nothing, 0, 0)
                        ElseIf IsNumeric(vivaVentaPorDefecto) Then
                            vFacLineaSer.iva = vivaVentaPorDefecto
                        End If
                    End If
                End If
            Else
                ' On a point of sale that is not conciliado, both taxes are zeroed, which replaces
                ' the suntuario copied from the pre-invoice line.
                vFacLineaSer.iva = 0
                vFacLineaSer.suntuario = 0
            End If


            '--------------------------------------------------------------------------------------------------

            If vFacLineaSer.servicio_id > 0 And vFacLineaSer.servicio_id = ServicioSenia.id And EsSeniaUtilizada(vFacLineaSer) Then
                Dim vFLSeniaClone As factura_linea = vPreLineaSer.vFacturaLineaOrigen.Clone
                ' Xor is true when exactly one side holds. For example, a non-credit-note invoice
                ' with an origin price of 500 takes the new line's price and bonus. A credit note
                ' with that same positive price keeps the origin values for the availability
                ' check.
                If Factura.tipo_factura = "NOTA DE CREDITO" Xor vFLSeniaClone.precio > 0 Then
                    vFLSeniaClone.precio = vFacLineaSer.precio
                    vFLSeniaClone.bonificacion = vFacLineaSer.bonificacion
                End If
                ' When the deposit is not available, the line is added neither as a line nor as a
                ' payment.
                If Not EsSeniaNoDisponible(vFLSeniaClone, False, vFLSeniaClone.Factura.sucursal_id) Then

                    Dim vFactLineaSeniaUsada As factura_linea = getLineaSeniaUsada(vPreLineaSer)

                    ' If the deposit was used on an earlier invoice line, the new line takes that
                    ' line's journal entry and invoice.
                    If vFactLineaSeniaUsada IsNot Nothing AndAlso vFactLineaSeniaUsada.id > 0 Then
                        vFacLineaSer.v_LibroDiario = vFactLineaSeniaUsada.v_LibroDiario
                        vFacLineaSer.Factura = vFactLineaSeniaUsada.Factura
                    End If

                    ' A conciliado invoice that uses a deposit from a non-conciliado invoice
                    ' records it as a payment, built by NotaCreditoDeAnticipo from the line with
                    ' its price made positive, instead of as an invoice line.
                    If FacturaG.conciliado And vFactLineaSeniaUsada IsNot Nothing AndAlso Not vFactLineaSeniaUsada.Factura.conciliado Then
                        If vFacLineaSer.precio < 0 Then vFacLineaSer.precio *= -1
                        FacturaG.lst_Pago.Add(NotaCreditoDeAnticipo(vFacLineaSer))
                    Else
                        FacturaG.lst_FacturaLinea.Add(vFacLineaSer)
                    End If
                End If

            Else

                ' Debit notes and non-return credit notes take every line. Other types only take
                ' lines whose origin is not an unavailable deposit.
                If FacturaG.tipo_factura = "NOTA DE DEBITO" OrElse (FacturaG.tipo_factura = "NOTA DE CREDITO" AndAlso Not FacturaG.vEsDevolucion) Then


                    FacturaG.lst_FacturaLinea.Add(vFacLineaSer)


                ElseIf Not EsSeniaNoDisponible(vPreLineaSer.vFacturaLineaOrigen, False, 0) Then
                    FacturaG.lst_FacturaLinea.Add(vFacLineaSer)
                End If

            End If

            ' Unless decimal quantities are enabled, Convert.ToInt32 rounds half to even: 2.5
            ' becomes 2 and 3.5 becomes 4. This runs after the line was added to the invoice.
            If Not Param_PRODUCTO_CANTIDAD_CON_DECIMALES = "SI" Then vFacLineaSer.cantidad = Convert.ToInt32(vFacLineaSer.cantidad)

        Next

        Dim lst_PrefacturaPagoParaFacturarG As New List(Of prefactura_pago)

        ' If the current-account payments (summed in pesos) cover the warranty total, only they
        ' pay the warranty invoice. Otherwise every pre-invoice payment is offered in list order.
        If lstPagoxCtacte IsNot Nothing AndAlso lstPagoxCtacte.Sum(Function(x) x.ImportePesos) >= FacturaDeGarantias.vTotalFacturaAFecha Then
            lst_PrefacturaPagoParaFacturarG.AddRange(lstPagoxCtacte)
        Else
            lst_PrefacturaPagoParaFacturarG.AddRange(Prefactura.lst_PrefacturaPago)
        End If

        ' Allocation is greedy in list order. With a total of 1200 and payments of 1000 and 500,
        ' the first gives 1000 and the second 200. Any later payment gives 0 but is still added.
        Dim vRestanteG As Decimal = FacturaDeGarantias.vTotalFacturaAFecha
        Dim dicImporteUsadoG As New Dictionary(Of prefactura_pago, Decimal)

        For Each preFpago As prefactura_pago In lst_PrefacturaPagoParaFacturarG
            Dim vPago As New pago
            vPago.recargo = preFpago.recargo
            ' Each copied payment takes its own pre-invoice amount, up to what is still
            ' left of the warranty total.
            Dim vImporte As Decimal = Math.Min(preFpago.importe, vRestanteG)
            vRestanteG -= vImporte
            ' The share is stored before the surcharge is removed, so the product loop subtracts
            ' it from the payment's full importe.
            dicImporteUsadoG(preFpago) = vImporte

            ' The surcharge is taken out of the allocated amount: 1100 with a recargo of 10
            ' becomes 1100 / 1.1 = 1000.
            If vPago.recargo <> 0 Then
                vImporte = vImporte / (1 + (vPago.recargo / 100))
            End If

            vPago.importe = vImporte
            vPago.forma_pago_id = preFpago.forma_pago_id
            vPago.deposito = preFpago.deposito
            vPago.anulado = preFpago.anulado
            vPago.vuelto = preFpago.vuelto
            vPago.Factura = FacturaDeGarantias
            FacturaG.lst_Pago.Add(vPago)

            ' Each kind of payment detail is copied only when the pre-invoice detail has a
            ' positive id (retention id or entity id for retentions and vouchers), and each detail
            ' is linked back to the new payment.
            If preFpago.PrePagoTarjeta.id > 0 Then
                With vPago.PagoTarjeta
                    .cuotas = preFpago.PrePagoTarjeta.cuotas
                    .cupon = preFpago.PrePagoTarjeta.cupon
                    .lote = preFpago.PrePagoTarjeta.lote
                    .fecha = preFpago.PrePagoTarjeta.fecha
                    .vencimiento = preFpago.PrePagoTarjeta.vencimiento
                    .controlado = preFpago.PrePagoTarjeta.controlado
                    .porcentaje_comercio = preFpago.PrePagoTarjeta.porcentaje_comercio
                    .porcentaje_banco = preFpago.PrePagoTarjeta.porcentaje_banco
                    .porcentaje_tarjeta = preFpago.PrePagoTarjeta.porcentaje_tarjeta
                    .tope_cliente = preFpago.PrePagoTarjeta.tope_cliente
                    .lote_id = preFpago.PrePagoTarjeta.lote_id
                    .tarjeta_cobro_id = preFpago.PrePagoTarjeta.tarjeta_cobro_id
                    .tarjeta_banco_id = preFpago.PrePagoTarjeta.tarjeta_banco_id
                    .tarjeta_promocion_id = preFpago.PrePagoTarjeta.tarjeta_promocion_id
                    .adicionales = preFpago.PrePagoTarjeta.adicionales

                    .Pago = vPago
                End With
            End If

            If preFpago.PreCheque.id > 0 Then
                ' The cheque keeps the pre-invoice cheque's own importe, not the share allocated
                ' to this invoice.
                With vPago.ChequeMovimiento.Cheque
                    .importe = preFpago.PreCheque.importe
                    .banco = preFpago.PreCheque.banco
                    .fecha_emision = preFpago.PreCheque.fecha_emision
                    .nro_cheque = preFpago.PreCheque.nro_cheque
                    .pertenece = preFpago.PreCheque.pertenece
                    .vencimiento = preFpago.PreCheque.vencimiento
                End With
            End If

            If preFpago.PrepagoCtacte.id > 0 Then
                With vPago.PagoCtaCte
                    .cuotas = preFpago.PrepagoCtacte.cuotas
                    .vencimiento = preFpago.PrepagoCtacte.vencimiento
                    .Pago = vPago
                End With
            End If

            If preFpago.PrepagoCuenta.id > 0 Then
                With vPago.PagoCuenta
                    .banco_sucursal_cuenta_id = preFpago.PrepagoCuenta.banco_sucursal_cuenta_id
                    .fechahora = preFpago.PrepagoCuenta.fechahora
                    .nro_referencia = preFpago.PrepagoCuenta.nro_referencia
                    .Pago = vPago
                End With
            End If

            If preFpago.PrepagoRetencion.retencion_id > 0 Then
                With vPago.PagoRetencion
                    .fecha = preFpago.PrepagoRetencion.fecha
                    .importe_neto = preFpago.PrepagoRetencion.importe_neto
                    .importe_retenido = preFpago.PrepagoRetencion.importe_retenido
                    .nro_retencion = preFpago.PrepagoRetencion.nro_retencion
                    .retencion_id = preFpago.PrepagoRetencion.retencion_id
                    .Pago = vPago
                End With
            End If

            If preFpago.PrepagoVale.entidad_id > 0 Then
                With vPago.PagoVale
                    .cuotas = preFpago.PrepagoVale.cuotas
                    .entidad_id = preFpago.PrepagoVale.entidad_id
                    .Pago = vPago
                End With

                ' Each voucher line is copied with its pago_vale_id set to the pre-invoice
                ' voucher's id, and is linked to the new payment's voucher.
                For Each x As prepago_vale_linea In preFpago.PrepagoVale.lstPrepagoValeLinea
                    Dim pagValeLin As New pago_vale_linea

                    With pagValeLin
                        .cobrado = x.cobrado
                        .cuota = x.cuota
                        .importe = x.importe
                        .nro_comprobante = x.nro_comprobante
                        .vencimiento = x.vencimiento
                        .pago_vale_id = preFpago.PrepagoVale.id
                        vPago.PagoVale.lstPagoValeLinea.Add(pagValeLin)
                        .Pago_vale = vPago.PagoVale
                    End With

                Next
            End If
        Next

        ' The due date is taken from the invoice's first current-account payment, so it can only
        ' be set after the payments above are added.
        FacturaG.vencimiento = FacturaDeGarantias.vPrimerPagoCtaCte.vencimiento


        'ESTA ES LA FACTURA DE PRODUCTOS--------------------------------------------------------------
        Dim FacturaP As factura = FacturaDeProductos
        FacturaP.EstadoFila = "N"c

        If Prefactura.tipo_factura <> "" Then
            FacturaP.tipo_factura = Prefactura.tipo_factura


        Else
            FacturaP.tipo_factura = "VENTA"
        End If
        FacturaP.nro_factura = ptoVtaP.vNro & "-" & CerosAIzq(CInt(nroFactP), 8, 0, True)
        FacturaP.pto_vta_id = ptoVtaP.id
        FacturaP.fecha = Prefactura.fecha
        FacturaP.observacion = Prefactura.observaciones
        FacturaP.Entidad = Prefactura.Entidad
        FacturaP.entidad_id = FacturaP.Entidad.id
        FacturaP.Prefactura = Prefactura
        FacturaP.prefactura_id = Prefactura.id
        FacturaP.Usuario = Prefactura.Usuario
        FacturaP.usuario_id = Prefactura.usuario_id
        FacturaP.Comunicacion_linea.comunicacion_id = Prefactura.Comunicacion_linea.comunicacion_id
        FacturaP.Comunicacion_linea.Comunicacion = Prefactura.Comunicacion_linea.Comunicacion
        FacturaP.conciliado = ptoVtaP.conciliado
        FacturaP.Sucursal = ClsVariablesSesion.Instancia.Sucursal
        FacturaP.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
        FacturaP.ticket_proforma = Prefactura.ticket_proforma
        FacturaP.adicionales = Prefactura.adicionales
        FacturaP.vIdClienteSucAdic = Prefactura.vIdClienteSucAdic
        FacturaP.vCondicionVentaAdic = Prefactura.vCondicionVentaAdic
        CargarPrefacturasPendientes(False)

        ''*esta es la factura de Poductos
        ''DEV ATR PE-42
        For Each vPreLinea As prefactura_linea In Prefactura.lst_PrefacturaLinea.FindAll(Function(x) x.producto_id <> 0 OrElse x.producto_stk_id <> 0 OrElse Not (x.servicio_id <> 0 AndAlso x.Servicio.tipo.ToUpper.Contains("GARANTIA")))
            If FacturaDeNota.id = 0 AndAlso vPreLinea.vFacturaLineaDeNota.id > 0 Then FacturaDeNota = vPreLinea.vFacturaLineaDeNota.Factura
            Dim vFacLinea As New factura_linea
            vFacLinea.Factura = FacturaDeProductos
            vFacLinea.adicionales = vPreLinea.adicionales
            vFacLinea.suntuario = vPreLinea.suntuario
            vFacLinea.prefactura_linea_id = vPreLinea.id

            'AGREGADO 21-02-2017 POR DEVOLUCION
            Dim vAdicFLIdFactLineaDev As String = vPreLinea.getAdicional("factura_linea_id")
            ' Same return check as for warranty lines. An unavailable line is skipped and
            ' the remaining product lines are still copied.
            If IsNumeric(vAdicFLIdFactLineaDev) AndAlso vAdicFLIdFactLineaDev > 0 Then
                vFacLinea.CredDeb.factura_linea_id = Val(vAdicFLIdFactLineaDev)
                vFacLinea.CredDeb.observaciones = vPreLinea.getAdicional("motivo_devolucion")
                If Not LineaDisponibleParaDevolucion(vFacLinea.CredDeb.Factura_linea, False, False, True) Then
                    Continue For
                End If
            End If

            ' Lines with a deposit or a stock item are placed on the reserved deposit
            ' (v_deposito_id) and also keep their original deposito_id. The parameter is read
            ' again here, and this also throws when it is 0.
            If vPreLinea.deposito_id > 0 OrElse vPreLinea.producto_stk_id > 0 Then
                Dim vDepositoReservados2 As String = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Usuario, "VENTA")
                If vDepositoReservados2 = 0 Then Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")

                vFacLinea.v_deposito_id = vDepositoReservados2
                vFacLinea.deposito_id = vPreLinea.deposito_id
            End If

            vFacLinea.cod_bar = vPreLinea.cod_bar
            vFacLinea.Producto_stk = vPreLinea.Producto_stk
            vFacLinea.producto_stk_id = vPreLinea.producto_stk_id
            If vPreLinea.producto_stk_id > 0 Then
                ' On a sale, a stock item that is not in the reserved deposit is swapped for
                ' another in-stock item. The stock items already on this invoice are passed to
                ' CargarProductoEnStock.
                If FacturaP.tipo_factura = "VENTA" Then
                    '-----Chequeo que el producto este en stock-------------------------------------------------
                    If Not vFacLinea.Producto_stk.isStock(vDeposito) Then
                        vFacLinea.Producto_stk = CargarProductoEnStock(vPreLinea.Producto_stk, vDeposito, FacturaP.lst_FacturaLinea.Select(Function(fl) fl.Producto_stk).ToList)
                        If vFacLinea.Producto_stk IsNot Nothing AndAlso vFacLinea.Producto_stk.id > 0 Then
                            vFacLinea.producto_stk_id = vFacLinea.Producto_stk.id
                        Else
                            MessageBox.Show("No se encontro " & CType(vPreLinea.Producto_stk, producto).DescMarc & " Cod:" & CType(vPreLinea.Producto_stk, producto).cod_bar & " en " & vDeposito.nombre & vbCrLf & "No se podrá facturar hasta que corrija la pre factura", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            ' The method returns False at this point. The warranty invoice is
                            ' already complete, and the product invoice holds only the lines
                            ' copied so far and no payments.
                            Return False
                        End If
                    End If
                    '------------------------------------------------------------------------------------------------------
                ElseIf FacturaP.tipo_factura = "NOTA DE CREDITO" Then
                    vFacLinea.producto_stk_id = vPreLinea.producto_stk_id
                End If
            End If
            vFacLinea.producto_id = vPreLinea.producto_id
            vFacLinea.servicio_id = vPreLinea.servicio_id
            vFacLinea.gasto_tipo_id = vPreLinea.gasto_tipo_id
            vFacLinea.promocion_linea_id = vPreLinea.promocion_linea_id
            vFacLinea.orden_id = vPreLinea.orden_id
            vFacLinea.precio = vPreLinea.precio
            vFacLinea.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
            vFacLinea.cantidad = vPreLinea.cantidad
            vFacLinea.descripcion = vPreLinea.descripcion
            vFacLinea.bonificacion = vPreLinea.bonificacion
            vFacLinea.interes = vPreLinea.interes
            vFacLinea.cod_bar = vPreLinea.cod_bar
            vFacLinea.contrato_id = vPreLinea.contrato_id
            vFacLinea.trabajo_precio_id = vPreLinea.trabajo_precio_id

            Dim vAdicIdCheque As String = vPreLinea.getAdicional("cheque_id")

            If IsNumeric(vAdicIdCheque) AndAlso vAdicIdCheque > 0 Then
                vFacLinea.Cheque_Movimiento.cheque_id = vAdicIdCheque
                vFacLinea.Cheque_Movimiento.Cheque = Nothing
            End If


            ' With a conciliado point of sale, IVA is resolved in this order: the origin line, the
            ' stock product's own IVA calculation for the session company, the stock product's
            ' positive IVA, then the same fallbacks as the warranty lines.
            If ptoVtaP.conciliado Then
                'asigno el iva en acorde al pto de vta conciliado
                If vPreLinea.vFacturaLineaOrigen.id > 0 Then
                    vFacLinea.iva = vPreLinea.vFacturaLineaOrigen.iva
                    vFacLinea.suntuario = vPreLinea.vFacturaLineaOrigen.suntuario
                Else

                    If vFacLinea.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper = "IVA") Then
                        vFacLinea.iva = vFacLinea.Producto_stk.ObtenerIVA(vFacLinea.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Nothing, 0, 0)
                    ElseIf vPreLinea.producto_stk_id > 0 AndAlso vPreLinea.Producto_stk.iva > 0 Then
                        vFacLinea.iva = vPreLinea.Producto_stk.iva
                        vFacLinea.suntuario = vPreLinea.suntuario
                    ElseIf vPreLinea.iva <> 0 Then 'Agregado 24.08.2015, para corregir Soporte 901762
                        vFacLinea.iva = vPreLinea.iva
                    ElseIf vFacLinea.servicio_id > 0 AndAlso vFacLinea.Servicio.iva > 0 Then
                        vFacLinea.iva = vFacLinea.Servicio.iva
                    ElseIf vFacLinea.Cheque_Movimiento.cheque_id <= 0 Then
                        Dim vivaVentaPorDefecto As Decimal = Param_IVA_VENTA_POR_DEFECTO
                        If vFacLinea.Producto.id > 0 Then
                            vFacLinea.iva = vFacLinea.Producto.ObtenerIVA(vFacLinea.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Nothing, 0, 0)
                        ElseIf IsNumeric(vivaVentaPorDefecto) Then
                            vFacLinea.iva = vivaVentaPorDefecto
                        End If
                    End If
                End If

                ' Any SUNTUARIO calculation on the stock product for the session company (with
                ' proveedor_id 0) overrides the suntuario. This includes a value copied from the
                ' origin line.
                If vFacLinea.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper = "SUNTUARIO") Then vFacLinea.suntuario = vFacLinea.Producto_stk.ObtenerSUNTUARIO(vFacLinea.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Nothing, 0, 0)


            Else
                'si no esta conciliado limpio el iva
                vFacLinea.iva = 0
                vFacLinea.suntuario = 0
            End If


            ' Deposit lines follow the same rules as in the warranty loop: dropped if unavailable,
            ' otherwise added as a line or as an advance credit-note payment.
            If vFacLinea.servicio_id > 0 And vFacLinea.servicio_id = ServicioSenia.id And EsSeniaUtilizada(vFacLinea) Then
                Dim vFLPreOrigen As factura_linea = vPreLinea.vFacturaLineaOrigen.Clone
                If Factura.tipo_factura = "NOTA DE CREDITO" Xor vFLPreOrigen.precio > 0 Then
                    vFLPreOrigen.precio = vFacLinea.precio
                    vFLPreOrigen.bonificacion = vFacLinea.bonificacion
                End If
                If Not EsSeniaNoDisponible(vFLPreOrigen, False, vFLPreOrigen.Factura.sucursal_id) Then

                    Dim vFactLineaSeniaUsada As factura_linea = getLineaSeniaUsada(vPreLinea)
                    If vFactLineaSeniaUsada IsNot Nothing AndAlso vFactLineaSeniaUsada.id > 0 Then
                        vFacLinea.v_LibroDiario = vFactLineaSeniaUsada.v_LibroDiario
                        vFacLinea.Factura = vFactLineaSeniaUsada.Factura
                    End If

                    If FacturaP.conciliado And vFactLineaSeniaUsada IsNot Nothing AndAlso Not vFactLineaSeniaUsada.Factura.conciliado Then
                        If vFacLinea.precio < 0 Then vFacLinea.precio *= -1
                        FacturaP.lst_Pago.Add(NotaCreditoDeAnticipo(vFacLinea))
                    Else
                        FacturaP.lst_FacturaLinea.Add(vFacLinea)
                    End If
                End If
            Else
                ' As in the warranty loop, debit notes and non-return credit notes take every
                ' line. Other types skip lines whose origin is an unavailable deposit.
                If FacturaP.tipo_factura = "NOTA DE DEBITO" OrElse (FacturaP.tipo_factura = "NOTA DE CREDITO" AndAlso Not FacturaP.vEsDevolucion) Then
                    FacturaP.lst_FacturaLinea.Add(vFacLinea)
                ElseIf Not EsSeniaNoDisponible(vPreLinea.vFacturaLineaOrigen, False, 0) Then
                    FacturaP.lst_FacturaLinea.Add(vFacLinea)
                End If
            End If

            ' The same half-to-even quantity rounding as for warranty lines.
            If Not Param_PRODUCTO_CANTIDAD_CON_DECIMALES = "SI" Then vFacLinea.cantidad = Convert.ToInt32(vFacLinea.cantidad)
        Next


        ''traduzco las prefactura_pago a pago

        For Each preFpago As prefactura_pago In Prefactura.lst_PrefacturaPago
            Dim vImporte As Decimal = preFpago.importe

            If preFpago.FormaPago.tipo = "CTA CTE" Then
                ' The current-account payment on the product invoice is whatever neither the
                ' warranty invoice nor the other payments took. For example, a pre-invoice total
                ' of 5000 with a warranty total of 1200 and no other payment gives 3800, before any
                ' surcharge is removed. Other payment types keep their own importe, less the part
                ' the warranty invoice took.
                vImporte = Prefactura.v_Total - FacturaDeGarantias.vTotalFacturaAFecha - lstPagoRestante.Sum(Function(x) x.importe - If(dicImporteUsadoG.ContainsKey(x), dicImporteUsadoG(x), 0D))
            ElseIf dicImporteUsadoG.ContainsKey(preFpago) AndAlso dicImporteUsadoG(preFpago) <> 0 Then
                ' A non-current-account payment keeps its importe minus the warranty share. For
                ' example, a card payment of 500 that gave 200 to the warranty invoice pays 300
                ' here.
                vImporte -= dicImporteUsadoG(preFpago)
                ' A payment fully used by the warranty invoice is not repeated here. A
                ' current-account payment is never skipped, even when its computed amount is 0.
                If vImporte = 0 Then Continue For
            End If

            Dim vPago As New pago
            vPago.recargo = preFpago.recargo

            ' The surcharge is removed after the split, in the same way as for the warranty
            ' payments.
            If vPago.recargo <> 0 Then
                vImporte = vImporte / (1 + (vPago.recargo / 100))
            End If

            vPago.importe = vImporte
            vPago.forma_pago_id = preFpago.forma_pago_id
            vPago.deposito = preFpago.deposito
            vPago.anulado = preFpago.anulado
            vPago.vuelto = preFpago.vuelto
            vPago.Factura = FacturaDeProductos
            FacturaP.lst_Pago.Add(vPago)

            ' The payment details are copied with the same conditions as for the warranty
            ' payments, and the cheque again keeps its full pre-invoice importe.
            If preFpago.PrePagoTarjeta.id > 0 Then
                With vPago.PagoTarjeta
                    .cuotas = preFpago.PrePagoTarjeta.cuotas
                    .cupon = preFpago.PrePagoTarjeta.cupon
                    .lote = preFpago.PrePagoTarjeta.lote
                    .fecha = preFpago.PrePagoTarjeta.fecha
                    .vencimiento = preFpago.PrePagoTarjeta.vencimiento
                    .controlado = preFpago.PrePagoTarjeta.controlado
                    .porcentaje_comercio = preFpago.PrePagoTarjeta.porcentaje_comercio
                    .porcentaje_banco = preFpago.PrePagoTarjeta.porcentaje_banco
                    .porcentaje_tarjeta = preFpago.PrePagoTarjeta.porcentaje_tarjeta
                    .tope_cliente = preFpago.PrePagoTarjeta.tope_cliente
                    .lote_id = preFpago.PrePagoTarjeta.lote_id
                    .tarjeta_cobro_id = preFpago.PrePagoTarjeta.tarjeta_cobro_id
                    .tarjeta_banco_id = preFpago.PrePagoTarjeta.tarjeta_banco_id
                    .tarjeta_promocion_id = preFpago.PrePagoTarjeta.tarjeta_promocion_id
                    .adicionales = preFpago.PrePagoTarjeta.adicionales

                    .Pago = vPago
                End With
            End If

            If preFpago.PreCheque.id > 0 Then
                With vPago.ChequeMovimiento.Cheque
                    .importe = preFpago.PreCheque.importe
                    .banco = preFpago.PreCheque.banco
                    .fecha_emision = preFpago.PreCheque.fecha_emision
                    .nro_cheque = preFpago.PreCheque.nro_cheque
                    .pertenece = preFpago.PreCheque.pertenece
                    .vencimiento = preFpago.PreCheque.vencimiento
                End With
            End If

            If preFpago.PrepagoCtacte.id > 0 Then
                With vPago.PagoCtaCte
                    .cuotas = preFpago.PrepagoCtacte.cuotas
                    .vencimiento = preFpago.PrepagoCtacte.vencimiento
                    .Pago = vPago
                End With
            End If

            If preFpago.PrepagoCuenta.id > 0 Then
                With vPago.PagoCuenta
                    .banco_sucursal_cuenta_id = preFpago.PrepagoCuenta.banco_sucursal_cuenta_id
                    .fechahora = preFpago.PrepagoCuenta.fechahora
                    .nro_referencia = preFpago.PrepagoCuenta.nro_referencia
                    .Pago = vPago
                End With
            End If

            If preFpago.PrepagoRetencion.retencion_id > 0 Then
                With vPago.PagoRetencion
                    .fecha = preFpago.PrepagoRetencion.fecha
                    .importe_neto = preFpago.PrepagoRetencion.importe_neto
                    .importe_retenido = preFpago.PrepagoRetencion.importe_retenido
                    .nro_retencion = preFpago.PrepagoRetencion.nro_retencion
                    .retencion_id = preFpago.PrepagoRetencion.retencion_id
                    .Pago = vPago
                End With
            End If

            If preFpago.PrepagoVale.entidad_id > 0 Then

                With vPago.PagoVale
                    .cuotas = preFpago.PrepagoVale.cuotas
                    .entidad_id = preFpago.PrepagoVale.entidad_id
                    .Pago = vPago
                End With

                For Each x As prepago_vale_linea In preFpago.PrepagoVale.lstPrepagoValeLinea
                    Dim pagValeLin As New pago_vale_linea

                    With pagValeLin
                        .cobrado = x.cobrado
                        .cuota = x.cuota
                        .importe = x.importe
                        .nro_comprobante = x.nro_comprobante
                        .vencimiento = x.vencimiento
                        .pago_vale_id = preFpago.PrepagoVale.id
                        vPago.PagoVale.lstPagoValeLinea.Add(pagValeLin)
                        .Pago_vale = vPago.PagoVale
                    End With

                Next
            End If

        Next

        ' As with the warranty invoice, the due date comes from the first current-account payment
        ' just added.
        FacturaP.vencimiento = FacturaDeProductos.vPrimerPagoCtaCte.vencimiento

        ' True means both invoices were filled. False is returned only when a stock item could not
        ' be found.
        Return True
    End Function

#End Region

End Class
