' Saves a sales invoice's payments and the records that depend on them, then issues any gift cards
' the invoice sold, all through the connection and transaction from getConn and gettrn.
' PersistirPagos inserts each non-deleted payment first, so its id can be stamped on the
' type-specific child rows, cash-drawer movements and bill counts. Once every payment is saved it
' refreshes the e-invoice request's payment due date, logs coupon cost errors and calls
' PersistirGiftCardsEmitidas. MostrarGiftCardsEmitidas later shows and empties the same list. The
' remaining methods re-save edited lines and headers with a diff log, rename accounting vouchers,
' and apply a fiscal lot line's row state. Option Compare Text makes every = and <> string
' comparison here case-insensitive.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Telerik.WinControls.UI
Imports modTesoreria


Partial Public Class ClsFacturaVta
    Inherits ClsMain

    Public Sub PersistirPagos()
        ' The timestamp is captured once, so every movement written by this call carries the same
        ' date and time.
        Dim vFechaHoy As Date = ClsMain.FechaHora

        With Factura
            Dim errorCupones As String = ""
            ' A single calculator is shared by all card payments in the loop.
            Dim calculos As New modTarjeta.ClsCalculos(ClsVariablesSesion.Instancia)

            ' Rows marked "D" (or "d", given text comparison) are skipped; all other rows are
            ' inserted, whatever their state.
            For Each pago In .lst_Pago.FindAll(Function(x) x.EstadoFila <> "D")

                pago.factura_id = .id
                pago.proceso_id = .proceso_id
                ' The payment must be inserted first, because every child row below copies the
                ' pago.id this produces.
                pago.Insert(getConn, gettrn)

                If pago.Forma_pago.tipo.ToUpper = "TARJETA" Then

                    pago.PagoTarjeta.fecha = .fecha
                    pago.PagoTarjeta.pago_id = pago.id
                    pago.PagoTarjeta.vencimiento = pago.PagoTarjeta.FechadeCobro
                    ' The payment's own card foreign key is taken from the nested Pago_Tarjeta
                    ' object, not from a separate field.
                    pago.PagoTarjeta.pago_tarjeta_id = pago.PagoTarjeta.Pago_Tarjeta.id

                    pago.PagoTarjeta.Insert(getConn, gettrn)

                    ' The last used POS terminal is remembered only when the batch names one, so a
                    ' zero id never replaces it.
                    If pago.PagoTarjeta.Lote_.posnet_id > 0 Then
                        ClsPago.GuardarUltimoPosnet(pago.PagoTarjeta.Lote_.posnet_id)
                    End If

                    Dim mtc As movimiento_comprobante
                    mtc = New movimiento_comprobante
                    mtc.fechahora = vFechaHoy
                    mtc.pago_tarjeta_id = pago.PagoTarjeta.id
                    mtc.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    mtc.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    mtc.movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                    mtc.proceso_id = pago.proceso_id
                    mtc.caja_operacion_id = Factura.Proceso.caja_operacion_id
                    mtc.Insert(getConn, gettrn)

                    ' Any exception while computing or inserting coupon costs is swallowed, so the
                    ' payment is still saved without those rows. Text that the calculator returns
                    ' is gathered into errorCupones and logged after the loop.
                    Try
                        Dim errores As String = calculos.CalcularGastosCupon(pago.PagoTarjeta)
                        For Each pc In pago.PagoTarjeta.lst_TarjetaCuponGastos
                            If pc.tarjeta_percepcion_id = 0 Then
                                ' A cost row whose perception has no id yet gets one first; the id
                                ' returned by Insert is stored before the cost row is written.
                                pc.tarjeta_percepcion_id = pc.Tarjeta_Percepcion.Insert(getConn, gettrn)
                            End If
                            pc.Insert(getConn, gettrn)
                        Next
                        If errores.Trim <> "" Then
                            errorCupones &= errores & vbNewLine
                        End If
                    Catch ex As Exception
                        'sin calculos de cupones
                    End Try
                ElseIf pago.Forma_pago.tipo.ToUpper.Contains("CHEQUE") Then

                    ' The cheque itself is inserted here, and the id it returns links the cheque
                    ' movement to it.
                    pago.ChequeMovimiento.cheque_id = pago.ChequeMovimiento.Cheque.Insert(getConn, gettrn)
                    pago.ChequeMovimiento.pago_id = pago.id
                    pago.ChequeMovimiento.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    pago.ChequeMovimiento.movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                    pago.ChequeMovimiento.fechahora = vFechaHoy
                    pago.ChequeMovimiento.caja_operacion_id = Factura.Proceso.caja_operacion_id
                    pago.ChequeMovimiento.Insert(getConn, gettrn)

                ElseIf pago.Forma_pago.tipo.ToUpper = "CTA CTE" Then
                    pago.PagoCtaCte.pago_id = pago.id
                    pago.PagoCtaCte.Insert(getConn, gettrn)

                ElseIf pago.Forma_pago.tipo.ToUpper = "VALE" Then

                    pago.PagoVale.pago_id = pago.id

                    pago.PagoVale.Insert(getConn, gettrn)

                    ' Voucher lines can only be linked after the voucher insert has given
                    ' PagoVale.id a value.
                    For Each lin In pago.PagoVale.lstPagoValeLinea
                        lin.pago_vale_id = pago.PagoVale.id
                        lin.Insert(getConn, gettrn)
                    Next

                    Dim mtc As New movimiento_comprobante
                    mtc.fechahora = vFechaHoy
                    mtc.pago_vale_id = pago.PagoVale.id
                    mtc.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    mtc.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    mtc.movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                    mtc.proceso_id = pago.proceso_id
                    mtc.caja_operacion_id = Factura.Proceso.caja_operacion_id
                    mtc.Insert(getConn, gettrn)
                ElseIf pago.Forma_pago.tipo.ToUpper = "GIFT CARD" Then
                    Dim gc As gift_card = pago.PagoGiftCard.GiftCard
                    ' A missing or unsaved card raises an exception, which leaves this method at
                    ' once, so later payments and gift-card emission are not reached.
                    If gc Is Nothing OrElse gc.id = 0 Then
                        Throw New Exception("No se encontró la gift card del pago. Verifique el código e intente nuevamente.")
                    End If
                    ' Consumir returns False when the balance no longer covers the amount. For
                    ' example, a 1000 balance against a 1500 payment throws. C2 formats the amount
                    ' as currency in the current culture with two decimals.
                    If Not gc.Consumir(pago.importe, pago.proceso_id, pago.id, vFechaHoy, getConn, gettrn) Then
                        Throw New Exception($"La gift card {gc.codigo} ya no tiene saldo suficiente para cubrir {String.Format("{0:C2}", pago.importe)}." & vbCrLf & "Es posible que se haya usado en otra caja. Vuelva a consultarla e intente nuevamente.")
                    End If
                    pago.PagoGiftCard.pago_id = pago.id
                    pago.PagoGiftCard.gift_card_id = gc.id
                    pago.PagoGiftCard.Insert(getConn, gettrn)
                ElseIf pago.Forma_pago.tipo.ToUpper = "RETENCION" Then

                    pago.PagoRetencion.pago_id = pago.id
                    pago.PagoRetencion.Insert(getConn, gettrn)
                ElseIf pago.Forma_pago.tipo.ToUpper = "CUENTA DIGITAL" OrElse pago.Forma_pago.tipo.ToUpper = "PAGOTIC" Then


                    pago.PagoDigital.pago_id = pago.id
                    pago.PagoDigital.Insert(getConn, gettrn)

                End If

                ' Each counted bill is inserted or updated, then recorded as a movement: EGRESO
                ' when the payment is change handed back, otherwise INGRESO.
                For Each b As billete In pago.v_lst_Billete
                    b.InsertUpdate(getConn, gettrn)
                    Dim bh As billete_movimiento = New billete_movimiento()

                    If pago.vuelto Then
                        bh.tipo = "EGRESO"
                    Else
                        bh.tipo = "INGRESO"
                    End If

                    bh.proceso_id = .proceso_id
                    bh.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                    bh.billete_id = b.id
                    bh.Insert(getConn, gettrn)
                Next

                ' An account record is saved when a bank account is set or the type is cross
                ' transfer or QR. The TRANSFERENCIA A RENDIR branch below is therefore reached
                ' only when a bank account id is set.
                If pago.PagoCuenta.banco_sucursal_cuenta_id > 0 OrElse pago.Forma_pago.tipo.ToUpper = "TRANSFERENCIA CRUZADA" OrElse pago.Forma_pago.tipo.ToUpper = "MERCADOPAGO QR" Then
                    pago.PagoCuenta.pago_id = pago.id
                    pago.PagoCuenta.Insert(getConn, gettrn)
                    If pago.Forma_pago.tipo.ToUpper = "TRANSFERENCIA A RENDIR" Then
                        Dim omc1 As New movimiento_comprobante
                        omc1.fechahora = vFechaHoy
                        omc1.pago_cuenta_id = pago.PagoCuenta.id
                        omc1.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                        omc1.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                        omc1.movimiento_estado_id = movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                        omc1.proceso_id = pago.proceso_id
                        omc1.caja_operacion_id = Factura.Proceso.caja_operacion_id
                        omc1.Insert(getConn, gettrn)
                    End If
                    If pago.Forma_pago.tipo.ToUpper = "TRANSFERENCIA CRUZADA" Then
                        ' The order id is reset to zero just before the supplier payment order is
                        ' generated.
                        pago.PagoCuenta.orden_pago_id = 0
                        GenerarOrdenPagoProveedor(pago, Factura)
                    End If
                End If

            Next
            ' The due date is refreshed only for points of sale flagged for the e-invoice web
            ' service, and the invoice is saved only when ActualizarFechaVtoPagoFE reports a
            ' change.
            If Factura.Pto_vta.v_FEWebService Then
                If ActualizarFechaVtoPagoFE() Then
                    'Usa conn del objeto en vez de getConn para que la factura responda al cambio efectuado en ActualizarFechaVtoPagoFE
                    Factura.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If
            End If
            If Not errorCupones.Trim = "" Then
                ' A heading with the invoice number and a blank line goes before the collected
                ' errors, and the log is tied to the invoice id.
                errorCupones = "** Errores de Cálculos de Cupones - Factura Nro " & .nro_factura & " **" & Chr(13) + Chr(10) + Chr(13) + Chr(10) + errorCupones
                Dim logCupones As New log("ERROR CALCULO CUPONES", "factura", errorCupones)
                logCupones.setAdicional("id", .id)
                logCupones.Insert(getConn, gettrn)
            End If

        End With
        ' Gift cards are issued only after every payment has been saved.
        PersistirGiftCardsEmitidas()
    End Sub

    ''' <summary>
    ''' Holds the cards issued by the last PersistirGiftCardsEmitidas call until
    ''' MostrarGiftCardsEmitidas shows and clears them.
    ''' </summary>
    Public Property lstGiftCardsEmitidas As List(Of gift_card)
        Get
            Return _lstGiftCardsEmitidas
        End Get
        Set(value As List(Of gift_card))
            _lstGiftCardsEmitidas = value
        End Set
    End Property

    Public Sub PersistirGiftCardsEmitidas()
        ' The list is emptied before any guard, so a skipped emission also leaves no cards from an
        ' earlier run.
        lstGiftCardsEmitidas.Clear()

        If Not ClsGiftCard.Activo Then Exit Sub

        ' Cards are issued only for invoices whose type is VENTA, and only when the gift card
        ' feature is active and an emission service is configured.
        If Factura Is Nothing OrElse Factura.tipo_factura <> "VENTA" Then Exit Sub

        Dim srvEmision As servicio = ClsGiftCard.ServicioEmision
        If srvEmision Is Nothing OrElse srvEmision.id = 0 Then Exit Sub

        For Each fl As factura_linea In Factura.lst_FacturaLinea
            ' Only saved lines (id other than 0) that sell the emission service count.
            If fl.servicio_id <> srvEmision.id OrElse fl.id = 0 Then Continue For

            ' Fractional quantities round down, and anything below 1 becomes 1: 2.7 gives 2, while
            ' 0.5 or -3 give 1.
            Dim cantidad As Integer = Convert.ToInt32(Math.Floor(fl.cantidad))
            If cantidad < 1 Then cantidad = 1

            Dim yaEmitidas As Integer = gift_card.CantidadEmitidasPorLinea(fl.id, getConn, gettrn)
            ' Emission resumes after the cards already issued for the line, so running it again
            ' adds no duplicates. With 1 issued and a quantity of 3, cards 2 and 3 are created;
            ' with 3 already issued, the loop does not run.
            For i As Integer = yaEmitidas + 1 To cantidad
                ' Each card is worth the line's unit price, not the line total.
                lstGiftCardsEmitidas.Add(gift_card.Emitir(fl.precio, fl.id, Factura.proceso_id, ClsVariablesSesion.Instancia.FechaHora, getConn, gettrn))
            Next
        Next
    End Sub
    Public Sub MostrarGiftCardsEmitidas()
        If lstGiftCardsEmitidas Is Nothing OrElse Not lstGiftCardsEmitidas.Any Then Exit Sub
        Dim dlg As New DlgGiftCardEmitida(lstGiftCardsEmitidas, Factura)
        dlg.ShowDialog()
        ' Clearing after the dialog keeps the same cards from being shown twice.
        lstGiftCardsEmitidas.Clear()
    End Sub
    ''' <summary>
    ''' Returns True only when it rewrote Factura.fe_request with a new payment due date. An empty
    ''' request, or a request without that date, returns False.
    ''' </summary>
    Public Function ActualizarFechaVtoPagoFE() As Boolean
        Dim fe As New modFiscal.factura_electronica(Factura)
        If String.IsNullOrWhiteSpace(fe.Factura.fe_request) Then Return False
        If fe.fe_TieneFchVtoPago Then
            If Not String.IsNullOrWhiteSpace(Factura.vVencimientoCtaCte) Then
                ' A current-account due date takes precedence and is parsed with CDate, which
                ' follows the current culture and throws on text it cannot parse.
                fe.SetFechaVtoPago(CDate(Factura.vVencimientoCtaCte))
                Factura.fe_request = Newtonsoft.Json.JsonConvert.SerializeObject(fe.FECAERequest)
                Return True
            ElseIf fe.fe_FchVtoPago.ToShortDateString <> Factura.vencimiento.ToShortDateString Then
                fe.SetFechaVtoPago(Factura.vencimiento)
                Factura.fe_request = Newtonsoft.Json.JsonConvert.SerializeObject(fe.FECAERequest)
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Passes the work to ClsCobranzas with Nothing as the third argument. The Factura parameter
    ''' hides the class member of the same name.
    ''' </summary>
    Public Sub GenerarOrdenPagoProveedor(ByRef PagoCliente As pago, ByRef Factura As factura)
        Dim ClsCob As New ClsCobranzas
        ClsCob.GenerarOrdenPagoProveedor(PagoCliente, Factura, Nothing)
    End Sub

    Public Sub ActualizarMovimientosFactura()
        ' Every stock movement and quantity movement is stamped with the invoice's user and saved
        ' again.
        For Each mov In Factura.lst_movimiento
            mov.usuario_id = Factura.usuario_id
            mov.Update(getConn, gettrn)
        Next
        For Each mc In Factura.lst_Movimiento_cantidad
            mc.usuario_id = Factura.usuario_id
            mc.Update(getConn, gettrn)
        Next
    End Sub

    Public Sub CambiarConceptoFactura(ByVal fl As factura_linea, ByVal Serv As servicio)
        Dim cloneFL As factura_linea = fl.Clone
        ' Finds the first one-sided journal entry whose debit or credit equals the line amount.
        ' For example, a line of 1500 matches debe 1500 with haber 0. If two entries share that
        ' amount, the first one found is used.
        Dim lDiario As libro_diario = fl.Factura.Proceso.lst_libro_diario.Find(Function(x) (x.debe = cloneFL.importe AndAlso Math.Abs(x.haber) = 0D) OrElse (x.haber = cloneFL.importe AndAlso Math.Abs(x.debe) = 0D))
        ' When no entry matches, neither the journal nor the line is changed.
        If lDiario IsNot Nothing Then
            lDiario.cuenta_id = Serv.cuenta_id
            lDiario.Update(getConn, gettrn)
            fl.servicio_id = Serv.id
            fl.Servicio = Serv
            fl.Update(getConn, gettrn)
        End If
    End Sub
    Public Sub PersistirFacturaLinea(ByVal fl As factura_linea)
        Dim flBef As New factura_linea
        ' Loads the stored copy of the line, so the diff compares the database state with the
        ' edited object.
        flBef.FillByfactura_linea(fl.id, getConn)
        Dim diff As New ClsDiffObject(flBef, fl)

        ' A log is written only when fields differ, but the line is saved either way.
        If diff.lstDiferencias.Count > 0 Then
            Dim str As String = "Modificación de línea de factura Nro " & flBef.Factura.nro_factura & " - " & flBef.descripcion & ": " & diff.vDiferenciasEnLinea
            Dim log As New log("MODIFICACION LINEA FACTURA", "factura_linea", str)
            log.setAdicional("factura_linea_id", fl.id)
            log.Insert(getConn, gettrn)
        End If
        fl.Update(getConn, gettrn)
    End Sub
    Public Sub PersistirCambiosLineas()
        For Each fl As factura_linea In Factura.lst_FacturaLinea
            If fl.EstadoFila = "U" Then
                PersistirFacturaLinea(fl)
            End If
        Next
        ' ReAsiento runs once, after all changed lines are saved.
        ReAsiento()
    End Sub
    Public Sub PersistirEncabFactura()
        Dim facBef As New factura
        facBef.FillByfactura(Factura.id, getConn)
        Dim diff As New ClsDiffObject(facBef, Factura)

        ' The header log is written even when the diff finds no differences.
        Dim log As New log("MODIFICACION FACTURA VENTA", "factura", diff.vDiferenciasEnLinea)
        log.setAdicional("id", Factura.id)
        log.Insert(getConn, gettrn)
        Factura.Update(getConn, gettrn)

    End Sub

    Public Sub ModificaComprobanteAsientoFc(ByVal ComprobanteContableAnterior As String)
        ' Makes the process voucher match the invoice number before the journal entries are
        ' renamed.
        If Factura.Proceso.comprobante <> Factura.nro_factura Then
            Factura.Proceso.comprobante = Factura.nro_factura
            Factura.Proceso.Update(getConn, gettrn)
        End If
        Dim vComprobante As String = Factura.vNroComprobanteContable
        Dim lstLDAnterior As New List(Of libro_diario)
        Dim lstComprobatesAnteriores As New List(Of String)
        lstComprobatesAnteriores.Add(ComprobanteContableAnterior)
        ' Finds the entity's journal entries booked under the old accounting voucher and moves
        ' each one that differs onto the invoice's current voucher number.
        lstLDAnterior = libro_diario.FillListByComprobantes(lstComprobatesAnteriores, getConn, Factura.entidad_id, 0, Nothing)
        For Each lD As libro_diario In lstLDAnterior
            If lD.comprobante <> vComprobante Then
                lD.comprobante = vComprobante
                lD.Update(getConn, gettrn)

            End If
        Next
    End Sub
    ''' <summary>
    ''' Works like the overload above, but on the invoice passed in rather than on the class's
    ''' Factura.
    ''' </summary>
    Public Sub ModificaComprobanteAsientoFc(ByVal ComprobanteContableAnterior As String, ByVal Fac As factura)
        If Fac.Proceso.comprobante <> Fac.nro_factura Then
            Fac.Proceso.comprobante = Fac.nro_factura
            Fac.Proceso.Update(getConn, gettrn)
        End If
        Dim vComprobante As String = Fac.vNroComprobanteContable
        Dim lstLDAnterior As New List(Of libro_diario)
        Dim lstComprobatesAnteriores As New List(Of String)
        lstComprobatesAnteriores.Add(ComprobanteContableAnterior)

        lstLDAnterior = libro_diario.FillListByComprobantes(lstComprobatesAnteriores, getConn, Fac.entidad_id, 0, Nothing)
        For Each lD As libro_diario In lstLDAnterior
            If lD.comprobante <> vComprobante Then
                lD.comprobante = vComprobante
                lD.Update(getConn, gettrn)

            End If
        Next
    End Sub

    Public Sub ModificarComprobanteOrdenEntrega(ByVal ComprobanteAnterior As String, ByVal oe As orden_entrega)
        ' The delivery order is renumbered only if it still carries the old invoice number.
        If oe.nro_factura = ComprobanteAnterior Then
            oe.nro_factura = Factura.nro_factura
            oe.Update(getConn, gettrn)
        End If
    End Sub

    Public Sub ModificaFiscalLote(ByVal FicalLote As fiscal_lote_linea)

        With Factura
            ' Acts on Factura.FiscalLoteLinea according to its row state: N inserts, D deletes, U
            ' updates, and any other state writes nothing.
            If .FiscalLoteLinea.EstadoFila = "N" Then
                .FiscalLoteLinea.Insert(getConn, gettrn)
            ElseIf .FiscalLoteLinea.EstadoFila = "D" Then
                .FiscalLoteLinea.Delete(getConn, gettrn)
            ElseIf .FiscalLoteLinea.EstadoFila = "U" Then
                .FiscalLoteLinea.Update(getConn, gettrn)
            End If
        End With
    End Sub

End Class
