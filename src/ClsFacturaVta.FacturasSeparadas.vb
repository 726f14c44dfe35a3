' Splits one prefactura into two invoices held on this class. FacturaDeGarantias gets the lines
' whose service type contains GARANTIA, and FacturaDeProductos gets the other lines, each numbered
' from its own point of sale. For each invoice the code copies the header from Prefactura, then
' the lines with their IVA, return links and seña handling, then the payments. Lines must come
' first, because the payment split reads the invoice's running total. The warranty invoice takes
' payments first and records in importeUsadoG how much of each it used; the product invoice then
' gets what is left, and current-account payments absorb the remainder of the prefactura total.
' Option Compare Text makes the = and <> string tests here, such as the CTA CTE and tipo_factura
' checks, ignore letter case.
Option Compare Text
Imports modEntities
Imports modFunciones
Imports modReportes
Imports Telerik.Reporting
Imports Telerik.WinControls.UI
Imports Telerik.Reporting.Processing
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports Telerik.WinControls.UI.RadButton
Imports MySql.Data.MySqlClient

Partial Public Class ClsFacturaVta
	Inherits ClsMain

    ''' <summary>
    ''' Returns True once both invoices are loaded, and False only when a sale's stock product can't
    ''' be found or placed in the reserved deposit, after a message box. A missing configuration
    ''' throws. nroFactG and nroFactP go through CInt, so a non-numeric number raises an exception.
    ''' On False, FacturaDeGarantias is already fully loaded and FacturaDeProductos partly loaded,
    ''' and both objects keep that state.
    ''' </summary>
    Public Function CargarFacturasSeparadasFromPrefactura(ByVal ptoVtaG As pto_vta, ByVal nroFactG As String, ByVal ptoVtaP As pto_vta, ByVal nroFactP As String)
        ' The reserved-stock deposit is a parameter of the session's branch, read with "0" as its
        ' default value.
        Dim DepoReserv As String = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", modEntities.ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Soporte, "VENTA")

        ' The string is compared with the number 0 under VB's loose conversion, so "0" raises the
        ' configuration error here, while a value that doesn't convert to a number throws a cast
        ' exception instead.
        If DepoReserv = 0 Then
            Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
        End If
        ' Dep is the deposit whose id matches the parameter. When the list has no such deposit, an
        ' empty deposito is used, and the stock check in the product loop then tests against that
        ' empty deposit.
        Dim Dep As deposito = ClsEnumerados.Instancia.lst_Deposito.Find(New Predicate(Of deposito)(Function(d) d.id = DepoReserv))
        If Dep Is Nothing Then Dep = New deposito

        ' Payments are split by payment-method type. The CTA CTE ones decide whether the warranty
        ' invoice draws only on current account, and the others are subtracted when the product
        ' invoice works out its current-account remainder.
        Dim lstPagoxCtacte As List(Of prefactura_pago) = Prefactura.lst_PrefacturaPago.FindAll(Function(x As prefactura_pago) x.FormaPago.tipo = "CTA CTE")
        Dim lstPagoRestante As List(Of prefactura_pago) = Prefactura.lst_PrefacturaPago.FindAll(Function(x As prefactura_pago) x.FormaPago.tipo <> "CTA CTE")

        Me.FacturaDeGarantias.EstadoFila = "N"
        ' An empty tipo_factura on the prefactura defaults to VENTA. This type later chooses
        ' between the debit-note, credit-note and sale branches for each line.
        If Prefactura.tipo_factura <> "" Then Me.FacturaDeGarantias.tipo_factura = Prefactura.tipo_factura Else Me.FacturaDeGarantias.tipo_factura = "VENTA"
        Me.FacturaDeGarantias.fecha = Prefactura.fecha
        Me.FacturaDeGarantias.nro_factura = ptoVtaG.vNro & "-" & CerosAIzq(CInt(nroFactG), 8, 0, True)
        Me.FacturaDeGarantias.pto_vta_id = ptoVtaG.id
        Me.FacturaDeGarantias.observacion = Prefactura.observaciones
        Me.FacturaDeGarantias.Entidad = Prefactura.Entidad
        Me.FacturaDeGarantias.entidad_id = Me.FacturaDeGarantias.Entidad.id
        Me.FacturaDeGarantias.Prefactura = Prefactura
        Me.FacturaDeGarantias.prefactura_id = Prefactura.id
        Me.FacturaDeGarantias.Usuario = Prefactura.Usuario
        Me.FacturaDeGarantias.usuario_id = Prefactura.usuario_id
        Me.FacturaDeGarantias.Comunicacion_linea.comunicacion_id = Prefactura.Comunicacion_linea.comunicacion_id
        Me.FacturaDeGarantias.Comunicacion_linea.Comunicacion = Prefactura.Comunicacion_linea.Comunicacion
        ' conciliado comes from the warranty point of sale. It later decides whether lines get IVA
        ' at all, and whether a used seña becomes a payment instead of a line.
        Me.FacturaDeGarantias.conciliado = ptoVtaG.conciliado
        Me.FacturaDeGarantias.Sucursal = modEntities.ClsVariablesSesion.Instancia.Sucursal
        Me.FacturaDeGarantias.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
        Me.FacturaDeGarantias.ticket_proforma = Prefactura.ticket_proforma
        Me.FacturaDeGarantias.adicionales = Prefactura.adicionales
        Me.FacturaDeGarantias.vIdClienteSucAdic = Prefactura.vIdClienteSucAdic
        Me.FacturaDeGarantias.vCondicionVentaAdic = Prefactura.vCondicionVentaAdic
        ' CargarPrefacturasPendientes(False) is called here and again before the product lines,
        ' each time after that invoice's header is set.
        CargarPrefacturasPendientes(False)

        ' Only service lines whose service type contains GARANTIA, in any letter case thanks to
        ' ToUpper, go to this invoice. servicio_id <> 0 is tested first with AndAlso, so Servicio
        ' is read only for service lines.
        For Each pflg As prefactura_linea In Prefactura.lst_PrefacturaLinea.FindAll(Function(pl) pl.servicio_id <> 0 AndAlso pl.Servicio.tipo.ToUpper.Contains("GARANTIA"))
            ' FacturaDeNota is shared by both loops and takes the invoice of the first line linked
            ' to a note. Once its id is set, later links are ignored.
            If FacturaDeNota.id = 0 AndAlso pflg.vFacturaLineaDeNota.id > 0 Then FacturaDeNota = pflg.vFacturaLineaDeNota.Factura
            Dim pGLinea As New factura_linea
            pGLinea.Factura = FacturaDeGarantias
            pGLinea.adicionales = pflg.adicionales
            pGLinea.suntuario = pflg.suntuario
            pGLinea.prefactura_linea_id = pflg.id
            ' A numeric factura_linea_id above zero in the line's adicionales ties this line to an
            ' earlier invoice line being credited or debited, with motivo_devolucion as its
            ' observation.
            Dim aux As String = pflg.getAdicional("factura_linea_id")
            If IsNumeric(aux) AndAlso aux > 0 Then
                pGLinea.CredDeb.factura_linea_id = Val(aux)
                pGLinea.CredDeb.observaciones = pflg.getAdicional("motivo_devolucion")
                ' When that line can't be returned, it is skipped and the warranty lines left
                ' after it are still copied.
                If Not LineaDisponibleParaDevolucion(pGLinea.CredDeb.Factura_linea, False, False, True) Then Continue For

            End If
            pGLinea.cod_bar = pflg.cod_bar
            pGLinea.Producto_stk = pflg.Producto_stk
            pGLinea.producto_stk_id = pflg.producto_stk_id
            pGLinea.producto_id = pflg.producto_id
            pGLinea.servicio_id = pflg.servicio_id
            pGLinea.gasto_tipo_id = pflg.gasto_tipo_id
            pGLinea.promocion_linea_id = pflg.promocion_linea_id
            pGLinea.orden_id = pflg.orden_id
            pGLinea.precio = pflg.precio
            pGLinea.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
            pGLinea.cantidad = pflg.cantidad
            pGLinea.descripcion = pflg.descripcion
            pGLinea.bonificacion = pflg.bonificacion
            pGLinea.interes = pflg.interes
            pGLinea.cod_bar = pflg.cod_bar
            pGLinea.contrato_id = pflg.contrato_id
            pGLinea.trabajo_precio_id = pflg.trabajo_precio_id
            ' A cheque_id adicional links the line to a cheque movement by id only, and the Cheque
            ' reference is cleared.
            Dim chk = pflg.getAdicional("cheque_id")
            pGLinea.vAdicGarantiaProductoID = pflg.vAdicGarantiaProductoID

            If IsNumeric(chk) AndAlso chk > 0 Then
                pGLinea.Cheque_Movimiento.cheque_id = chk
                pGLinea.Cheque_Movimiento.Cheque = Nothing
            End If
            ' IVA is worked out only for a conciliado point of sale; otherwise IVA and suntuario
            ' are forced to zero. The sources are tried in this order: the origin invoice line,
            ' then the line's own nonzero iva, then the service's iva when above zero, then, for
            ' non-cheque lines, the product's IVA for the session's company or else the default
            ' sale IVA. A cheque line with none of the earlier sources keeps whatever iva it
            ' already had.
            If ptoVtaG.conciliado Then
                If pflg.vFacturaLineaOrigen.id > 0 Then
                    pGLinea.iva = pflg.vFacturaLineaOrigen.iva
                    pGLinea.suntuario = pflg.vFacturaLineaOrigen.suntuario
                Else
                    If pflg.iva <> 0 Then
                        pGLinea.iva = pflg.iva
                    ElseIf pGLinea.servicio_id > 0 AndAlso pGLinea.Servicio.iva > 0 Then
                        pGLinea.iva = pGLinea.Servicio.iva
                    ElseIf Not (pGLinea.Cheque_Movimiento.cheque_id > 0) Then
                        Dim productoIVA As Decimal = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                        If pGLinea.Producto.id > 0 Then
                            pGLinea.iva = pGLinea.Producto.ObtenerIVA(pGLinea.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True)
                        ElseIf IsNumeric(productoIVA) Then
                            pGLinea.iva = productoIVA
                        End If
                    End If
                End If
            Else
                pGLinea.iva = 0
                pGLinea.suntuario = 0
            End If
            ' A line is handled as a seña only when it is the ServicioSenia service and
            ' EsSeniaUtilizada reports it used. And doesn't short-circuit, so EsSeniaUtilizada
            ' runs for every line that reaches this test. A seña whose origin turns out
            ' unavailable is dropped from the invoice.
            If pGLinea.servicio_id > 0 And pGLinea.servicio_id = ServicioSenia.id And EsSeniaUtilizada(pGLinea) Then
                ' Availability is checked on a clone of the origin line, whose price may be
                ' overwritten below.
                Dim plOrig = pflg.vFacturaLineaOrigen.Clone
                ' Price and bonificacion come from the new line when the type test and the
                ' origin's sign differ. For a VENTA with origin price 500, False Xor True is True
                ' and the price is replaced. For a NOTA DE CREDITO with origin price 500, True Xor
                ' True is False and the origin price stays.
                If (Factura.tipo_factura = "NOTA DE CREDITO") Xor (plOrig.precio > 0) Then
                    plOrig.precio = pGLinea.precio
                    plOrig.bonificacion = pGLinea.bonificacion
                End If
                ' Availability is checked in the branch of the origin line's invoice.
                If Not EsSeniaNoDisponible(plOrig, False, plOrig.Factura.sucursal_id) Then
                    ' When the used seña line is found, the new line takes its journal entry and
                    ' is reassigned to that line's invoice.
                    Dim SLin = getLineaSeniaUsada(pflg)
                    If Not SLin Is Nothing AndAlso SLin.id > 0 Then
                        pGLinea.v_LibroDiario = SLin.v_LibroDiario
                        pGLinea.Factura = SLin.Factura
                    End If
                    ' If this invoice is conciliado but the seña's invoice is not, the seña goes
                    ' in as a payment built by NotaCreditoDeAnticipo, with the price turned
                    ' positive first (-300 becomes 300); otherwise it stays a line. And binds
                    ' tighter than AndAlso, so a Nothing SLin stops the test before SLin.Factura
                    ' is read.
                    If FacturaDeGarantias.conciliado And Not SLin Is Nothing AndAlso Not SLin.Factura.conciliado Then
                        If pGLinea.precio < 0 Then pGLinea.precio *= -1
                        FacturaDeGarantias.lst_Pago.Add(NotaCreditoDeAnticipo(pGLinea))
                    Else
                        FacturaDeGarantias.lst_FacturaLinea.Add(pGLinea)
                    End If
                End If
            Else
                ' Debit notes and non-return credit notes keep every line. Sales and return credit
                ' notes keep a line only while the seña of its origin line is not reported
                ' unavailable.
                If FacturaDeGarantias.tipo_factura = "NOTA DE DEBITO" OrElse (FacturaDeGarantias.tipo_factura = "NOTA DE CREDITO" AndAlso Not FacturaDeGarantias.vEsDevolucion) Then
                    'TODAVIA TIENE QUE IR EL ELSE, YA QUE SI NO RESPETA EL PRECIO MODIFICADO
                    FacturaDeGarantias.lst_FacturaLinea.Add(pGLinea)
                ElseIf Not EsSeniaNoDisponible(pflg.vFacturaLineaOrigen, False, 0) Then 'MODIFICADO 2021-08-13
                    FacturaDeGarantias.lst_FacturaLinea.Add(pGLinea)
                End If
            End If

            ' Unless quantities with decimals are enabled, the quantity is rounded with
            ' Convert.ToInt32, which rounds halves to even: 2.5 becomes 2 and 3.5 becomes 4.
            If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then pGLinea.cantidad = Convert.ToInt32(pGLinea.cantidad)
        Next


        Dim lstPflg As New List(Of prefactura_pago)
        ' The warranty invoice is paid from the CTA CTE payments alone when their pesos total
        ' covers its total; otherwise it draws on all payments in list order. For a warranty total
        ' of 1200, CTA CTE payments of 3000 are used alone, while with only 500 on CTA CTE the
        ' cash and card payments are drawn too. The total is read here, after the lines were
        ' added.
        If Not lstPagoxCtacte Is Nothing AndAlso lstPagoxCtacte.Sum(Function(x) x.ImportePesos) >= FacturaDeGarantias.vTotalFacturaAFecha Then 'DEBERIA VERIFICAR SOLO SI COINCIDEN EL PORCENTAJE DEL RECARGO CON DONDE SE DIVIDE TODO AL FINAL
            lstPflg.AddRange(lstPagoxCtacte) 'ORIGINAL (toma solo lo referido a la cta cte en caso de que la pfl sea toda cta cte, descarta los otros medios electronicos, proponer que para dividir se tomen todos los montos de pfl)
        Else
            lstPflg.AddRange(Prefactura.lst_PrefacturaPago)
        End If

        ' restanteG counts down from the warranty total. importeUsadoG records, for each
        ' prefactura payment, how much was taken before the surcharge was removed, and that is the
        ' amount the product invoice subtracts later.
        Dim restanteG As Decimal = FacturaDeGarantias.vTotalFacturaAFecha
        Dim importeUsadoG As New Dictionary(Of prefactura_pago, Decimal)
        For Each pflp As prefactura_pago In lstPflg
            Dim pgp As New pago
            pgp.recargo = pflp.recargo
            ' Each copied payment takes its own importe, up to what is still left of the warranty
            ' total. The surcharge is taken out: 1100 with recargo 10 gives 1100 / 1.1 = 1000.
            Dim pgpImporte As Decimal = Math.Min(pflp.importe, restanteG)
            ' With a total of 1200 and payments of 1000 and 800, the first takes 1000 and the
            ' second 200. Any payment after that is still added, with importe 0.
            restanteG -= pgpImporte
            importeUsadoG(pflp) = pgpImporte
            If pgp.recargo <> 0 Then
                pgpImporte = pgpImporte / (1 + (pgp.recargo / 100))
            End If
            pgp.importe = pgpImporte
            pgp.forma_pago_id = pflp.forma_pago_id
            pgp.deposito = pflp.deposito
            pgp.anulado = pflp.anulado
            pgp.vuelto = pflp.vuelto
            pgp.Factura = FacturaDeGarantias

            FacturaDeGarantias.lst_Pago.Add(pgp)

            ' Each detail record is copied only when the prepayment has one, meaning id,
            ' retencion_id or entidad_id is above zero. Every detail except the cheque gets a
            ' back-reference to the new pago.
            If pflp.PrePagoTarjeta.id > 0 Then
                With pgp.PagoTarjeta
                    .cuotas = pflp.PrePagoTarjeta.cuotas
                    .cupon = pflp.PrePagoTarjeta.cupon
                    .lote = pflp.PrePagoTarjeta.lote
                    .fecha = pflp.PrePagoTarjeta.fecha
                    .vencimiento = pflp.PrePagoTarjeta.vencimiento
                    .controlado = pflp.PrePagoTarjeta.controlado
                    .porcentaje_comercio = pflp.PrePagoTarjeta.porcentaje_comercio
                    .porcentaje_banco = pflp.PrePagoTarjeta.porcentaje_banco
                    .porcentaje_tarjeta = pflp.PrePagoTarjeta.porcentaje_tarjeta
                    .tope_cliente = pflp.PrePagoTarjeta.tope_cliente
                    .lote_id = pflp.PrePagoTarjeta.lote_id
                    .tarjeta_cobro_id = pflp.PrePagoTarjeta.tarjeta_cobro_id
                    .tarjeta_banco_id = pflp.PrePagoTarjeta.tarjeta_banco_id
                    .tarjeta_promocion_id = pflp.PrePagoTarjeta.tarjeta_promocion_id
                    .adicionales = pflp.PrePagoTarjeta.adicionales

                    .Pago = pgp
                End With
            End If
            ' The cheque keeps the prepayment cheque's full importe, not the share this invoice
            ' took.
            If pflp.PreCheque.id > 0 Then
                With pgp.ChequeMovimiento.Cheque
                    .importe = pflp.PreCheque.importe
                    .banco = pflp.PreCheque.banco
                    .fecha_emision = pflp.PreCheque.fecha_emision
                    .nro_cheque = pflp.PreCheque.nro_cheque
                    .pertenece = pflp.PreCheque.pertenece
                    .vencimiento = pflp.PreCheque.vencimiento
                End With
            End If

            If pflp.PrepagoCtacte.id > 0 Then
                With pgp.PagoCtaCte
                    .cuotas = pflp.PrepagoCtacte.cuotas
                    .vencimiento = pflp.PrepagoCtacte.vencimiento
                    .Pago = pgp
                End With
            End If

            If pflp.PrepagoCuenta.id > 0 Then
                With pgp.PagoCuenta
                    .banco_sucursal_cuenta_id = pflp.PrepagoCuenta.banco_sucursal_cuenta_id
                    .fechahora = pflp.PrepagoCuenta.fechahora
                    .nro_referencia = pflp.PrepagoCuenta.nro_referencia
                    .Pago = pgp
                End With
            End If

            If pflp.PrepagoRetencion.retencion_id > 0 Then
                With pgp.PagoRetencion
                    .fecha = pflp.PrepagoRetencion.fecha
                    .importe_neto = pflp.PrepagoRetencion.importe_neto
                    .importe_retenido = pflp.PrepagoRetencion.importe_retenido
                    .nro_retencion = pflp.PrepagoRetencion.nro_retencion
                    .retencion_id = pflp.PrepagoRetencion.retencion_id
                    .Pago = pgp
                End With
            End If

            If pflp.PrepagoVale.entidad_id > 0 Then
                With pgp.PagoVale
                    .cuotas = pflp.PrepagoVale.cuotas
                    .entidad_id = pflp.PrepagoVale.entidad_id
                    .Pago = pgp
                    ' Each vale line is copied whole with its own importe, and pago_vale_id is set
                    ' to the prepayment vale's id.
                    For Each pvtpv As prepago_vale_linea In pflp.PrepagoVale.lstPrepagoValeLinea
                        Dim pvlNC As New pago_vale_linea
                        With pvlNC
                            .cobrado = pvtpv.cobrado
                            .cuota = pvtpv.cuota
                            .importe = pvtpv.importe
                            .nro_comprobante = pvtpv.nro_comprobante
                            .vencimiento = pvtpv.vencimiento
                            .pago_vale_id = pflp.PrepagoVale.id
                            pgp.PagoVale.lstPagoValeLinea.Add(pvlNC)
                            .Pago_vale = pgp.PagoVale
                        End With
                    Next
                End With
            End If
        Next
        ' The due date comes from vPrimerPagoCtaCte, so it is read only after all payments are in.
        FacturaDeGarantias.vencimiento = FacturaDeGarantias.vPrimerPagoCtaCte.vencimiento

        Me.FacturaDeProductos.EstadoFila = "N"
        If Prefactura.tipo_factura <> "" Then Me.FacturaDeProductos.tipo_factura = Prefactura.tipo_factura Else Me.FacturaDeProductos.tipo_factura = "VENTA"
        ' The product header repeats the warranty one but takes its number and point of sale from
        ' ptoVtaP and nroFactP, so the two invoices can use different points of sale with
        ' different conciliado settings.
        Me.FacturaDeProductos.nro_factura = ptoVtaP.vNro & "-" & CerosAIzq(CInt(nroFactP), 8, 0, True)
        Me.FacturaDeProductos.pto_vta_id = ptoVtaP.id
        Me.FacturaDeProductos.fecha = Prefactura.fecha
        Me.FacturaDeProductos.observacion = Prefactura.observaciones
        Me.FacturaDeProductos.Entidad = Prefactura.Entidad
        Me.FacturaDeProductos.entidad_id = Me.FacturaDeProductos.Entidad.id
        Me.FacturaDeProductos.Prefactura = Prefactura
        Me.FacturaDeProductos.prefactura_id = Prefactura.id
        Me.FacturaDeProductos.Usuario = Prefactura.Usuario
        Me.FacturaDeProductos.usuario_id = Prefactura.usuario_id
        Me.FacturaDeProductos.Comunicacion_linea.comunicacion_id = Prefactura.Comunicacion_linea.comunicacion_id
        Me.FacturaDeProductos.Comunicacion_linea.Comunicacion = Prefactura.Comunicacion_linea.Comunicacion
        Me.FacturaDeProductos.conciliado = ptoVtaP.conciliado
        Me.FacturaDeProductos.Sucursal = modEntities.ClsVariablesSesion.Instancia.Sucursal
        Me.FacturaDeProductos.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
        Me.FacturaDeProductos.ticket_proforma = Prefactura.ticket_proforma
        Me.FacturaDeProductos.adicionales = Prefactura.adicionales
        Me.FacturaDeProductos.vIdClienteSucAdic = Prefactura.vIdClienteSucAdic
        Me.FacturaDeProductos.vCondicionVentaAdic = Prefactura.vCondicionVentaAdic
        CargarPrefacturasPendientes(False)

        ' A line goes here when it has a product or stock product, or when it isn't a warranty
        ' service. A plain service or expense line is taken, while a warranty service line with no
        ' product ids stays only on the warranty invoice.
        For Each pfl As prefactura_linea In Prefactura.lst_PrefacturaLinea.FindAll(Function(pl) Not (pl.producto_id = 0 AndAlso pl.producto_stk_id = 0) OrElse Not (pl.servicio_id <> 0 AndAlso pl.Servicio.tipo.ToUpper.Contains("GARANTIA")))
            If FacturaDeNota.id = 0 AndAlso pfl.vFacturaLineaDeNota.id > 0 Then FacturaDeNota = pfl.vFacturaLineaDeNota.Factura
            Dim fl As New factura_linea
            fl.Factura = FacturaDeProductos
            fl.adicionales = pfl.adicionales
            fl.suntuario = pfl.suntuario
            fl.prefactura_linea_id = pfl.id
            Dim aux As String = pfl.getAdicional("factura_linea_id")
            If IsNumeric(aux) AndAlso aux > 0 Then
                fl.CredDeb.factura_linea_id = Val(aux)
                fl.CredDeb.observaciones = pfl.getAdicional("motivo_devolucion")
                ' As in the warranty loop, a line whose earlier line can't be returned is skipped.
                If Not LineaDisponibleParaDevolucion(fl.CredDeb.Factura_linea, False, False, True) Then Continue For
            End If
            ' Lines with a deposit or stock product read the reserved-stock parameter again.
            ' v_deposito_id gets the reserved deposit, and deposito_id keeps the prefactura line's
            ' own deposit.
            If pfl.deposito_id > 0 OrElse pfl.producto_stk_id > 0 Then
                Dim DeplReserv As String = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", modEntities.ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Soporte, "VENTA")
                If DeplReserv = 0 Then
                    Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
                End If
                fl.v_deposito_id = DeplReserv
                fl.deposito_id = pfl.deposito_id
            End If
            fl.cod_bar = pfl.cod_bar
            fl.Producto_stk = pfl.Producto_stk
            fl.producto_stk_id = pfl.producto_stk_id
            ' For a sale, a stock product not found in Dep is sought again by
            ' CargarProductoEnStock in that deposit, which is given the stock products already on
            ' this invoice. If that yields one with an id, its id replaces the line's and the jump
            ' to Continuar skips the error. Otherwise a message box is shown and the method
            ' returns False. Credit notes keep the prefactura's stock id, and other types leave it
            ' as copied.
            If pfl.producto_stk_id > 0 Then
                If Me.FacturaDeProductos.tipo_factura = "VENTA" Then
                    If fl.Producto_stk.isStock(Dep) Then
                    Else
                        'Antes de considerar el error en el stk hay que resrvarlo en otro depo 
                        fl.Producto_stk = CargarProductoEnStock(pfl.Producto_stk, Dep, (From fl1 In FacturaDeProductos.lst_FacturaLinea Select fl1.Producto_stk).ToList) 'CREAR PSTK EN OTRO DEPO
                        If Not fl.Producto_stk Is Nothing AndAlso fl.Producto_stk.id > 0 Then
                            fl.producto_stk_id = fl.Producto_stk.id
                            GoTo Continuar
                        End If
                        MessageBox.Show("No se encontro " & pfl.Producto_stk.DescMarc & " Cod:" & pfl.Producto_stk.cod_bar & " en " & Dep.nombre & vbCrLf & "No se podrá facturar hasta que corrija la pre factura", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                ElseIf Me.FacturaDeProductos.tipo_factura = "NOTA DE CREDITO" Then
                    fl.producto_stk_id = pfl.producto_stk_id
                End If
            End If
Continuar:
            fl.producto_id = pfl.producto_id
            fl.servicio_id = pfl.servicio_id
            fl.gasto_tipo_id = pfl.gasto_tipo_id
            fl.promocion_linea_id = pfl.promocion_linea_id
            fl.orden_id = pfl.orden_id
            fl.precio = pfl.precio
            fl.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
            fl.cantidad = pfl.cantidad
            fl.descripcion = pfl.descripcion
            fl.bonificacion = pfl.bonificacion
            fl.interes = pfl.interes
            fl.cod_bar = pfl.cod_bar
            fl.contrato_id = pfl.contrato_id
            fl.trabajo_precio_id = pfl.trabajo_precio_id
            Dim chk = pfl.getAdicional("cheque_id")
            If IsNumeric(chk) AndAlso chk > 0 Then
                fl.Cheque_Movimiento.cheque_id = chk
                fl.Cheque_Movimiento.Cheque = Nothing
            End If
            ' IVA sources for product lines, in order: the origin invoice line; an IVA calculation
            ' with no supplier for the session's company on the stock product; the stock product's
            ' own iva above zero, which also takes the prefactura line's suntuario; then the same
            ' service, product and default chain used for warranty lines.
            If ptoVtaP.conciliado Then
                If pfl.vFacturaLineaOrigen.id > 0 Then
                    fl.iva = pfl.vFacturaLineaOrigen.iva
                    fl.suntuario = pfl.vFacturaLineaOrigen.suntuario
                Else
                    If fl.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper = "IVA") Then
                        fl.iva = fl.Producto_stk.ObtenerIVA(fl.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True)
                    Else
                        If pfl.producto_stk_id > 0 AndAlso pfl.Producto_stk.iva > 0 Then
                            fl.iva = pfl.Producto_stk.iva
                            fl.suntuario = pfl.suntuario
                        Else
                            If pfl.iva <> 0 Then
                                fl.iva = pfl.iva
                            ElseIf fl.servicio_id > 0 AndAlso fl.Servicio.iva > 0 Then
                                fl.iva = fl.Servicio.iva
                            ElseIf Not (fl.Cheque_Movimiento.cheque_id > 0) Then
                                Dim productoIVA As Decimal = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                                If fl.Producto.id > 0 Then
                                    fl.iva = fl.Producto.ObtenerIVA(fl.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True)
                                ElseIf IsNumeric(productoIVA) Then
                                    fl.iva = productoIVA
                                End If
                            End If

                        End If
                    End If
                End If
                ' A SUNTUARIO calculation with no supplier for the company overrides suntuario,
                ' even when it was copied from the origin line.
                If fl.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper = "SUNTUARIO") Then
                    fl.suntuario = fl.Producto_stk.ObtenerSUNTUARIO(fl.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True)
                End If
            Else
                fl.iva = 0
                fl.suntuario = 0
            End If
            ' Seña lines follow the same rules as in the warranty loop, with FacturaDeProductos as
            ' the invoice that may turn the seña into a payment.
            If fl.servicio_id > 0 And fl.servicio_id = ServicioSenia.id And EsSeniaUtilizada(fl) Then
                Dim plOrig = pfl.vFacturaLineaOrigen.Clone
                If (Factura.tipo_factura = "NOTA DE CREDITO") Xor (plOrig.precio > 0) Then
                    plOrig.precio = fl.precio
                    plOrig.bonificacion = fl.bonificacion
                End If
                If Not EsSeniaNoDisponible(plOrig, False, plOrig.Factura.sucursal_id) Then
                    Dim SLin = getLineaSeniaUsada(pfl)
                    If Not SLin Is Nothing AndAlso SLin.id > 0 Then
                        fl.v_LibroDiario = SLin.v_LibroDiario
                        fl.Factura = SLin.Factura
                    End If
                    If FacturaDeProductos.conciliado And Not SLin Is Nothing AndAlso Not SLin.Factura.conciliado Then
                        If fl.precio < 0 Then fl.precio *= -1
                        FacturaDeProductos.lst_Pago.Add(NotaCreditoDeAnticipo(fl))
                    Else
                        FacturaDeProductos.lst_FacturaLinea.Add(fl)
                    End If
                End If
            Else
                If FacturaDeProductos.tipo_factura = "NOTA DE DEBITO" OrElse (FacturaDeProductos.tipo_factura = "NOTA DE CREDITO" AndAlso Not FacturaDeProductos.vEsDevolucion) Then
                    'TODAVIA TIENE QUE IR EL ELSE, YA QUE SI NO RESPETA EL PRECIO MODIFICADO
                    FacturaDeProductos.lst_FacturaLinea.Add(fl)
                ElseIf Not EsSeniaNoDisponible(pfl.vFacturaLineaOrigen, False, 0) Then 'MODIFICADO 2021-08-13
                    FacturaDeProductos.lst_FacturaLinea.Add(fl)
                End If
            End If
            ' Quantities get the same whole-number rounding as warranty lines.
            If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then fl.cantidad = Convert.ToInt32(fl.cantidad)
        Next

        ' Every payment is copied here. Non-account payments keep their importe, less the part
        ' the warranty invoice took. A current-account payment takes what neither the warranty
        ' invoice nor those payments took: a total of 5000 with 1200 on warranty and no other
        ' payment gives 3800, and with recargo 10 that gives 3800 / 1.1 ≈ 3454.55.
        For Each pflp As prefactura_pago In Prefactura.lst_PrefacturaPago
            Dim importe As Decimal = pflp.importe
            If pflp.FormaPago.tipo = "CTA CTE" Then
                ' Each CTA CTE payment gets this same remainder figure. Take a total of 5000 and a
                ' warranty of 1200 paid from CTA CTE 3000, with cash of 2000 untouched by the
                ' warranty. The cash stays 2000 and CTA CTE becomes 5000 - 1200 - 2000 = 1800, so
                ' the product invoice sums to 3800.
                importe = Prefactura.v_Total - FacturaDeGarantias.vTotalFacturaAFecha - lstPagoRestante.Sum(Function(x) x.importe - If(importeUsadoG.ContainsKey(x), importeUsadoG(x), 0D))
            ElseIf importeUsadoG.ContainsKey(pflp) AndAlso importeUsadoG(pflp) <> 0 Then
                importe -= importeUsadoG(pflp)
                If importe = 0 Then Continue For
            End If
            Dim pgp As New pago
            pgp.recargo = pflp.recargo
            ' The surcharge is taken out after the split, since importeUsadoG holds amounts that
            ' still include it.
            If pgp.recargo <> 0 Then
                importe = importe / (1 + (pgp.recargo / 100))
            End If
            pgp.importe = importe
            pgp.forma_pago_id = pflp.forma_pago_id
            pgp.deposito = pflp.deposito
            pgp.anulado = pflp.anulado
            pgp.vuelto = pflp.vuelto
            pgp.Factura = FacturaDeProductos

            FacturaDeProductos.lst_Pago.Add(pgp)

            ' Details are copied as for the warranty invoice, so a card, cheque or vale shared by
            ' both invoices appears on each with its full details.
            If pflp.PrePagoTarjeta.id > 0 Then
                With pgp.PagoTarjeta
                    .cuotas = pflp.PrePagoTarjeta.cuotas
                    .cupon = pflp.PrePagoTarjeta.cupon
                    .lote = pflp.PrePagoTarjeta.lote
                    .fecha = pflp.PrePagoTarjeta.fecha
                    .vencimiento = pflp.PrePagoTarjeta.vencimiento
                    .controlado = pflp.PrePagoTarjeta.controlado
                    .porcentaje_comercio = pflp.PrePagoTarjeta.porcentaje_comercio
                    .porcentaje_banco = pflp.PrePagoTarjeta.porcentaje_banco
                    .porcentaje_tarjeta = pflp.PrePagoTarjeta.porcentaje_tarjeta
                    .tope_cliente = pflp.PrePagoTarjeta.tope_cliente
                    .lote_id = pflp.PrePagoTarjeta.lote_id
                    .tarjeta_cobro_id = pflp.PrePagoTarjeta.tarjeta_cobro_id
                    .tarjeta_banco_id = pflp.PrePagoTarjeta.tarjeta_banco_id
                    .tarjeta_promocion_id = pflp.PrePagoTarjeta.tarjeta_promocion_id
                    .adicionales = pflp.PrePagoTarjeta.adicionales

                    .Pago = pgp
                End With
            End If
            If pflp.PreCheque.id > 0 Then
                With pgp.ChequeMovimiento.Cheque
                    .importe = pflp.PreCheque.importe
                    .banco = pflp.PreCheque.banco
                    .fecha_emision = pflp.PreCheque.fecha_emision
                    .nro_cheque = pflp.PreCheque.nro_cheque
                    .pertenece = pflp.PreCheque.pertenece
                    .vencimiento = pflp.PreCheque.vencimiento
                End With
            End If

            If pflp.PrepagoCtacte.id > 0 Then
                With pgp.PagoCtaCte
                    .cuotas = pflp.PrepagoCtacte.cuotas
                    .vencimiento = pflp.PrepagoCtacte.vencimiento
                    .Pago = pgp
                End With
            End If

            If pflp.PrepagoCuenta.id > 0 Then
                With pgp.PagoCuenta
                    .banco_sucursal_cuenta_id = pflp.PrepagoCuenta.banco_sucursal_cuenta_id
                    .fechahora = pflp.PrepagoCuenta.fechahora
                    .nro_referencia = pflp.PrepagoCuenta.nro_referencia
                    .Pago = pgp
                End With
            End If

            If pflp.PrepagoRetencion.retencion_id > 0 Then
                With pgp.PagoRetencion
                    .fecha = pflp.PrepagoRetencion.fecha
                    .importe_neto = pflp.PrepagoRetencion.importe_neto
                    .importe_retenido = pflp.PrepagoRetencion.importe_retenido
                    .nro_retencion = pflp.PrepagoRetencion.nro_retencion
                    .retencion_id = pflp.PrepagoRetencion.retencion_id
                    .Pago = pgp
                End With
            End If

            If pflp.PrepagoVale.entidad_id > 0 Then
                With pgp.PagoVale
                    .cuotas = pflp.PrepagoVale.cuotas
                    .entidad_id = pflp.PrepagoVale.entidad_id
                    .Pago = pgp
                    For Each pvtpv As prepago_vale_linea In pflp.PrepagoVale.lstPrepagoValeLinea
                        Dim pvlNC As New pago_vale_linea
                        With pvlNC
                            .cobrado = pvtpv.cobrado
                            .cuota = pvtpv.cuota
                            .importe = pvtpv.importe
                            .nro_comprobante = pvtpv.nro_comprobante
                            .vencimiento = pvtpv.vencimiento
                            .pago_vale_id = pflp.PrepagoVale.id
                            pgp.PagoVale.lstPagoValeLinea.Add(pvlNC)
                            .Pago_vale = pgp.PagoVale
                        End With
                    Next
                End With
            End If
        Next
        ' As with the warranty invoice, the due date is read from vPrimerPagoCtaCte only after
        ' every payment is added.
        FacturaDeProductos.vencimiento = FacturaDeProductos.vPrimerPagoCtaCte.vencimiento


        ' The function declares no return type, so this Boolean is returned as Object.
        Return True
    End Function

End Class
