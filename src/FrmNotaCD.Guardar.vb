' Saves a credit or debit note built on this form, and keeps the invoice total, the payments total
' and the difference between them in step. CalcularTotalFactura and CalcularTotalPago store their
' sums in the shared fields TotalPedido and TotalPago, and each then calls CalcularDiferencia,
' which colours the difference label and returns the rounded difference. Both save handlers accept
' only a difference of exactly zero, confirm with the user, and run the payment checks. They then
' persist inside one transaction opened by Cls.IniciarTrn: any exception rolls the whole
' transaction back, while success commits, prints and closes the form. With Option Compare Text,
' string "=" and "<>" ignore case, so a type of "x" matches "X".
Option Compare Text

Imports modEntities
Imports modRecursos
Imports modFunciones
Imports modEstilos
Imports Telerik.Reporting
Imports modReportes

Partial Public Class FrmNotaCD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds a change ("vuelto") payment. Users without the "AREGAR VUELTO" permission must get an
    ''' OK from the FrmAutorizar dialog, or the handler returns without opening the payment form.
    ''' </summary>
    Private Sub VueltoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles btnVuelto.Click

        Dim frmAut As New modPermisos.FrmAutorizar(ClsVariablesSesion.Instancia, "AREGAR VUELTO", "")
        If Not usuario_autorizado.EstaAutorizado("AREGAR VUELTO", "Autoriza al usuario a agregar vuelto en la factura o recibo.", 0) Then
            If frmAut.ShowDialog = DialogResult.OK Then

            Else
                Exit Sub
            End If
        End If

        ' The payment form receives the absolute current difference, so a difference of -35.50 or
        ' 35.50 opens it with 35.50.
        Dim frmP As Form = New modTesoreria.FrmPago(ClsVariablesSesion.Instancia, Math.Abs(CalcularDiferencia), True)
        frmP.MdiParent = Nothing
        With CType(frmP, modTesoreria.FrmPago)
            ' On a pre-invoice, the reconciled flag comes from the existing payments' forms of
            ' payment: any "SI" gives True, otherwise any "NO" gives False, otherwise Nothing. Any
            ' other invoice copies its own conciliado value.
            If Cls.Factura.v_isPreFactura Then
                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                    .Conciliado = True
                ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                    .Conciliado = False
                Else
                    .Conciliado = Nothing
                End If
            Else
                .Conciliado = Cls.Factura.conciliado
            End If
            .ComprobanteFormaPago = Cls.Factura.tipo_factura
        End With
        If frmP.ShowDialog = DialogResult.OK Then
            With CType(frmP.Tag, pago)
                ' The payment comes back in the form's Tag. A change payment is forced negative
                ' whatever sign was typed: 150 and -150 both become -150, so it reduces the
                ' payments total.
                If .vuelto Then
                    .importe = Math.Abs(.importe) * -1
                End If
            End With
            ' After adding the payment, the binding is refreshed, card interest is applied again
            ' and the lines are redrawn, so the totals and the difference reflect it.
            Cls.Factura.lst_Pago.Add(frmP.Tag)
            bgsPagos.ResetBindings(False)
            Cls.AplicarInteresesTarjeta()
            actualizarLineas()
        End If

    End Sub

    ''' <summary>
    ''' Stores the invoice total in both Total and TotalPedido. TotalPedido is the figure
    ''' CalcularDiferencia subtracts from.
    ''' </summary>
    Private Function CalcularTotalFactura() As Decimal
        Total = Cls.Factura.v_TotalFactura()
        lblTotalFactura.Text = $"Total: {Total:c}"
        TotalPedido = Total
        CalcularDiferencia()
        Return Total
    End Function

    Private Function CalcularTotalPago() As Decimal
        ' TotalIntereses is a field, so it is reset before summing; otherwise each call would add
        ' the surcharges on top of the previous run.
        TotalIntereses = 0
        Dim TotalTotalPago As Decimal
        For Each p As pago In Cls.Factura.lst_Pago
            TotalTotalPago += p.v_total
            TotalIntereses += p.vRecargoPesos
        Next

        lblFinanciacion.Text = $"Financiación: {TotalIntereses:c}"
        lblTotalPago.Text = $"Total Pesos: {TotalTotalPago:c}"

        ' TotalPago must be set before CalcularDiferencia runs, because that method reads the
        ' field rather than the returned value.
        TotalPago = TotalTotalPago
        CalcularDiferencia()
        Return TotalTotalPago
    End Function

    ''' <summary>
    ''' Returns TotalPedido minus TotalPago rounded to two decimals, while the label shows the
    ''' unrounded value. Math.Round defaults to round-half-to-even.
    ''' </summary>
    Protected Function CalcularDiferencia() As Decimal

        Dim d As Decimal = TotalPedido - TotalPago
        lblDiferencia.Text = $"Diferencia: {d:c}"
        ' Example: 100.004 - 100 = 0.004 rounds to 0.00, so the label turns green and the method
        ' returns 0. The save handlers test that returned 0.
        If Math.Round(d, 2) = 0 Then
            ClsEstilo.AplicarPropiedad(lblDiferencia, "ForeColor", "SEMAFORO_VERDE")
        Else
            ClsEstilo.AplicarPropiedad(lblDiferencia, "ForeColor", "SEMAFORO_ROJO")
        End If
        Return Math.Round(d, 2)
    End Function

    ''' <summary>
    ''' Passes the current Enabled state, so the click toggles: an enabled number box gets locked,
    ''' and a disabled one triggers an unlock attempt.
    ''' </summary>
    Private Sub pbxAutorizarNroFactura_Click(sender As Object, e As EventArgs) Handles pbxAutorizarNroFactura.Click
        BloquearNroFactura(txtNroFact.Enabled)
    End Sub

    ''' <summary>
    ''' valor True means lock the invoice number box, False means try to unlock it.
    ''' </summary>
    Private Sub BloquearNroFactura(valor As Boolean)
        Dim pto As pto_vta = CType(cbxPtoVta.SelectedItem, pto_vta)

        ' A fiscal point of sale with a fiscal record id above 0 always locks, because the number
        ' comes from the fiscal device.
        If pto.vEsFiscal AndAlso pto.PtoVtaFiscal.pto_vta_id > 0 Then
            valor = True
        End If

        If valor Then
            txtNroFact.Enabled = False
            pbxAutorizarNroFactura.Image = My.Resources.lock
            If pto.vEsFiscal AndAlso pto.PtoVtaFiscal.pto_vta_id > 0 Then
                ToolTip1.SetToolTip(txtNroFact, "El Nro de factura lo coloca la impresora fiscal")
                ToolTip1.SetToolTip(pbxAutorizarNroFactura, "No se puede cambiar el Nro de factura de la impresora fiscal")
            Else
                ToolTip1.SetToolTip(txtNroFact, "Sólo con autorización se puede cambiar el Nro de factura")
                ToolTip1.SetToolTip(pbxAutorizarNroFactura, "Presione para habilitar el Nro de factura")
            End If
        Else
            Dim frmAut As New modPermisos.FrmAutorizar(ClsVariablesSesion.Instancia, "CAMBIAR NRO FACTURA VENTA", "")
            ' OrElse shows the authorization dialog only when the user lacks "CAMBIAR NRO FACTURA
            ' VENTA". If neither check passes, the box stays as it was.
            If usuario_autorizado.EstaAutorizado("CAMBIAR NRO FACTURA VENTA", "Permite cambiar el número de factura sugerido por el sistema.", 0) OrElse frmAut.ShowDialog = DialogResult.OK Then
                txtNroFact.Enabled = True
                pbxAutorizarNroFactura.Image = My.Resources.lock_open
                ToolTip1.SetToolTip(txtNroFact, "Se habilitó el Nro de factura")
                ToolTip1.SetToolTip(pbxAutorizarNroFactura, "Presione para volver a bloquear el Nro de factura")
            End If
        End If

        ' Type "X" clears both tooltips after whichever branch ran.
        If cbxTipo.Text = "X" Then
            ToolTip1.SetToolTip(txtNroFact, "")
            ToolTip1.SetToolTip(pbxAutorizarNroFactura, "")
        End If

    End Sub

    ''' <summary>
    ''' Saves only the payments of an existing invoice, with no Handles clause here. It needs valid
    ''' child controls, a zero difference, a Yes on the confirmation (No is the default) and
    ''' ControlarPagos returning True.
    ''' </summary>
    Public Sub btnGuardarSoloPagos_Click(sender As Object, e As EventArgs)
        Dim salir As Boolean = False
        If ValidateChildren() Then
            Dim d As Decimal = CalcularDiferencia()
            If d = 0 Then
                If MessageBox.Show("¿Está seguro de que desea guardar los datos?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
#Region "Manage Pagos"
                    If ControlarPagos(sender, e) Then
#Region "Guardar"
                        ' Card lots, payments and any fiscal number all share one transaction, so
                        ' a fiscal failure also undoes the saved payments.
                        Cls.IniciarTrn()
                        Try
                            Cls.PersistirLotesTarjetas()
                            Cls.PersistirFacturaSoloPagos()

                            'FISCAL
                            If Cls.Factura.Pto_vta.v_FEWebService Then
                                Dim ClsFiscal As New modFiscal.ClsFiscal

                                If ClsFiscal.ControlarSiTieneFiscal(Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                                    ' The fiscal call returns the invoice number, which is written
                                    ' back inside the same transaction. A non-Nothing error
                                    ' message afterwards throws, forcing a rollback.
                                    Cls.Factura.nro_factura = ClsFiscal.FacturaFiscal(Cls.Factura)
                                    Cls.Factura.Update(Cls.getConn, Cls.gettrn)

                                    If ClsFiscal.oFiscalElectronica.Errmensaje IsNot Nothing Then
                                        Throw New Exception(ClsFiscal.oFiscalElectronica.Errmensaje)
                                    End If
                                Else
                                    Throw New Exception(ClsFiscal.oFiscalElectronica.Errmensaje)
                                End If
                            End If

                            ' Commit and DialogResult.OK happen only after every step above
                            ' succeeded; salir gates the success message and closing.
                            Cls.gettrn.Commit()
                            Me.DialogResult = DialogResult.OK
                            salir = True
                        Catch ex As Exception
                            ' On any exception the transaction is rolled back, the error is shown
                            ' and the form stays open for another attempt.
                            Cls.gettrn.Rollback()
                            MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbCrLf & ex.Message)
                        End Try
#End Region
                        If salir Then
                            MessageBox.Show("¡Alta exitosa!" + vbCrLf + "Los datos fueron dados de alta con exito", My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)

                            ' For web-service points of sale, the electronic invoice report opens
                            ' non-modally, so it stays visible after this form closes.
                            If Cls.Factura.Pto_vta.v_FEWebService Then
                                Dim frm As New FrmConsultaReports()

                                Dim rpt As New rptFacturaElectronica
                                rpt.CargarDatos(Cls.Factura)
                                frm.ReportViewer1.Report = rpt
                                frm.ReportViewer1.RefreshReport()
                                frm.Show()
                            End If

                            Me.Close()
                        End If
                    End If
#End Region
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves a new note; nothing happens for type "X". Order matters: validation, zero difference,
    ''' confirmation, copying the screen into Cls.Factura, duplicate-number check, payment and
    ''' communication checks, then the transaction, then printing.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        Dim Salir As Boolean = False
        If cbxTipo.Text <> "X" Then
            ' Because And does not short-circuit, ValidarLineas is evaluated even when
            ' ValidateChildren fails or the line list is empty.
            If ValidateChildren And
                Cls.Factura.lst_FacturaLinea.Count > 0 And
                ValidarLineas() Then
                Dim d As Decimal = CalcularDiferencia()
                If d = 0 Then
                    If MessageBox.Show("¿Está seguro de que desea guardar los datos?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        With Cls.Factura
                            .fecha = dtpFecha.Value
                            .vencimiento = .fecha
                            .Usuario = cbxVendedor.SelectedItem
                            .usuario_id = CType(cbxVendedor.SelectedItem, usuario).id
                            .tipo = cbxTipo.Text
                            ' The number is the point-of-sale text, a hyphen, and the typed number
                            ' passed through CerosAIzq with width 8. Non-numeric text makes CInt
                            ' throw here, before anything is saved.
                            .nro_factura = cbxPtoVta.Text & "-" & FuncUtiles.CerosAIzq(CInt(txtNroFact.Text), 8, 0, True)
                            .observacion = txtObservacion.Text
                            ' For a note tied to an invoice, the observation becomes "<v_Prefijo>
                            ' de <v_PrefijoTipoNro> - <typed text>".
                            If Cls.FacturaDeNota.id > 0 Then
                                .observacion = .v_Prefijo & " de " & Cls.FacturaDeNota.v_PrefijoTipoNro & " - " & .observacion
                            End If
                            .tipo = cbxTipo.Text
                            .pto_vta_id = cbxPtoVta.SelectedValue
                            .vConsumidorFinal = chkConsumidorFinal.Checked
                            ' Checkbox stored as 1 or 0 in the "imprimir_observaciones" additional
                            ' value.
                            .setAdicional("imprimir_observaciones", IIf(chkObservaciones.Checked, 1, 0))
                        End With

#Region "Manage Pagos"
                        ' The number assembled above is checked against the database before any
                        ' payment or communication work starts.
                        If Not Cls.Factura.get_nroRepetido(0) Then

                            If ControlarPagos(sender, e) Then

                                ' A failure in CrearComunicacion or TratarNCdeFCE sets Salir,
                                ' which skips the transaction entirely.
                                If Not CrearComunicacion(sender) Then
                                    Salir = True
                                End If

                                'Guardo si hay nueva nota de credito generada
                                If Not Cls.TratarNCdeFCE() Then
                                    Salir = True
                                End If

                                'Guardar 
                                Dim msjError As String = ""
                                Dim MsjFE As String = ""
                                If Not Salir Then
                                    Cls.IniciarTrn()
                                    Try
                                        With Cls.Factura
                                            '2. FISCAL
                                            Cls.PersistirLotesTarjetas()
                                            Cls.PersistirLoteFiscal()

                                            'Persistir Comunicacion
                                            If ClsEnumerados.Instancia.lst_ComunicacionCat.Count > 0 And
                                               parametro.GetValor("USA COMUNICACIONES", "0", "") = "1" Then
                                                ' The communication is persisted only when
                                                ' communication categories exist and parameter "USA
                                                ' COMUNICACIONES" is "1". Its new line id is stored
                                                ' on the invoice before the note itself is saved.
                                                ClsCom.Comunicacion_linea = .Comunicacion_linea
                                                ClsCom.PersistirComunicacion(0)
                                                .comunicacion_linea_id = ClsCom.Comunicacion_linea.id
                                            End If

                                            Cls.PersistirNotaCredDeb(Nothing, msjError)

                                        End With


                                        'Guarda numeración y obtiene nro de CAE + Vencimiento
                                        If Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                                            '=================== FACTURA ELECTRONICA AFIP ===================
                                            Dim ClsFiscal As New modFiscal.ClsFiscal

                                            ' Electronic invoice branch for points of sale with
                                            ' TIPO_FACTURA "E": the number returned by the fiscal
                                            ' service replaces the local one and is updated inside
                                            ' the transaction.
                                            If ClsFiscal.ControlarSiTieneFiscal(Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                                                Dim nro_fct As String = Cls.Factura.nro_factura
                                                Cls.Factura.nro_factura = ClsFiscal.FacturaFiscal(Cls.Factura)
                                                Cls.Factura.Update(Cls.getConn, Cls.gettrn)

                                                If ClsFiscal.oFiscalElectronica.Errmensaje IsNot Nothing Then
                                                    ' Each level of the response is checked for Nothing
                                                    ' or emptiness before reading the first observation
                                                    ' message of the first detail. MsjFE is kept for the
                                                    ' Catch block, since the thrown exception carries
                                                    ' only Errmensaje.
                                                    If ClsFiscal.oFiscalElectronica._objFECAEResponse IsNot Nothing AndAlso ClsFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp IsNot Nothing AndAlso ClsFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.Any AndAlso ClsFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.First.Observaciones IsNot Nothing AndAlso ClsFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.First.Observaciones.Any Then
                                                        MsjFE = ClsFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp.First.Observaciones.First.Msg
                                                    End If
                                                    Throw New Exception(ClsFiscal.oFiscalElectronica.Errmensaje)
                                                End If

                                                'Si modifico factura encuentro la comunicacion con nro_fct 
                                                'ya que puede haberse cambiado el nro de factura por alguna diferencia que traia el comprobante fiscal
                                                If nro_fct <> Cls.Factura.nro_factura Then
                                                    Cls.ModificaComprobanteAsientoFc(nro_fct)
                                                End If
                                            Else
                                                Throw New Exception(ClsFiscal.oFiscalElectronica.Errmensaje)
                                            End If
                                            '================================================================

                                        ElseIf Cls.Factura.Pto_vta.vEsFiscal Then
                                            '=================== FACTURA ZENRILIN ===================
                                            If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                                                ' Fiscal-printer branch: a credit note ticket needs
                                                ' the type and number of the invoice referenced by
                                                ' the first line's CredDeb. Any other type prints a
                                                ' debit note ticket.
                                                Cls.iFiscal.TicketNotaCredito(Cls.Factura, Cls.Factura.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.tipo, Cls.Factura.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.nro_factura)
                                            Else
                                                Cls.iFiscal.TicketNotaDebito(Cls.Factura)
                                            End If
                                            '================================================================
                                        End If

                                        ' exito is a form field set only after the commit, and it
                                        ' decides between printing and the cleanup below.
                                        Cls.gettrn.Commit()
                                        Me.DialogResult = DialogResult.OK
                                        exito = True
                                    Catch ex As Exception
                                        Cls.gettrn.Rollback()
                                        ' Before the generic error, the captured fiscal
                                        ' observation is handed to controlarMsjErrorFE.
                                        If MsjFE <> "" Then
                                            Cls.controlarMsjErrorFE(MsjFE)
                                        End If

                                        MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbCrLf & ex.Message)
                                    End Try
                                End If

                                If exito Then
                                    MessageBox.Show("¡Alta exitosa!" + vbCrLf + "Los datos fueron dados de alta con exito", My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Dim msjAdjunto As String = ""
                                    ' Non-fiscal points of sale print the sales voucher when not
                                    ' reconciled, or show the pre-printed report modally when
                                    ' reconciled. Fiscal points print only for type "E", and a
                                    ' non-"E" fiscal point relies on the printer ticket.
                                    If Not Cls.Factura.Pto_vta.vEsFiscal Then
                                        If Not Cls.Factura.conciliado Then
                                            Cls.ImprimirReporteComprobanteVenta(False, False, True, False, False, True, msjAdjunto, True, "")
                                        Else
                                            '========================================================================================================================
                                            Dim frm As New FrmConsultaReports()

                                            Dim rpt As New rptFacturaPreImpresoZenriLin
                                            rpt.CargarDatos(Cls.Factura, "")
                                            frm.ReportViewer1.Report = rpt
                                            frm.ReportViewer1.RefreshReport()
                                            frm.ShowDialog()
                                            '========================================================================================================================
                                        End If
                                    Else
                                        If Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                                            Cls.ImprimirReporteComprobanteVenta(False, True, False, False, False, True, msjAdjunto, True, "")
                                            ' Mailing is offered after printing. msjAdjunto is
                                            ' cleared so the second call starts from an empty
                                            ' message.
                                            If MessageBox.Show("¿Desea Enviar por Mail el Comprobante?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                                                msjAdjunto = ""
                                                Cls.ImprimirReporteComprobanteVenta(True, False, False, True, False, True, msjAdjunto, True, "")
                                            End If
                                        End If
                                    End If

                                    'Imprimo billetes utilizados en el pago

                                    Dim lst_bille As New List(Of billete)
                                    ' Bills from every payment that has any are gathered into one
                                    ' report, shown non-modally so it stays open after Me.Close.
                                    For Each p As pago In Cls.Factura.lst_Pago.Where(Function(pag) pag.v_lst_Billete.Count > 0).ToList
                                        lst_bille.AddRange(p.v_lst_Billete)
                                    Next
                                    'Para imprimir los billetes en el reporte, se agrega la factura (con los datos necesarios para mostrar en pantalla y NO GUARDAR NADA) a la cual se le pueden cargar las nc en factura_credito
                                    If lst_bille.Count > 0 Then
                                        Dim frm_b As New FrmConsultaReports()
                                        Dim rpt_billete As New rptBilletes(ClsVariablesSesion.Instancia)
                                        rpt_billete.CargarDatos(lst_bille, Cls.Factura, Nothing, Nothing)
                                        frm_b.ReportViewer1.Report = rpt_billete
                                        frm_b.ReportViewer1.RefreshReport()

                                        frm_b.Show()
                                    End If

                                    Me.Close()
                                Else
                                    ' When the save did not complete, communication rows still
                                    ' marked new ("N") get their ids reset to 0, so a later save
                                    ' attempt starts them afresh instead of keeping ids from this
                                    ' attempt.
                                    With Cls.Factura.Comunicacion_linea
                                        If .Comunicacion.EstadoFila = "N" Then
                                            .Comunicacion.id = 0
                                            .comunicacion_id = 0
                                        End If
                                        If .EstadoFila = "N" Then
                                            .id = 0
                                        End If
                                    End With
                                End If
                            End If
#End Region
                        Else
                            MessageBox.Show("El número de factura " & Cls.Factura.nro_factura & " ya se encuentra guardado en la base de datos. Debe seleccionar otro número", "Atención", MessageBoxButtons.OK)
                        End If
                    End If
                Else
                    MessageBox.Show("Verifique que la diferencia a cobrar y a pagar sea CERO", "Diferencia", MessageBoxButtons.OK)
                End If
            End If
        End If
    End Sub

End Class
