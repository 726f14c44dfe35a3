' Saves the invoice, credit note or debit note being edited on this form. It runs the validations,
' asks for confirmation and copies the form fields into Cls.Factura. It then charges any QR card
' payment and any paypertic payment before opening one database transaction. Inside that
' transaction it persists the document, gets the electronic or fiscal-printer number and marks
' linked prefacturas, budgets and reservations as invoiced. A failure rolls everything back and
' reverses the external payments and delicoins. A success runs the web-sale sync, loyalty points,
' printing, the bills report and the confirmation, then either resets the form or closes it.
Option Compare Text
Imports modEcom
Imports modEntities
Imports modEstilos
Imports modFiscal
Imports modFiscal.wsfev1
Imports modFunciones
Imports modReportes
Imports modServicios
Imports modWebServices
Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' sender and e are handed unchanged to ControlarPagos. Every exit before the confirmation
    ''' dialog leaves Cls.Factura's fields as they were. The one exception is the credit-note path,
    ''' where TratarOrdenesDevueltas runs before its checks.
    ''' </summary>
    Private Sub persistirFactura(sender As Object, e As EventArgs)
        ' The cash-register check applies only when soloPagos is False. intentaGuardar is set only
        ' after this check passes, and it stays True even if a later check aborts.
        If Not soloPagos AndAlso Not ClsVariablesSesion.Instancia.Usuario.CajaValida Then Exit Sub
        intentaGuardar = True
        Dim rExito As Boolean = False
        Dim rFail As Boolean = False
        ' Set only for credit notes whose lines reference remito lines and whose user answers Yes.
        ' It is later passed to both AnularOrdenesEntregaLineas and PersistirNotaCredito.
        Dim consolidarStock As Boolean = False
        If cfg_Configuracion.Param_BLOQUEA_CTACTE_SIN_CUPO AndAlso Not ControlarCupoCtaCte() Then Exit Sub
        If Not ControlarIVA() Then Exit Sub
        If Not ControlarDatosObligatorios() Then Exit Sub
        If Cls.Factura.tipo_factura = "VENTA" Then
            If Not VerificarListasPreciosDadasDeBaja() Then Exit Sub
        End If
        ' TratarOrdenesDevueltas runs unconditionally, before the three checks that can still
        ' abort the save.
        If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
            TratarOrdenesDevueltas()
            If Not VerificarReingresoProductosDadosBaja() Then Exit Sub
            If Not TratarProductosDevueltos() Then Exit Sub
            If Not ValidarDevolucionLineasConEntrega() Then Exit Sub
        End If
        ' The IVA-mismatch warning label works as a blocking flag: while it is visible, nothing is
        ' saved.
        If lblAdvertenciaIVADiferentes.Visible Then Exit Sub
        ' The default button is No, so pressing Enter cancels. Everything below runs only after an
        ' explicit Yes.
        If MessageBox.Show(My.Resources.Resources.CONFIRMACION_GUARDAR, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            If Not Cls.VerificarConfiguracionCuentaContable() Then Exit Sub

            With Cls.Factura
                .fecha = dtpFecha.Value
                .Usuario = cbxVendedor.SelectedItem
                .usuario_id = CType(cbxVendedor.SelectedItem, usuario).id
                ' The number is the point-of-sale text, a hyphen, and txtNroFact passed through
                ' CerosAIzq with width 8. CInt requires txtNroFact to hold numeric text.
                .nro_factura = cbxPtoVta.Text & "-" & CerosAIzq(CInt(txtNroFact.Text), 8, 0, True)
                .vencimiento = dtpVencimiento.Value

                Dim _observacionesFE As String = ""
                ' The contract prefix is used only when some line has a contract with numero > 0.
                ' The grouping, however, takes every line with a non-null contract, one entry per
                ' Contrato_id. Example: contracts 15, 15 and 22 with due date D give "Contrato Nro
                ' 15 22  D " followed by a newline and the user's observation.
                If Cls.Factura.lst_FacturaLinea.Exists(Function(l) l.Contrato IsNot Nothing AndAlso l.Contrato.numero > 0) Then
                    Dim _prefijoNroContrato As String = "Contrato Nro "
                    For Each _grpContrato In Cls.Factura.lst_FacturaLinea.Where(Function(l) l.Contrato IsNot Nothing).GroupBy(Function(g) g.Contrato_id).ToList
                        _prefijoNroContrato = _prefijoNroContrato & _grpContrato.First.Contrato.numero & " "
                    Next
                    Dim vencimientoFormateado As String = FuncUtiles.FormatoStringFechaVtoFactura(.vencimiento, FormatoVtoFactura)
                    _prefijoNroContrato = _prefijoNroContrato & " " & vencimientoFormateado
                    _observacionesFE = _prefijoNroContrato & " " & vbNewLine
                    _observacionesFE = _observacionesFE & txtObservacion.Text
                Else
                    _observacionesFE = txtObservacion.Text
                End If

                .observacion = _observacionesFE

                ' Credit notes get an extra prefix naming the originating document from
                ' Cls.FacturaDeNota. It is placed before any contract prefix.
                If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                    .observacion = .v_Prefijo & " de " & Cls.FacturaDeNota.v_PrefijoTipoNro & " - " & .observacion
                End If

                .tipo = cbxTipo.Text
                .vConsumidorFinal = chkConsumidorFinal.Checked

                .pto_vta_id = cbxPtoVta.SelectedValue
                ' When the combos are hidden, 0 and "" are stored so that a value chosen earlier
                ' is not saved.
                If cbxSucursalCliente.Visible Then
                    .vIdClienteSucAdic = cbxSucursalCliente.SelectedValue
                Else
                    .vIdClienteSucAdic = 0
                End If

                If cbxCondicionVenta.Visible Then
                    .vCondicionVentaAdic = cbxCondicionVenta.Text
                Else
                    .vCondicionVentaAdic = ""
                End If

                .setAdicional("imprimir_observaciones", IIf(chkObservaciones.Checked, 1, 0))

                ' The late-interest amount is copied only when a service with exactly that name
                ' exists. Otherwise vAdicInteresMora keeps whatever value it already had.
                Dim _servicioInteresMora As servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.nombre = "INTERESES POR MORA")
                If _servicioInteresMora IsNot Nothing Then
                    .vAdicInteresMora = _servicioInteresMora.importe
                End If
            End With

            ' The zero-invoice adjustment applied here is undone with QuitarAjusteFacturaCero on
            ' the talonario failure, on ControlarPagos failure and in the rollback branch.
            If Not Cls.AjustarFacturaCero Then Exit Sub

            Try
                ' For non-electronic points of sale, puedeImprimir reports problems by throwing.
                ' The message is shown, the zero adjustment is undone, and the save stops.
                If Not Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then 'si es electronica no pide talonario
                    Cls.iFiscal.puedeImprimir(Cls.Factura)
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Cls.QuitarAjusteFacturaCero()
                Exit Sub
            End Try

            ConvertirAnticiposPrueba()

            If Not ControlarPagos(sender, e) Then
                Cls.QuitarAjusteFacturaCero()
                Exit Sub
            End If

            If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                Cls.VincularLineasFacturaNC()

                ' A False from TratarNCdeFCE stops the save here, before any payment or
                ' transaction work.
                If Not Cls.TratarNCdeFCE Then Exit Sub

                ' NOTA DE CREDITO PARA REMITOS DESPACHOS
                If Cls.Factura.lst_FacturaLinea.Exists(Function(l) l.remito_linea_id > 0) Then
                    If MessageBox.Show("La Factura posee líneas relacionadas a Remitos Directos. ¿Desea anular las líneas del Remito asociado?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        consolidarStock = True
                    End If
                End If
            End If

            ' Only the first payment with a PagoTarjeta is charged through GenerarOrdenPago. The
            ' charge happens before the transaction, so a later failure needs the refund in the
            ' catch block.
            Dim pagoTarjeta As pago = Cls.Factura.lst_Pago.Find(Function(x) x.PagoTarjeta IsNot Nothing)
            Dim respMP As New mercadopago_responseJson

            'NO CONTEMPLO APROBACION AL MOMENTO DE LA GENERACION DE ORDEN
            If Cls.Factura.tipo_factura = "VENTA" AndAlso pagoTarjeta IsNot Nothing Then
                Dim _msjErr As String = ""
                respMP = mp_pago.GenerarOrdenPago(Cls.Factura, pagoTarjeta.vImportePeso, _msjErr)
                ' An error text aborts with a message. Any status other than "approved" aborts
                ' silently. On approval, the account payment gets the session timestamp and the
                ' response Id as its reference.
                If String.IsNullOrWhiteSpace(_msjErr) Then
                    If respMP.Status = "approved" Then
                        pagoTarjeta.PagoCuenta.fechahora = ClsVariablesSesion.Instancia.FechaHora
                        pagoTarjeta.PagoCuenta.nro_referencia = respMP.Id
                    Else
                        ' no logré aprobación inmediatamente
                        Exit Sub
                    End If
                Else
                    Dim _txtError As String = String.Format("Ocurrio un error al intentar generar el pago por QR de Mercado Pago.{0}{1}", vbNewLine, _msjErr)
                    MessageBox.Show(_txtError, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If


            ' pagosPayperticNotificados is filled by RealizarPagoDeFactura. It is reused in the
            ' catch block to return those payments if the transaction fails.
            Dim pagoCtaPaypertic As pago = Cls.Factura.lst_Pago.Find(Function(x) x.PagoCtaPaypertic IsNot Nothing)
            Dim pagosPayperticNotificados As New List(Of paypertic.notificacion_pago)

            If Cls.Factura.tipo_factura = "VENTA" AndAlso pagoCtaPaypertic IsNot Nothing Then
                ' A Proceso built from the already assigned number and date is attached to the
                ' invoice before the paypertic payment is made.
                Cls.Factura.Proceso = New proceso("FACTURA VENTA", Cls.Factura.nro_factura, Cls.Factura.fecha)

                ' When paypertic rejects the payment, an approved QR payment from above is
                ' refunded before stopping.
                If Not paypertic.RealizarPagoDeFactura(Cls.Factura, pagoCtaPaypertic, pagosPayperticNotificados) Then
                    'la api me rechaza el pago del saldo, por ende intento devolver el pago inicial 
                    If Cls.Factura.tipo_factura = "VENTA" AndAlso respMP IsNot Nothing AndAlso respMP.Status IsNot Nothing AndAlso respMP.Status.ToUpper = "approved" Then
                        mp_pago.DevolverPago(respMP)
                    End If
                    Exit Sub
                End If
            End If

            ' The form stays disabled until either the catch block or the dejarPantallaAbierta
            ' path re-enables it. The progress form is closed on both the success and failure
            ' paths.
            Dim fCarga As Form = CargarBarraDeProgreso("Guardando datos. Espere por favor...")
            Me.Enabled = False

            ' These messages are filled through ByRef arguments inside the transaction. The stock
            ' and delicoins messages are shown only after a commit. msgFE is read by the catch
            ' block.
            Dim msgStockError As String = ""
            Dim msgDelicoinsError As String = ""
            Dim msgFE As String = ""

            ' IniciarTrn opens the transaction reached through getConn and gettrn. Every write
            ' until Commit shares it, so one exception undoes all of them.
            Cls.IniciarTrn()
            Try
                With Cls.Factura
                    ' Lotes are persisted inside the transaction. If it rolls back, the catch
                    ' block clears lote ids that point to rows that no longer exist.
                    Cls.PersistirLotesTarjetas()
                    Cls.PersistirLoteFiscal()

                    If .tipo_factura <> "NOTA DE CREDITO" Then
                        ' Every type other than credit note takes this path, including debit
                        ' notes. Or evaluates FacturaSinStock even when the checkbox is checked.
                        Cls.PersistirFacturaVenta(IIf(chkOrdenEntrega.Checked Or FacturaSinStock(), True, False), , msgStockError, reserva:=reservarStock)
                    ElseIf .tipo_factura = "NOTA DE CREDITO" Then
                        ' Delivery-order lines are annulled only when vRealAdic is set. This
                        ' happens before the credit note is persisted, with the same
                        ' consolidarStock choice.
                        If .vRealAdic Then
                            Cls.AnularOrdenesEntregaLineas(consolidarStock)
                        End If
                        Cls.PersistirNotaCredito(msgStockError, msgDelicoinsError, consolidarStock)

                        If Cls.lstProdBajaEnNotaCredito.Any Then
                            Cls.ReActivarProductosDadosBaja(.vNroComprobante)
                        End If

                        'VOLVER A ESTADO ANTERIOR SI CORRESPONDE
                        If Cls.Factura.vRealAdic AndAlso Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.servicio_linea_id = 12) Then
                            Dim _srvSvcs As New ClsServicios
                            Dim _ordenDevueltaId As String = Cls.Factura.getAdicional("orden_devuelta_id")
                            If Not String.IsNullOrWhiteSpace(_ordenDevueltaId) Then
                                Dim _NCestadoDEVOLUCION As List(Of Integer) = _ordenDevueltaId.Split("|").Select(Function(x) CInt(x)).ToList

                                For Each _orden In (From lin As factura_linea In Cls.Factura.lst_FacturaLinea
                                                    Where lin.servicio_linea_id = 12 AndAlso lin.Id_Mig IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(lin.Id_Mig) AndAlso _NCestadoDEVOLUCION.Contains(CInt(lin.Id_Mig))
                                                    Group lin By lin.Orden_entrega_id Into Group
                                                    Select Group.First.Orden_entrega).ToList
                                    _srvSvcs.Orden = _orden
                                    _srvSvcs.VolverEstadoAnterior()
                                Next
                            End If
                        End If

                    End If
                End With

                ' Electronic points of sale get their number from FacturaFiscal. It is written
                ' back with Update in the same transaction. The accounting voucher number is
                ' captured first so the accounting entry can be renumbered if the call changed it.
                If Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                    Dim oFiscal As New ClsFiscal
                    'OBTENGO EL NUMERO
                    If oFiscal.ControlarSiTieneFiscal(Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                        Dim nroCabeceraSeniat As String = Cls.Factura.vNroComprobanteContable
                        Cls.Factura.nro_factura = oFiscal.FacturaFiscal(Cls.Factura)
                        Cls.Factura.Update(Cls.getConn, Cls.gettrn)

                        ' Any non-null Errmensaje fails the whole save. The first observation of
                        ' the first detail response is kept in msgFE so the catch block can pass
                        ' it to controlarMsjErrorFE.
                        If Not oFiscal.oFiscalElectronica.Errmensaje Is Nothing Then
                            If Not oFiscal.oFiscalElectronica._objFECAEResponse Is Nothing AndAlso Not oFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp Is Nothing Then
                                Dim _detResp As FEDetResponse = CType(oFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.FirstOrDefault, FEDetResponse)
                                If _detResp IsNot Nothing AndAlso _detResp.Observaciones IsNot Nothing AndAlso _detResp.Observaciones.Any Then
                                    msgFE = CType(_detResp.Observaciones.First, wsfev1.Obs).Msg
                                End If
                            End If
                            Throw New Exception(oFiscal.oFiscalElectronica.Errmensaje)
                        End If

                        If nroCabeceraSeniat <> Cls.Factura.vNroComprobanteContable Then
                            Cls.ModificaComprobanteAsientoFc(nroCabeceraSeniat)
                        End If
                    Else
                        ' An electronic point of sale without a usable fiscal configuration also
                        ' aborts and rolls back.
                        Throw New Exception(oFiscal.oFiscalElectronica.Errmensaje)
                    End If

                Else
                    ' EPSON_TICKET printers use their own class and skip the generic iFiscal calls
                    ' below.
                    If Cls.Factura.Pto_vta.vEsFiscal AndAlso Cls.Factura.Pto_vta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                        Dim _ep As New ClsFiscalEPSONTICKET(Cls.Factura.Pto_vta)
                        _ep.GenerarDocumentoFiscalCantidad(Cls.Factura)

                    Else
                        If Cls.Factura.Pto_vta.vEsFiscal AndAlso Cls.iFiscal.ControlarSiTieneFiscal(Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                            If Cls.Factura.tipo_factura = "VENTA" Then
                                Cls.iFiscal.FacturaFiscal(Cls.Factura)
                            ElseIf Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                                ' Credit notes pass the type and number of the invoice reached
                                ' through the first line's CredDeb. That first line must therefore
                                ' carry CredDeb.Factura_linea.Factura.
                                Cls.iFiscal.NotaCreditoFiscal(Cls.Factura, Cls.Factura.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.tipo, Cls.Factura.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.nro_factura)
                            ElseIf Cls.Factura.tipo_factura = "NOTA DE DEBITO" Then
                                Cls.iFiscal.NotaDebitoFiscal(Cls.Factura)
                            End If
                        End If
                    End If
                End If

                ' Linked documents are marked inside the same transaction, so a rollback also
                ' undoes these marks. A budget is marked only when it belongs to the same entity
                ' as the invoice.
                If Cls.Prefactura.id > 0 Then
                    Cls.UpdatePrefacturaFacturada()
                End If

                If Cls.Presupuesto.id > 0 AndAlso Cls.Presupuesto.entidad_id = Cls.Factura.entidad_id Then
                    Cls.UpdatePresupuestoFacturado()
                End If

                If Cls.lstPresupuesto.Any Then
                    Cls.UpdateLstPresupuestosFacturados()
                End If

                If Cls.Reserva.id > 0 Then
                    Cls.UpdateReservaFacturado()
                End If

                ' rExito becomes True only after Commit returns. That makes it the only route into
                ' the post-save block.
                Cls.gettrn.Commit()
                rExito = True
            Catch ex As Exception
                ' The rollback comes first. The local state and the external systems are cleaned
                ' up afterward, and then the error is shown.
                Cls.gettrn.Rollback()

                If msgFE <> "" Then
                    Cls.controlarMsjErrorFE(msgFE)
                End If

                'si el lote se genero cuando intento persistir 
                For Each _c As pago In Cls.Factura.lst_Pago
                    If _c.PagoTarjeta IsNot Nothing AndAlso _c.PagoTarjeta.lote_id > 0 Then
                        Dim _lote As New lote
                        _lote.FillBylote(_c.PagoTarjeta.lote_id, Cls.getConn)
                        If _lote.id = 0 Then
                            _c.PagoTarjeta.lote_id = 0
                            _c.PagoTarjeta.Lote_.id = 0
                        End If
                    End If
                Next
                Cls.QuitarAjusteFacturaCero()

                If cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
                    Dim _msjError As String = ""
                    ' Delicoins are reversed only when vDelicoinsActualizadosAdic is 1. A failed
                    ' reversal is reported but does not stop the cleanup.
                    If Cls.Factura.vDelicoinsActualizadosAdic = 1 Then
                        Cls.actualizarDelicoinsSimpleCommerce(Cls.Factura, _msjError, reversa:=True)
                        If Not String.IsNullOrWhiteSpace(_msjError) Then
                            MessageBox.Show("No se pudo volver atrás los delicoins al sistema de Venta Web." & vbNewLine & _msjError)
                        End If
                    End If
                End If

                'REINTEGRO EL IMPORTE ABONADO POR MERCADO PAGO POR EL COMPROBANTE SI EXISTE DOC
                If Cls.Factura.tipo_factura = "VENTA" AndAlso respMP IsNot Nothing AndAlso respMP.Status IsNot Nothing AndAlso respMP.Status.ToUpper = "approved".ToUpper Then
                    'Mediante este class hacemos reembolso total
                    mp_pago.DevolverPago(respMP)
                End If
                'REINTEGRO SI CORRESPONDE LOS PAGOS REALIZADOS POR PAYPERTIC ANTERIORMENTE
                paypertic.RealizarDevolucionPagoFactura(Cls.Factura, pagosPayperticNotificados)

                Me.Enabled = True
                CerrarBarraDeProgreso(fCarga)
                ' The generic error text and the exception message are shown together. The form is
                ' already re-enabled, so the user can correct the problem and save again.
                MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End Try

            CerrarBarraDeProgreso(fCarga)

            If rExito Then
                Me.Cursor = Cursors.WaitCursor

                ' ProcesarVenta runs after the commit, so any failure here cannot undo the saved
                ' document.
                ClsAltaEcom.ProcesarVenta(Cls.Factura)

                Me.Cursor = Cursors.Default

                If Not String.IsNullOrWhiteSpace(msgStockError) Then
                    MessageBox.Show("El stock se actualizó en el sistema, pero no se pudo subir al sistema de Venta Web." & vbNewLine & msgStockError)
                End If

                If Not String.IsNullOrWhiteSpace(msgDelicoinsError) Then
                    MessageBox.Show("No se pudo actualizar los delicoins al sistema de Venta Web." & vbNewLine & msgDelicoinsError)
                End If

                ' Points are added for sales using ClientResponse.Email and removed for credit
                ' notes using Cliente.v_FirstMail. Both require a positive ClientResponse.Id and a
                ' nonzero total. For example, reservation 45 gives the reference "Reserva Nro.: 45
                ' | " followed by v_PrefijoTipoNro.
                If cfg_Configuracion.Param_USA_TIENDA_DE_PUNTOS AndAlso apiTiendaDePuntos.ClientResponse.Id > 0 AndAlso Cls.Factura.v_TotalFactura <> 0 Then
                    If Cls.Factura.tipo_factura = "VENTA" Then
                        Dim tipoNroComprobante As String = Cls.Factura.v_PrefijoTipoNro
                        Dim txtReferencia = ""
                        Dim txtCliente = $"Suc.: {Cls.Factura.Sucursal.nombre}"
                        If Cls.Reserva.id > 0 Then
                            txtReferencia = $"Reserva Nro.: {Cls.Reserva.nro_reserva} | {tipoNroComprobante}"
                        Else
                            txtReferencia = $"{tipoNroComprobante}"
                        End If
                        Dim msjErr As String = ""
                        apiTiendaDePuntos.SumarPuntos(Cls.Factura.v_TotalFactura, apiTiendaDePuntos.ClientResponse.Email, tipoNroComprobante, txtReferencia, txtCliente, msjErr)
                        If Not String.IsNullOrWhiteSpace(msjErr) Then
                            MessageBox.Show($"Ocurrió un error al intentar sumar puntos a la cuenta de TIENDA DE PUNTOS del cliente.{vbNewLine}{msjErr}", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If

                    ElseIf Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                        Dim tipoNroComprobante As String = Cls.Factura.v_PrefijoTipoNro
                        Dim txtReferencia = ""
                        If Cls.Reserva.id > 0 Then
                            txtReferencia = $"Reserva Nro.: {Cls.Reserva.nro_reserva} | {tipoNroComprobante}"
                        Else
                            txtReferencia = $"{tipoNroComprobante}"
                        End If
                        Dim txtCliente = $"Suc.: {Cls.Factura.Sucursal.nombre}"
                        Dim msjErr As String = ""
                        apiTiendaDePuntos.QuitarPuntos(Cls.Factura.v_TotalFactura, Cls.Factura.Cliente.v_FirstMail, tipoNroComprobante, txtReferencia, txtCliente, msjErr)
                        If Not String.IsNullOrWhiteSpace(msjErr) Then
                            MessageBox.Show($"Ocurrió un error al intentar quitar puntos en la cuenta de TIENDA DE PUNTOS del cliente.{vbNewLine}{msjErr}", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    End If
                End If

                ' The normal print happens only when the point of sale has no fiscal printer. The
                ' second call, with different flags, runs only when mail sending is enabled, a
                ' template exists and imprimirComprobante is set.
                If Not Cls.Factura.Pto_vta.vEsImpresoraFiscal AndAlso imprimirComprobante Then Cls.ImprimirReporteComprobanteVenta(False, False, True, False, False, True, "", True)

                If Cls.Factura.Pto_vta.vEnviaMailAdic AndAlso existePlantillaMail Then
                    If imprimirComprobante Then Cls.ImprimirReporteComprobanteVenta(True, True, False, True, False, True, "", True)
                End If

                Dim rptCI As New FrmConsultaReports()
                Dim resBilCI As New List(Of billete)
                ' Bills are collected only from payments that are neither card nor echeq. The
                ' report opens non-modally alongside the confirmation.
                For Each cred In Cls.Factura.lst_Pago.Where(Function(c) c.v_lst_Billete.Count > 0 AndAlso c.PagoTarjeta Is Nothing AndAlso c.PagoEcheq Is Nothing).ToList
                    resBilCI.AddRange(cred.v_lst_Billete)
                Next

                If resBilCI.Count > 0 Then
                    Dim rptbill As New modReportes.rptBilletes(ClsVariablesSesion.Instancia)
                    rptbill.CargarDatos(resBilCI, Cls.Factura)

                    rptCI.ReportViewer1.Report = rptbill
                    rptCI.ReportViewer1.RefreshReport()
                    rptCI.Show()
                End If

                frmMje = New modFunciones.FrmConfirmar(My.Resources.Resources.EXITO_GUARDAR, Cls.Factura.nro_factura, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, False)
                frmMje.TopMost = True
                ClsEstilo.AplicarEstilo(frmMje, ClsVariablesSesion.Instancia)

                ' The contract prompt appears only when the setting is on and some payment is on
                ' the current account.
                If cfg_Configuracion.Param_USA_CONTRATO_CTA_CTE AndAlso Cls.Factura.lst_Pago.Exists(Function(x) x.PagoCuenta IsNot Nothing) AndAlso
                MessageBox.Show("¿Desea imprimir el contrato de crédito?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                    Cls.ImprimirContrato("CONTRATO TALRIRIO CONFORT", Cls.Factura)
                End If

                ' With dejarPantallaAbierta, the confirmation is non-modal and closed by tmrMje,
                ' and the form is reset for a new sale. Otherwise the modal confirmation is
                ' followed by closing with DialogResult.OK.
                If Me.dejarPantallaAbierta Then
                    Me.tmrMje.Start()
                    frmMje.Show()

                    ReiniciarOperacionVenta()
                    Me.Enabled = True
                    Exit Sub
                End If

                frmMje.ShowDialog()
                DialogResult = DialogResult.OK
                Close()
            Else
                ' The zero-invoice adjustment is removed when the post-commit block is not
                ' entered.
                Cls.QuitarAjusteFacturaCero()
            End If
        End If
    End Sub

End Class
