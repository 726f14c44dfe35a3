' Saves the sale, debit note or credit note edited on this form once the operator confirms it.
' Validation and confirmation come first. The screen's values are then copied into Cls.Factura, a
' zero-total adjustment is applied, the fiscal printer is checked and payments are settled, with
' Mercado Pago QR and PagoTIC charges taken before any database write. Card lots, the fiscal lot,
' the document, its fiscal number and the linked pre-invoice, quotes and reservation are written
' in one transaction, committed only at the end; an exception rolls it back and reverses gateway
' charges. Option Compare Text makes string "=" and "<>" here case-insensitive, so Status.ToUpper
' = "approved" still matches "APPROVED".
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modWebServices
Imports modServicios
Imports modEstilos

Partial Public Class FrmFacturaExistencia
    Inherits Form

    ''' <summary>
    ''' Event-handler signature; sender and e are passed unchanged to ControlarPagos further down.
    ''' </summary>
    Private Sub persistirFactura(sender As Object, e As EventArgs)
        ' An invalid cash register blocks saving, except when the form is in payments-only mode
        ' (soloPagos).
        If Not soloPagos AndAlso Not ClsVariablesSesion.Instancia.Usuario.CajaValida Then Exit Sub
        ' Set before any validation, so it stays True even when a later check stops the save.
        intentaGuardar = True
        ' Becomes True only right after the commit; it selects the success path at the end.
        Dim bFacturaOK As Boolean = False
        ' Set to True only for a credit note whose lines come from a direct delivery note that is
        ' not annulled, and only if the user agrees. It is then passed to
        ' AnularOrdenesEntregaLineas and PersistirNotaCredito.
        Dim bVincularLineaNotaRemito As Boolean = False
        'VALIDAMOS QUE NO SUPERE EL LIMITE DE CREDITO SI SE DESEA BLOQUEAR
        If cfg_Configuracion.Param_BLOQUEA_CTACTE_SIN_CUPO Then
            ' Runs only when the configuration blocks current accounts without available credit; a
            ' False result ends the save.
            If Not ControlarCupoCtaCte() Then
                Exit Sub
            End If
        End If
        'END VALIDAMOS QUE NO SUPERE EL LIMITE DE CREDITO SI SE DESEA BLOQUEAR

        If Not ControlarIVA() Then Exit Sub
        ' Each check returns False to abort, and the first failing one ends the save, so the
        ' checks after it never run.
        If Not ControlarDatosObligatorios() Then Exit Sub
        If Not ControlarFormasPagoCargadas() Then Exit Sub
        ' Price lists that were taken out of use are checked for sales only.
        If Cls.Factura.tipo_factura = "VENTA" Then If Not VerificarListasPreciosDadasDeBaja() Then Exit Sub
        If Cls.Factura.tipo_factura <> "NOTA DE CREDITO" Then
            ' Deleted rows (EstadoFila Borrado) and lines without a product (producto_id 0) are
            ' skipped. The first product refused by ValidarVentaEscritorio stops the save.
            For Each lin As factura_linea In Cls.Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> TablaDB.ClsEntidadAbstract.EstadoFilaEnum.Borrado AndAlso x.producto_id > 0)
                If Not producto.ValidarVentaEscritorio(lin.Producto) Then
                    Exit Sub
                End If
            Next
        End If
        ' TratarOrdenesDevueltas returns nothing and always runs for credit notes; the three calls
        ' after it can each abort.
        If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
            TratarOrdenesDevueltas()

            If Not VerificarReingresoProductosDadosBaja() Then Exit Sub
            If Not TratarProductosDevueltos() Then Exit Sub
            If Not ValidarDevolucionLineasConEntrega() Then Exit Sub
        End If

        ' A visible warning about differing VAT rates blocks saving without any further message.
        If lblAdvertenciaIVADiferentes.Visible Then Exit Sub
        ' Button2 (No) is the default, so pressing Enter cancels the save.
        If MessageBox.Show(My.Resources.Resources.CONFIRMACION_GUARDAR, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then Exit Sub
        If Not Cls.VerificarConfiguracionCuentaContable() Then Exit Sub
        ' From here on Cls.Factura carries the screen's values, which the persistence calls below
        ' read.
        With Cls.Factura
            .fecha = Me.dtpFecha.Value
            .Usuario = CType(cbxVendedor.SelectedItem, usuario)
            .usuario_id = CType(cbxVendedor.SelectedItem, entidad).id
            ' Point-of-sale text, a dash and the txtNroFact number passed through CerosAIzq with
            ' width 8. CInt throws if the box holds non-numeric text.
            .nro_factura = cbxPtoVta.Text & "-" & FuncUtiles.CerosAIzq(CInt(txtNroFact.Text), 8)
            .vencimiento = Me.dtpVencimiento.Value
            Dim vObs As String = ""
            ' When any line belongs to a contract, the observation starts with the contract
            ' numbers and the formatted due date, then a line break and the user's text.
            If Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.contrato_id > 0) Then
                Dim vCadenaContratos As String = "Contrato Nro "
                ' One number per distinct contrato_id, taken from the first line of each group.
                For Each lin In Cls.Factura.lst_FacturaLinea.GroupBy(Function(l) l.contrato_id).ToList
                    vCadenaContratos &= lin.First.Contrato.numero & " "
                Next
                Dim vFechaFormateada As String = FuncUtiles.FormatoStringFechaVtoFactura(.vencimiento, FormatoVtoFactura)
                vCadenaContratos &= " " & vFechaFormateada
                ' Example: contracts 15 and 20 give "Contrato Nro 15 20  " followed by the date, a
                ' space, a line break and the observation text.
                vObs = vCadenaContratos & " " & vbNewLine
                vObs &= txtObservacion.Text
            Else
                vObs = txtObservacion.Text
            End If

            .observacion = vObs

            ' Credit notes get a further prefix, so the text reads "<note prefix> de <origin
            ' prefix-type-number> - <observation>".
            If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                .observacion = .v_Prefijo & " de " & Cls.FacturaDeNota.v_PrefijoTipoNro & " - " & .observacion
            End If

            .tipo = cbxTipo.Text
            .vConsumidorFinal = Me.chkConsumidorFinal.Checked
            .pto_vta_id = cbxPtoVta.SelectedValue
            ' The Pto_vta object is assigned only when the selected item really is a pto_vta;
            ' otherwise only pto_vta_id is set.
            If TypeOf Me.cbxPtoVta.SelectedItem Is pto_vta Then
                .Pto_vta = cbxPtoVta.SelectedItem
            End If

            ' When the combo is hidden, Nothing (or "" for the sales condition below) is stored,
            ' so a value left in a hidden combo is not saved.
            If cbxSucursalCliente.Visible Then
                .vIdClienteSucAdic = Me.cbxSucursalCliente.SelectedValue
            Else
                .vIdClienteSucAdic = Nothing
            End If

            If Me.cbxCondicionVenta.Visible Then
                .vCondicionVentaAdic = Me.cbxCondicionVenta.Text
            Else
                .vCondicionVentaAdic = ""
            End If

            ' Stored as 1 or 0 in the document's additional data.
            .setAdicional("imprimir_observaciones", IIf(chkObservaciones.Checked, 1, 0))

            ' Takes the first service whose tipo contains "INTERES MORA". If there is none,
            ' vAdicInteresMora keeps its earlier value.
            Dim vServicioInteres As servicio = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.tipo.Contains("INTERES MORA"))
            If vServicioInteres IsNot Nothing Then
                .vAdicInteresMora = vServicioInteres.importe
            End If
        End With

        ' Every later failure path before the commit calls QuitarAjusteFacturaCero to undo this
        ' adjustment.
        If Not Cls.AjustarFacturaCero() Then Return
        Try
            ' Points of sale with additional TIPO_FACTURA "E" skip the printer check. Otherwise an
            ' exception from puedeImprimir shows its message and cancels the save.
            If Not Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then Cls.iFiscal.puedeImprimir(Cls.Factura)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Cls.QuitarAjusteFacturaCero()
            Return
        End Try

        ' Runs before ControlarPagos, which then checks the payments.
        ConvertirAnticiposPrueba()

        Dim pagosOk As Boolean = ControlarPagos(sender, e)

        If Not pagosOk Then
            Cls.QuitarAjusteFacturaCero()
            Return
        End If

        ' A credit note's lines are linked to the lines of the original document. A False result
        ' from TratarNCdeFCE ends the save.
        If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
            Cls.VincularLineasFacturaNC()

            Dim vTratamientoOK As Boolean = Cls.TratarNCdeFCE()
            If Not vTratamientoOK Then Exit Sub

            ' Asks only when some line points to a direct delivery-note line that is not annulled;
            ' the default answer is No.
            If Cls.Factura.lst_FacturaLinea.Exists(Function(l) l.vRemitoLineaIdAdic > 0 AndAlso Not l.vRemitoDirectoLineaAdic.vEstaAnulada) Then
                If MessageBox.Show("La Factura posee líneas relacionadas a Remitos Directos. ¿Desea anular las líneas del Remito asociado?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                    bVincularLineaNotaRemito = True
                End If
            End If
        End If

        'controlo pago con cuenta de mercado pago
        'pregunto si en los pagos viene pedido el mercadopago
        Dim pagoMercadoPago As pago = Cls.Factura.lst_Pago.Find(Function(x) x.Forma_pago.tipo = "MERCADOPAGO QR")

        'declaro modelo de respuestaJSON de MP para crear la orden desde la factura
        Dim mpPagoResponseJson As New mercadopago_responseJson
        'end controlo pago con cuenta de mercado pago

        'agregado para integrar el pago tic
        Dim pagoTCuenta As pago = Cls.Factura.lst_Pago.Find(Function(x) x.Forma_pago.tipo = "PAGOTIC")
        ''controlo si se tiene q realizar el pago por pagotic
        Dim notificacionPagoList As List(Of modWebServices.paypertic.notificacion_pago) = New List(Of modWebServices.paypertic.notificacion_pago)
        ''End controlo si se tiene q realizar el pago por pagotic
        If Cls.Factura.tipo_factura = "VENTA" AndAlso pagoMercadoPago IsNot Nothing Then
            ' Receives the gateway error text; an empty value means the order call returned a
            ' response.
            Dim vErrorMP As String = ""

            ' Charges the QR amount in pesos before anything is written, so every later failure
            ' must refund it.
            mpPagoResponseJson = mp_pago.GenerarOrdenPago(Cls.Factura, pagoMercadoPago.vImportePeso, vErrorMP)

            If String.IsNullOrWhiteSpace(vErrorMP) Then
                ' Any status other than approved ends the save without a message.
                If mpPagoResponseJson.Status <> "approved" Then Return

                ' An approved charge stamps the account payment with the session date-time and the
                ' gateway's payment id as reference.
                pagoMercadoPago.PagoCuenta.fechahora = ClsVariablesSesion.Instancia.FechaHora
                pagoMercadoPago.PagoCuenta.nro_referencia = mpPagoResponseJson.Id
            Else
                MessageBox.Show($"Ocurrio un error al intentar generar el pago por QR de Mercado Pago.{Chr(13) + Chr(10)}{vErrorMP}", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
        ''comienzo Realizar pago tic 
        If Cls.Factura.tipo_factura = "VENTA" AndAlso pagoTCuenta IsNot Nothing Then

            'agrego proceso 
            Cls.Factura.Proceso = New proceso("FACTURA VENTA", Cls.Factura.nro_factura, Cls.Factura.fecha, "")
            ' The PagoTIC charge fills notificacionPagoList, which the catch block later uses to
            ' reverse it. If the charge fails, an approved QR charge is refunded before leaving.
            If Not modWebServices.paypertic.RealizarPagoDeFactura(Cls.Factura, pagoTCuenta, notificacionPagoList) Then
                'devuelvo el pago de mercadopago
                If Cls.Factura.tipo_factura = "VENTA" AndAlso mpPagoResponseJson IsNot Nothing AndAlso mpPagoResponseJson.Status IsNot Nothing AndAlso mpPagoResponseJson.Status.ToUpper = "approved" Then
                    ' If the refund fails, the user is told to reverse the payment by hand in
                    ' Mercado Pago.
                    Try
                        modWebServices.mp_pago.DevolverPago(mpPagoResponseJson, "no se pudo procesar el pago con Pagotic")
                    Catch ex As Exception
                        MessageBox.Show("Ocurrió un error al intentar devolver el pago por QR de Mercado Pago. Verifique y realice la devolución manualmente desde Mercado Pago." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                End If
                Exit Sub
            End If

        End If
        ' The progress bar and the disabled form are restored both in the catch block and after
        ' success.
        Dim FrmBarraProgreso As Form = FuncUtiles.CargarBarraDeProgreso("Guardando datos. Espere por favor...")
        Me.Enabled = False
        Dim mensajeErr As String = ""
        Dim msjErrFC = ""
        Dim msjErrorFiscal As String = ""
        ' Opens the transaction that every write below uses through Cls.getConn and Cls.gettrn.
        Cls.IniciarTrn()

        Try
            With Cls.Factura
                'MODIFICAR FACTURA, CONTROLAR PF, PRESUP , RESERVAS 
                Cls.PersistirLotesTarjetas()
                ' The screen has no lot list: on a fiscal printer the sale joins the open lot that
                ' follows the printer's last Z closing, the one the customer invoice proposes.
                If .Pto_vta.vEsImpresoraFiscal Then Cls.FiscalLote = .Pto_vta.PtoVtaFiscal.LotesAbiertos.Find(Function(l) l.nro_lote = Cls.iFiscal.getUltimoCierreZ + 1)
                ' Writes the fiscal lot chosen just above, inside the same transaction.
                Cls.PersistirLoteFiscal()

                If .tipo_factura <> "NOTA DE CREDITO" Then
                    ' Covers every document type except credit notes. The first argument is True
                    ' when the delivery-order box is ticked or FacturaSinStock returns True; Or
                    ' evaluates both sides. A failed stock upload to web sales comes back in
                    ' mensajeErr and is shown only after the commit.
                    Cls.PersistirFacturaVenta(IIf(chkOrdenEntrega.Checked Or FacturaSinStock(), True, False), False, mensajeErr, False, reservarStock)
                ElseIf .tipo_factura = "NOTA DE CREDITO" Then
                    ' Delivery-order lines are annulled before the note is written, only for
                    ' documents flagged vRealAdic.
                    If .vRealAdic Then Cls.AnularOrdenesEntregaLineas(bVincularLineaNotaRemito)
                    Cls.PersistirNotaCredito(mensajeErr, msjErrorFiscal, bVincularLineaNotaRemito)
                    ' Products that were taken out of use and returned on this note are
                    ' reactivated, with the note's voucher number as reference.
                    If Cls.lstProdBajaEnNotaCredito.Any Then
                        Cls.ReActivarProductosDadosBaja(.vNroComprobante)
                    End If
                    If Cls.Factura.vRealAdic Then
                        ' Only for real notes that have order lines with no service (orden_id > 0,
                        ' servicio_id 0).
                        If cls.Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 And x.servicio_id = 0) Then
                            Dim serv As New modServicios.ClsServicios
                            Dim ordenesStr = cls.Factura.getAdicional("orden_devuelta_id")
                            If Not String.IsNullOrWhiteSpace(ordenesStr) Then
                                ' The additional value holds ids separated by "|"; for example
                                ' "12|15" becomes [12, 15]. A piece that is not numeric makes CInt
                                ' throw, which rolls everything back.
                                Dim lstOrdenID = ordenesStr.Split("|").Select(Function(x) CInt(x.Trim)).ToList
                                ' Each returned order appears once, taken from its first matching
                                ' line, and goes back to its previous state.
                                For Each ord In (From l In cls.Factura.lst_FacturaLinea Where lstOrdenID.Contains(l.orden_id) Group By l.orden_id Into Group Select Group.First.Orden).ToList
                                    serv.Orden = ord
                                    serv.VolverEstadoAnterior("")
                                Next
                            End If
                        End If
                    End If
                End If
            End With

            'persisto el doc fiscal
            If Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                Dim ifiscal As New modFiscal.ClsFiscal
                ' A point of sale without a fiscal setup throws with Errmensaje, which rolls back
                ' the transaction.
                If ifiscal.ControlarSiTieneFiscal(Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                    ' Keeps the previous voucher number so a change made by the authorization can
                    ' be detected.
                    Dim nroCompOld As String = Cls.Factura.vNroComprobanteContable
                    ' The number returned by the electronic authorization is written to the row
                    ' inside the same transaction.
                    Cls.Factura.nro_factura = ifiscal.FacturaFiscal(Cls.Factura)
                    Cls.Factura.Update(Cls.getConn, Cls.gettrn)

                    ' A non-Nothing Errmensaje means the document was rejected. The first
                    ' observation message is kept for controlarMsjErrorFE in the catch block, and
                    ' the exception rolls back.
                    If ifiscal.oFiscalElectronica.Errmensaje IsNot Nothing Then
                        If ifiscal.oFiscalElectronica._objFECAEResponse IsNot Nothing _
                            AndAlso ifiscal.oFiscalElectronica._objFECAEResponse.FeDetResp IsNot Nothing _
                            AndAlso ifiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.Any _
                            AndAlso ifiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.First.Observaciones IsNot Nothing _
                            AndAlso ifiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.First().Observaciones.Any Then

                            msjErrFC = ifiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.First.Observaciones.First.Msg
                        End If

                        Throw New Exception(ifiscal.oFiscalElectronica.Errmensaje)
                    Else
                        ' When the authorized number differs, the accounting entry is updated,
                        ' keyed by the old number.
                        If nroCompOld <> Cls.Factura.vNroComprobanteContable Then
                            Cls.ModificaComprobanteAsientoFc(nroCompOld)
                        End If
                    End If
                Else
                    Throw New Exception(ifiscal.oFiscalElectronica.Errmensaje)
                End If
            ElseIf Cls.Factura.Pto_vta.vEsFiscal AndAlso Cls.Factura.Pto_vta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                ' EPSON_TICKET printers take a separate path that does not depend on the document
                ' type.
                Dim ifiscalEPSONTICKET As New modFiscal.ClsFiscalEPSONTICKET(Cls.Factura.Pto_vta)
                ifiscalEPSONTICKET.GenerarDocumentoFiscalCantidad(Cls.Factura)
            ElseIf Cls.Factura.Pto_vta.vEsFiscal AndAlso Cls.iFiscal.ControlarSiTieneFiscal(Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                If Cls.Factura.tipo_factura = "VENTA" Then
                    Cls.iFiscal.FacturaFiscal(Cls.Factura)
                ElseIf Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                    ' The original invoice's type and number are read from the first line's
                    ' CredDeb link.
                    Cls.iFiscal.NotaCreditoFiscal(Cls.Factura, Cls.Factura.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.tipo, Cls.Factura.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.nro_factura)
                ElseIf Cls.Factura.tipo_factura = "NOTA DE DEBITO" Then
                    Cls.iFiscal.NotaDebitoFiscal(Cls.Factura)
                End If
            End If

            If Cls.Prefactura.id > 0 Then
                Cls.UpdatePrefacturaFacturada()
            End If
            'END MODIFICAR FACTURA, CONTROLAR PF, PRESUP , RESERVAS 
            If Cls.Presupuesto.id > 0 AndAlso Cls.Presupuesto.entidad_id = Cls.Factura.entidad_id Then
                Cls.UpdatePresupuestoFacturado()
            End If

            If Cls.lstPresupuesto.Any Then
                Cls.UpdateLstPresupuestosFacturados()
            End If
            If Cls.Reserva.id > 0 Then
                Cls.UpdateReservaFacturado()
            End If
            ' The commit comes after the fiscal document, so a fiscal failure leaves nothing
            ' saved.
            Cls.gettrn.Commit()
            bFacturaOK = True
        Catch ex As Exception
            ' After the rollback, the in-memory state and the external systems are reverted one by
            ' one.
            Cls.gettrn.Rollback()
            If msjErrFC <> "" Then
                Cls.controlarMsjErrorFE(msjErrFC)
            End If

            'BORRAR TODOS LOS LOTES DE TARJETAS EN CASO DE ERROR Y QUE SI SE GURDO ALGO
            For Each itPago As pago In Cls.Factura.lst_Pago
                ' FillBylote reads the database without the transaction. A lot that was rolled
                ' back returns id 0, so its id is reset and the next attempt creates it again.
                If itPago.PagoTarjeta.lote_id > 0 Then
                    Dim vLote As New lote
                    vLote.FillBylote(itPago.PagoTarjeta.lote_id, Cls.getConn)
                    If vLote.id = 0 Then
                        itPago.PagoTarjeta.lote_id = 0
                        itPago.PagoTarjeta.Lote_.id = 0
                    End If
                End If
            Next
            'END BORRAR TODOS LOS LOTES DE TARJETAS EN CASO DE ERROR Y QUE SI SE GURDO ALGO

            Cls.QuitarAjusteFacturaCero()
            If cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
                Dim vMensajeErr As String = ""
                ' The web-sales points are reverted only if they were already updated (flag 1)
                ' during this attempt.
                If Cls.Factura.vDelicoinsActualizadosAdic = 1 Then
                    Cls.actualizarDelicoinsSimpleCommerce(Cls.Factura, vMensajeErr, Nothing, True)
                    If Not String.IsNullOrWhiteSpace(vMensajeErr) Then
                        MessageBox.Show("No se pudo volver atrás los delicoins al sistema de Venta Web." & Chr(13) + Chr(10) & vMensajeErr)
                    End If
                End If
            End If

            'devuelvo el pago de mercadopago
            If Cls.Factura.tipo_factura = "VENTA" AndAlso mpPagoResponseJson IsNot Nothing AndAlso mpPagoResponseJson.Status IsNot Nothing AndAlso mpPagoResponseJson.Status.ToUpper = "approved".ToUpper Then
                Try
                    modWebServices.mp_pago.DevolverPago(mpPagoResponseJson, "no se pudo guardar la factura")
                Catch exp As Exception
                    MessageBox.Show("Ocurrió un error al intentar devolver el pago por QR de Mercado Pago. Verifique y realice la devolución manualmente desde Mercado Pago." & vbCrLf & exp.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If

            'devuelvo el pago realizado con paypertic.
            modWebServices.paypertic.RealizarDevolucionPagoFactura(Cls.Factura, notificacionPagoList)

            Me.Enabled = True
            'Lo cierro antes del aviso porque sino queda trabada la ventana del aviso al fondo
            FuncUtiles.CerrarBarraDeProgreso(FrmBarraProgreso)
            ' Shows the error after the progress bar is closed, then leaves without touching
            ' Cls.Factura's adjustment again.
            MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Exit Sub
        End Try

        'Lo cierro antes del aviso porque sino queda trabada la ventana del aviso al fondo
        FuncUtiles.CerrarBarraDeProgreso(FrmBarraProgreso)

        ' These steps run after the commit, outside the transaction.
        If bFacturaOK Then
            Me.Cursor = Cursors.WaitCursor
            modEcom.ClsAltaEcom.ProcesarVenta(Cls.Factura)
            Me.Cursor = Cursors.Default

            ' mensajeErr comes from PersistirFacturaVenta and msjErrorFiscal from
            ' PersistirNotaCredito.
            If Not String.IsNullOrWhiteSpace(mensajeErr) Then
                MessageBox.Show("El stock se actualizó en el sistema, pero no se pudo subir al sistema de Venta Web." & Chr(13) + Chr(10) & mensajeErr)
            End If

            If Not String.IsNullOrWhiteSpace(msjErrorFiscal) Then
                MessageBox.Show("No se pudo actualizar los delicoins al sistema de Venta Web." & Chr(13) + Chr(10) & msjErrorFiscal)
            End If

            'SUMAR O QUITAR PUNTOS TIENDA DE PUNTOS
            If cfg_Configuracion.Param_USA_TIENDA_DE_PUNTOS AndAlso apiTiendaDePuntos.ClientResponse.Id > 0 AndAlso Cls.Factura.v_TotalFactura <> 0 Then
                If Cls.Factura.tipo_factura = "VENTA" Then
                    'Sumar puntos a la cuenta
                    Dim lblFactura As String = Cls.Factura.v_PrefijoTipoNro
                    Dim concepto As String = ""
                    Dim detalle As String = $"Suc.: {Cls.Factura.Sucursal.nombre}"
                    ' When the sale came from a reservation, the concept also carries the
                    ' reservation number, for example "Reserva Nro.: 40 | " followed by the
                    ' document label.
                    If Cls.Reserva.id > 0 Then
                        concepto = $"Reserva Nro.: {Cls.Reserva.nro_reserva} | {lblFactura}"
                    Else
                        concepto = $"{lblFactura}"
                    End If
                    Dim mjeErr As String = ""
                    apiTiendaDePuntos.SumarPuntos(Cls.Factura.v_TotalFactura, apiTiendaDePuntos.ClientResponse.Email, lblFactura,
                                                  concepto, detalle, mjeErr)
                    If Not String.IsNullOrWhiteSpace(mjeErr) Then
                        MessageBox.Show($"Ocurrió un error al intentar sumar puntos a la cuenta de TIENDA DE PUNTOS del cliente.{Chr(13) + Chr(10)}{mjeErr}", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                ElseIf Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                    'Quitar puntos a la cuenta
                    Dim lblNc = Cls.Factura.v_PrefijoTipoNro
                    Dim concepto = ""
                    If Cls.Reserva.id > 0 Then
                        concepto = $"Reserva Nro.: {Cls.Reserva.nro_reserva} | {lblNc}"
                    Else
                        concepto = $"{lblNc}"
                    End If
                    Dim detalle As String = $"Suc.: {Cls.Factura.Sucursal.nombre}"
                    Dim mjeErr As String = ""

                    ' Removal uses the client's first mail address, while addition uses the email
                    ' returned by the points service.
                    apiTiendaDePuntos.QuitarPuntos(Cls.Factura.v_TotalFactura, Cls.Factura.Cliente.v_FirstMail,
                                                       lblNc, concepto, detalle, mjeErr)
                    If Not String.IsNullOrWhiteSpace(mjeErr) Then
                        MessageBox.Show($"Ocurrió un error al intentar quitar puntos en la cuenta de TIENDA DE PUNTOS del cliente.{Chr(13) + Chr(10)}{mjeErr}", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            End If
            'END SUMAR O QUITAR PUNTOS TIENDA DE PUNTOS

            If Not Cls.Factura.Pto_vta.vEsImpresoraFiscal AndAlso imprimirComprobante Then
                ' Points of sale without a fiscal printer print the voucher, and only when
                ' imprimirComprobante is set.
                Cls.ImprimirReporteComprobanteVenta(False, False, True, False, False, True)
            End If
            If Cls.Factura.Pto_vta.vEnviaMailAdic AndAlso existePlantillaMail AndAlso imprimirComprobante Then
                ' Sent by email only if the point of sale sends mail and a mail template exists.
                Cls.ImprimirReporteComprobanteVenta(True, True, False, True, False, True)
            End If

            'Imprimir billetes

            Dim Frm As New modReportes.FrmConsultaReports
            Dim lstBillete As New List(Of billete)
            ' Bills from all payments are gathered into one report, shown without blocking the
            ' form.
            For Each itPago As pago In Cls.Factura.lst_Pago.FindAll(Function(pag) pag.v_lst_Billete.Count > 0)
                lstBillete.AddRange(itPago.v_lst_Billete)
            Next

            If lstBillete.Count > 0 Then
                Dim rpt As New modReportes.rptBilletes(ClsVariablesSesion.Instancia)
                rpt.CargarDatos(lstBillete, Cls.Factura)
                Frm.ReportViewer1.Report = rpt
                Frm.ReportViewer1.RefreshReport()
                Frm.Show()
            End If

            'Fin de billetes
            Cls.MostrarGiftCardsEmitidas()
            ' The confirmation shows the final nro_factura, which may have come from the
            ' electronic authorization.
            frmMje = New FrmConfirmar(My.Resources.Resources.EXITO_GUARDAR, Cls.Factura.nro_factura, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, False)
            frmMje.TopMost = True
            ClsEstilo.AplicarEstilo(frmMje, ClsVariablesSesion.Instancia)

            If cfg_Configuracion.Param_USA_CONTRATO_CTA_CTE Then
                ' The credit contract is offered only when a payment uses the CTA CTE method.
                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.tipo = "CTA CTE") Then
                    If MessageBox.Show("¿Desea imprimir el contrato de crédito?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                        Cls.ImprimirContrato("CONTRATO TALRIRIO CONFORT", Cls.Factura)
                    End If
                End If
            End If

            ' Keeps the form open for the next sale, with the confirmation shown non-modally on a
            ' timer. Otherwise the form closes with DialogResult OK after the modal confirmation.
            If dejarPantallaAbierta Then
                tmrMje.Start()
                frmMje.Show()

                ReiniciarOperacionVenta()
                Me.Enabled = True
            Else
                frmMje.ShowDialog()
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Else
            Cls.QuitarAjusteFacturaCero()
        End If
    End Sub
End Class
