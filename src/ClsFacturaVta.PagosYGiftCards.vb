' Saves a sales invoice's payments and makes the follow-up writes when a saved invoice is edited,
' all through the class's shared connection and transaction (getConn/gettrn). PersistirPagos
' inserts each payment that is not deleted, then the detail rows its payment form needs, plus cash
' notes and bank account rows, and logs any card coupon calculation messages. It ends by calling
' PersistirGiftCardsEmitidas, which fills the list that MostrarGiftCardsEmitidas later shows and
' clears. The other methods rewrite invoice lines, the header, accounting voucher numbers,
' delivery orders and the fiscal lot line, logging field differences against the stored copy.
' Option Compare Text makes = and <> between strings case-insensitive here.
Option Compare Text

Imports modEntities
Imports modServicios
Imports MySql.Data.MySqlClient
Imports modFunciones
Imports modTesoreria
Imports modFiscal
Imports Newtonsoft.Json
Imports modEcom

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "FA Vta"
    ''' <summary>
    ''' Almacena las gift cards emitidas
    ''' </summary>
    ''' <remarks></remarks>
    Dim _lstGiftCardsEmitidas As New List(Of gift_card)

#End Region

#Region "Factura de Venta-Save"

    ''' <summary>
    ''' Each payment is inserted before anything else so that it has an id. The branch on the
    ''' upper-cased payment form type then links detail rows to that id. A missing or underfunded
    ''' gift card throws and leaves the method; card cost problems are only logged.
    ''' </summary>
    Public Sub PersistirPagos()
        ' One timestamp is taken once, so every movement written by this save shares the same
        ' fechahora.
        Dim dtFechaPago As Date = FechaHora
        Dim Fac As modEntities.factura = Factura
        Dim errores As String = ""
        Dim ClsTar As New modTarjeta.ClsCalculos(modEntities.ClsVariablesSesion.Instancia)
        For Each PagoNew As pago In Fac.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D") 'es igual a N o U
            ' The invoice must already be inserted, because its id and proceso_id are copied onto
            ' each payment before the payment's insert.
            PagoNew.factura_id = Fac.id
            PagoNew.proceso_id = Fac.proceso_id
            PagoNew.Insert(getConn, gettrn)

            If PagoNew.Forma_pago.tipo.ToUpper = "TARJETA" Then

                ' Card payment: the coupon takes the invoice date and the new payment id. Its due
                ' date is copied from FechadeCobro before the coupon is inserted.
                PagoNew.PagoTarjeta.fecha = Fac.fecha
                PagoNew.PagoTarjeta.pago_id = PagoNew.id

                PagoNew.PagoTarjeta.vencimiento = PagoNew.PagoTarjeta.FechadeCobro
                PagoNew.PagoTarjeta.pago_tarjeta_id = PagoNew.PagoTarjeta.Pago_Tarjeta.id
                PagoNew.PagoTarjeta.Insert(getConn, gettrn)
                ' The posnet is remembered only when the coupon's lot names one, that is, when the
                ' id is above zero.
                If PagoNew.PagoTarjeta.Lote_.posnet_id > 0 Then ModTesoreria.ClsPago.GuardarUltimoPosnet(PagoNew.PagoTarjeta.Lote_.posnet_id)
                ' A movement row ties the new coupon to the session branch, the user and the
                ' invoice's cash operation as an INGRESO.
                Dim movcomp As New movimiento_comprobante

                movcomp.fechahora = dtFechaPago
                movcomp.pago_tarjeta_id = PagoNew.PagoTarjeta.id
                movcomp.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                movcomp.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                movcomp.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                movcomp.proceso_id = PagoNew.proceso_id
                movcomp.caja_operacion_id = Fac.Proceso.caja_operacion_id
                movcomp.Insert(getConn, gettrn)

                ' Any exception from the coupon cost calculation or the expense inserts is caught,
                ' its message is added to errores, and saving the payments goes on. Returned
                ' calculation messages also build up in errores.
                Try
                    Dim resp = ClsTar.CalcularGastosCupon(PagoNew.PagoTarjeta)
                    For Each ClsTGC As tarjeta_cupon_gastos In PagoNew.PagoTarjeta.lst_TarjetaCuponGastos
                        ' A cost row whose perception has no id yet (0) gets that perception
                        ' inserted first. The returned id is stored so that the cost row points to
                        ' it.
                        If ClsTGC.tarjeta_percepcion_id = 0 Then
                            ClsTGC.tarjeta_percepcion_id = ClsTGC.Tarjeta_Percepcion.Insert(getConn, gettrn)

                        End If
                        ClsTGC.Insert(getConn, gettrn)
                    Next

                    If resp.Trim <> "" Then errores &= resp & vbCrLf
                Catch ex As Exception
                    errores &= ex.Message & vbCrLf
                End Try

            ElseIf PagoNew.Forma_pago.tipo.ToUpper.Contains("CHEQUE") Then
                ' The cheque is inserted first, and its returned id links the cheque movement. A credit note
                ' gives back the sale's cheque that it carries: an outgoing movement of that same cheque.
                Dim devuelveCheque = Fac.tipo_factura = "NOTA DE CREDITO" AndAlso PagoNew.ChequeMovimiento.cheque_id > 0
                If Not devuelveCheque Then PagoNew.ChequeMovimiento.cheque_id = PagoNew.ChequeMovimiento.Cheque.Insert(getConn, gettrn)
                PagoNew.ChequeMovimiento.pago_id = PagoNew.id
                PagoNew.ChequeMovimiento.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                PagoNew.ChequeMovimiento.movimiento_estado_id = If(devuelveCheque, modEntities.movimiento_estado.getIdEstado("EGRESO", "EGRESO"), modEntities.movimiento_estado.getIdEstado("INGRESO", "INGRESO"))
                PagoNew.ChequeMovimiento.fechahora = dtFechaPago
                PagoNew.ChequeMovimiento.caja_operacion_id = Fac.Proceso.caja_operacion_id
                PagoNew.ChequeMovimiento.Insert(getConn, gettrn)
            ElseIf PagoNew.Forma_pago.tipo.ToUpper = "CTA CTE" Then
                PagoNew.PagoCtaCte.pago_id = PagoNew.id
                PagoNew.PagoCtaCte.Insert(getConn, gettrn)
            ElseIf PagoNew.Forma_pago.tipo.ToUpper = "VALE" Then
                PagoNew.PagoVale.pago_id = PagoNew.id
                PagoNew.PagoVale.Insert(getConn, gettrn)
                For Each pv As pago_vale_linea In PagoNew.PagoVale.lstPagoValeLinea
                    pv.pago_vale_id = PagoNew.PagoVale.id
                    pv.Insert(getConn, gettrn)
                Next
                Dim movcomp As New movimiento_comprobante
                movcomp.fechahora = dtFechaPago
                movcomp.pago_vale_id = PagoNew.PagoVale.id
                movcomp.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                movcomp.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                movcomp.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                movcomp.proceso_id = PagoNew.proceso_id
                movcomp.caja_operacion_id = Fac.Proceso.caja_operacion_id
                movcomp.Insert(getConn, gettrn)

            ElseIf PagoNew.Forma_pago.tipo.ToUpper = "GIFT CARD" Then
                Dim tarjeta = PagoNew.PagoGiftCard.GiftCard
                ' A missing card, or one with id 0, means the code did not resolve. Throwing here
                ' stops the rest of the method, so later payments and gift card issuing are not
                ' reached.
                If tarjeta Is Nothing OrElse tarjeta.id = 0 Then Throw New Exception("No se encontró la gift card del pago. Verifique el código e intente nuevamente.")

                ' Consumir runs inside the same transaction. The error message treats a False
                ' result as a balance that no longer covers importe, for example a card with 500
                ' left being charged 800.
                If Not tarjeta.Consumir(PagoNew.importe, PagoNew.proceso_id, PagoNew.id, dtFechaPago, getConn, gettrn) Then
                    Throw New Exception(String.Format("La gift card {0} ya no tiene saldo suficiente para cubrir {1}.", tarjeta.codigo, String.Format("{0:C2}", PagoNew.importe)) & vbNewLine &
                                        "Es posible que se haya usado en otra caja. Vuelva a consultarla e intente nuevamente.")
                End If

                PagoNew.PagoGiftCard.pago_id = PagoNew.id
                ' The gift card id is taken from the resolved card object, not from any value
                ' already on the payment row.
                PagoNew.PagoGiftCard.gift_card_id = tarjeta.id
                PagoNew.PagoGiftCard.Insert(getConn, gettrn)

            ElseIf PagoNew.Forma_pago.tipo.ToUpper = "RETENCION" Then
                PagoNew.PagoRetencion.pago_id = PagoNew.id
                PagoNew.PagoRetencion.Insert(getConn, gettrn)

                'pagos digitales MP, Prex
            ElseIf PagoNew.Forma_pago.tipo.ToUpper = "CUENTA DIGITAL" OrElse PagoNew.Forma_pago.tipo.ToUpper = "PAGOTIC" Then
                PagoNew.PagoDigital.pago_id = PagoNew.id
                PagoNew.PagoDigital.Insert(getConn, gettrn)
            End If

            ' This runs for every payment type. Each cash note is inserted or updated, then a
            ' billete movement is written: EGRESO when the payment is change (vuelto) and INGRESO
            ' otherwise.
            For Each B As billete In PagoNew.v_lst_Billete
                B.InsertUpdate(getConn, gettrn)
                Dim BM = New billete_movimiento
                If PagoNew.vuelto Then
                    BM.tipo = "EGRESO"
                Else
                    BM.tipo = "INGRESO"
                End If

                BM.proceso_id = Fac.proceso_id
                BM.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                BM.billete_id = B.id
                BM.Insert(getConn, gettrn)
            Next
            ' Si hay cuenta bancaria asociada, registro el pago en cuenta
            If PagoNew.PagoCuenta.banco_sucursal_cuenta_id > 0 _
                OrElse PagoNew.Forma_pago.tipo.ToUpper = "TRANSFERENCIA CRUZADA" _
                OrElse PagoNew.Forma_pago.tipo.ToUpper = "MERCADOPAGO QR" Then
                PagoNew.PagoCuenta.pago_id = PagoNew.id
                PagoNew.PagoCuenta.Insert(getConn, gettrn)
                ' This type can reach this point only through a bank account id above zero, since
                ' it is not one of the two types named in the condition above.
                If PagoNew.Forma_pago.tipo.ToUpper = "TRANSFERENCIA A RENDIR" Then
                    Dim movcomp As New movimiento_comprobante
                    movcomp.fechahora = dtFechaPago
                    movcomp.pago_cuenta_id = PagoNew.PagoCuenta.id
                    movcomp.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                    movcomp.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                    movcomp.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("INGRESO", "INGRESO")
                    movcomp.proceso_id = PagoNew.proceso_id
                    movcomp.caja_operacion_id = Fac.Proceso.caja_operacion_id
                    movcomp.Insert(getConn, gettrn)
                End If

                If PagoNew.Forma_pago.tipo.ToUpper = "TRANSFERENCIA CRUZADA" Then
                    ' orden_pago_id is reset to 0 before the supplier payment order is generated
                    ' from this payment and the class's Factura.
                    PagoNew.PagoCuenta.orden_pago_id = 0
                    GenerarOrdenPagoProveedor(PagoNew, Factura)
                End If
            End If
        Next

        ' This applies only to points of sale that use the electronic invoicing web service. The
        ' invoice is updated only when the stored request was rewritten, and this update uses the
        ' session's connection and transaction.
        If Factura.Pto_vta.v_FEWebService Then
            If ActualizarFechaVtoPagoFE() Then
                Factura.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
            End If
        End If

        'Guardo Error de Calculo de Cupón Tarjeta
        If errores.Trim <> "" Then
            ' The log text opens with a header line carrying the invoice number and a blank line.
            ' Then come the collected messages, one per line, and the log also carries the invoice
            ' id.
            errores = "** Errores de Cálculos de Cupones - Factura Nro " & Fac.nro_factura & " **" & vbCrLf & vbCrLf & errores
            Dim lErr As New modEntities.log("ERROR CALCULO CUPON TARJETA", "factura", errores)
            lErr.setAdicional("id", Fac.id)
            lErr.Insert(getConn, gettrn)
        End If

        ' This only drops the local reference; the class's Factura is untouched.
        Fac = Nothing

        'gift cards emitidas
        PersistirGiftCardsEmitidas()
    End Sub

    Public Property lstGiftCardsEmitidas() As List(Of gift_card)
        Get
            Return _lstGiftCardsEmitidas
        End Get
        Set(ByVal value As List(Of gift_card))
            _lstGiftCardsEmitidas = value
        End Set
    End Property

    ''' <summary>
    ''' Issues gift cards for the sale lines that use the configured issuing service. It exits
    ''' without issuing when the feature is off, the invoice is not a VENTA, or no issuing service
    ''' is set.
    ''' </summary>
    Public Sub PersistirGiftCardsEmitidas()
        ' The list is emptied first so only cards from this save are shown.
        lstGiftCardsEmitidas.Clear()

        If Not ClsGiftCard.Activo Then Exit Sub
        If Factura Is Nothing OrElse Factura.tipo_factura <> "VENTA" Then Exit Sub

        'sin servicio de emisión
        Dim servEmision As servicio = ClsGiftCard.ServicioEmision
        If servEmision Is Nothing OrElse servEmision.id = 0 Then Exit Sub

        For Each det In Factura.lst_FacturaLinea
            ' Unsaved lines (id 0) are skipped because each issued card is tied to its line id.
            If det.servicio_id <> servEmision.id OrElse det.id = 0 Then Continue For

            ' The quantity is floored, with a minimum of one: 2.7 issues 2 cards and 0.5 issues 1.
            Dim cantEmitir = Convert.ToInt32(Math.Floor(det.cantidad))
            If cantEmitir < 1 Then cantEmitir = 1

            ' Starting after the count already issued for the line keeps a repeated save from
            ' issuing twice. With 3 wanted and 1 already issued, i runs from 2 to 3 and issues 2;
            ' with 3 already issued, the loop does not run.
            For i = gift_card.CantidadEmitidasPorLinea(det.id, getConn, getTrn) + 1 To cantEmitir
                lstGiftCardsEmitidas.Add(gift_card.Emitir(det.precio, det.id, Factura.proceso_id, ClsVariablesSesion.Instancia.FechaHora, getConn, getTrn))
            Next
        Next
    End Sub

    ''' <summary>
    ''' The dialog opens only when cards were issued. The list is cleared afterwards, so a second
    ''' call shows nothing.
    ''' </summary>
    Public Sub MostrarGiftCardsEmitidas()
        If lstGiftCardsEmitidas IsNot Nothing AndAlso lstGiftCardsEmitidas.Any Then
            Dim dlg = New DlgGiftCardEmitida(lstGiftCardsEmitidas, Factura)
            dlg.ShowDialog()

            lstGiftCardsEmitidas.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Actualiza la fecha de vencimiento del pago en el request FE. De omitirse, 
    ''' ARCA/AFIP toma como vencimiento la fecha del comprobante (error 10231)
    ''' </summary>
    ''' <returns>True/False, si es True debe hacerse un Update del comprobante</returns>
    Public Function ActualizarFechaVtoPagoFE() As Boolean
        Dim factElec = New modFiscal.factura_electronica(Factura)

        'no tiene sentido actualizar requests vacíos o ptos vta en FexRG1415
        If String.IsNullOrWhiteSpace(factElec.Factura.fe_request) OrElse Not factElec.fe_TieneFchVtoPago Then Return False

        ' A current-account due date, when present, wins over the invoice's vencimiento. The
        ' string is converted with CType, so it must parse as a date.
        If Not String.IsNullOrWhiteSpace(Factura.vVencimientoCtaCte) Then
            factElec.SetFechaVtoPago(CType(Factura.vVencimientoCtaCte, Date))
            ' The changed request object is serialized back into fe_request. The True result tells
            ' the caller to update the invoice so the new request is stored.
            Factura.fe_request = JsonConvert.SerializeObject(factElec.FECAERequest)
            Return True

        ElseIf factElec.fe_FchVtoPago.ToShortDateString <> Factura.vencimiento.ToShortDateString Then
            factElec.SetFechaVtoPago(Factura.vencimiento)
            Factura.fe_request = JsonConvert.SerializeObject(factElec.FECAERequest)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Calls ClsCobranzas.GenerarOrdenPagoProveedor with no receipt (rec stays Nothing). Inside
    ''' this method, the Factura parameter shadows the class property.
    ''' </summary>
    Public Sub GenerarOrdenPagoProveedor(ByRef PagoCliente As pago, ByRef Factura As factura)
        Dim Cob = New ClsCobranzas
        Dim rec As recibo = Nothing
        Cob.GenerarOrdenPagoProveedor(PagoCliente, Factura, rec)
    End Sub

#End Region

    ''' <summary>
    ''' Stamps the invoice's usuario_id onto every movimiento and movimiento_cantidad of the invoice
    ''' and updates each one.
    ''' </summary>
    Public Sub ActualizarMovimientosFactura()
        For Each m As movimiento In Factura.lst_movimiento
            m.usuario_id = Factura.usuario_id
            m.Update(getConn, gettrn)
        Next
        For Each mC As movimiento_cantidad In Factura.lst_Movimiento_cantidad
            mC.usuario_id = Factura.usuario_id
            mC.Update(getConn, gettrn)
        Next
    End Sub

    ''' <summary>
    ''' A clone of the line is used only to find its journal entry through isLDfactLinea. When an
    ''' entry is found, the journal account and the line's service change together. When none is
    ''' found, nothing changes, not even the line.
    ''' </summary>
    Public Sub CambiarConceptoFactura(ByVal fl As factura_linea, ByVal Serv As servicio)
        With fl.Clone
            Dim LDOriginal As libro_diario = fl.Factura.Proceso.lst_libro_diario.Find(AddressOf .isLDfactLinea)
            'modifico la linea porque cambio el articulo y puede ser que cambie la
            'cuenta, entonces en el comprobante debo tener la misma cuenta que en la factura
            If LDOriginal IsNot Nothing Then
                LDOriginal.cuenta_id = Serv.cuenta_id
                LDOriginal.Update(getConn, gettrn)
                fl.servicio_id = Serv.id
                fl.Servicio = Serv
                fl.Update(getConn, gettrn)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Loads the stored line and compares it with the edited one, then logs the differences
    ''' together with the invoice number and line description. The log is written only when
    ''' differences exist, but the update runs in either case.
    ''' </summary>
    Public Sub PersistirFacturaLinea(ByVal fl As modEntities.factura_linea)
        'traigo los datos de la línea encabezado como estaban guardados
        Dim flOriginal As New modEntities.factura_linea
        flOriginal.FillByfactura_linea(fl.id, getConn)
        Dim D As New modFunciones.ClsDiffObject(flOriginal, fl)
        If D.lstDiferencias.Count > 0 Then
            Dim _diferencias As String = "Modificación de línea de factura Nro " & flOriginal.Factura.nro_factura & " - " & flOriginal.descripcion & ": " & D.vDiferenciasEnLinea
            Dim l As New modEntities.log("MODIFICACION LINEA FACTURA", "factura_linea", _diferencias)
            l.setAdicional("factura_linea_id", fl.id)
            l.Insert(getConn, gettrn)
        End If
        fl.Update(getConn, gettrn)
    End Sub

    Public Sub PersistirCambiosLineas()
        For Each fl As modEntities.factura_linea In Factura.lst_FacturaLinea
            ' Only lines marked U are written, and under Option Compare Text a lowercase u also
            ' matches. ReAsiento then runs even when no line changed.
            If fl.EstadoFila = "U" Then
                PersistirFacturaLinea(fl)
            End If
        Next
        Me.ReAsiento()
    End Sub

    Public Sub PersistirEncabFactura()
        Dim FacOriginal As New factura
        FacOriginal.FillByfactura(Factura.id, getConn)

        'solo asentaré las diferencias en las cabeceras, no en las cuentas
        Dim D As New modFunciones.ClsDiffObject(FacOriginal, Factura)

        ' Unlike the line edits, the header log is inserted even when the comparison finds no
        ' differences. The log is written before the invoice update.
        Dim l As New modEntities.log("MODIFICACION FACTURA VENTA", "factura", D.vDiferenciasEnLinea)
        l.setAdicional("id", Factura.id)
        l.Insert(getConn, gettrn)

        Factura.Update(getConn, gettrn)
    End Sub

    Public Sub ModificaComprobanteAsientoFc(ComprobanteContableAnterior As String)
        ' Keeps the process's comprobante equal to the invoice number, updating it only when the
        ' two differ.
        If Factura.Proceso.comprobante <> Factura.nro_factura Then
            Factura.Proceso.comprobante = Factura.nro_factura
            Factura.Proceso.Update(getConn, gettrn)
        End If

        Dim ComprobanteContableActual As String = Factura.vNroComprobanteContable
        Dim lstLd As New List(Of modEntities.libro_diario)
        Dim lstComp As New List(Of String)
        lstComp.Add(ComprobanteContableAnterior)
        ' Fetches the journal entries that carry the previous voucher number for this invoice's
        ' entity. Any entry that does not already show the current number from
        ' vNroComprobanteContable is moved onto it.
        lstLd = modEntities.libro_diario.FillListByComprobantes(lstComp, getConn, Factura.entidad_id, 0, Nothing)
        For Each Ld As modEntities.libro_diario In lstLd
            If Ld.comprobante <> ComprobanteContableActual Then
                Ld.comprobante = ComprobanteContableActual
                Ld.Update(getConn, gettrn)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works like the overload above, but on the invoice passed in instead of the class's Factura,
    ''' including its process and entity.
    ''' </summary>
    Public Sub ModificaComprobanteAsientoFc(ComprobanteContableAnterior As String, Fac As factura)
        If Fac.Proceso.comprobante <> Fac.nro_factura Then
            Fac.Proceso.comprobante = Fac.nro_factura
            Fac.Proceso.Update(getConn, gettrn)
        End If

        Dim ComprobanteContableActual As String = Fac.vNroComprobanteContable
        Dim lstLd As New List(Of modEntities.libro_diario)
        Dim lstComp As New List(Of String)
        lstComp.Add(ComprobanteContableAnterior)
        lstLd = modEntities.libro_diario.FillListByComprobantes(lstComp, getConn, Fac.entidad_id, 0, Nothing)
        For Each Ld As modEntities.libro_diario In lstLd
            If Ld.comprobante <> ComprobanteContableActual Then
                Ld.comprobante = ComprobanteContableActual
                Ld.Update(getConn, gettrn)
            End If
        Next
    End Sub
    Public Sub ModificarComprobanteOrdenEntrega(ComprobanteAnterior As String, oe As orden_entrega)
        ' When the stored number equals ComprobanteAnterior, it is replaced with the current
        ' invoice number.
        If oe.nro_factura = ComprobanteAnterior Then
            oe.nro_factura = Factura.nro_factura
            oe.Update(getConn, gettrn)
        End If
    End Sub
    Public Sub ModificaFiscalLote(FicalLote As modEntities.fiscal_lote_linea)
        With Factura
            ' Applies the invoice's pending fiscal lot line change by its EstadoFila: N inserts, D
            ' deletes and U updates. Any other state writes nothing.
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
