' Saves a customer invoice or credit/debit note from this form, plus the handlers that choose the
' open fiscal batch and validate the fiscal controls. Both save buttons follow the same pattern:
' validate the form and a zero payment difference, open a transaction through Cls, persist, then
' commit, or roll back on any exception. The full save also applies and removes a zero-invoice
' adjustment, emits the fiscal or electronic document inside the transaction, and only after
' commit runs the e-commerce processing and prints. Option Compare Text makes every string
' comparison below case-insensitive, so "cta cte" or "x" match as well.
Option Compare Text

Imports modFunciones
Imports modTesoreria
Imports modEntities
Imports modEntidad.FuncionesMPP
Imports modEntidad
Imports modPermisos
Imports System.ComponentModel
Imports MySql.Data.MySqlClient
Imports System.Linq.Enumerable
Imports modReportes
Imports modEcom
Imports modServicios
Imports modFiscal

Imports Telerik.Reporting
Imports Telerik.Reporting.Processing
Imports Telerik.ReportViewer.WinForms

Partial Public Class FrmFacturaCliente
    Inherits System.Windows.Forms.Form

    Private Function ControlarCupoCtaCte() As Boolean

        ' Adds up the peso amounts of all payments whose payment form type is "CTA CTE"; for
        ' example, payments of 300 and 200 give 500, and no such payments give 0, which skips the
        ' check.
        Dim pagos = Cls.Factura.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE").Sum(Function(x) x.ImportePesos)
        If pagos > 0 Then
            Dim saldo = Cls.Factura.Cliente.SaldoCtaCte()
            ' The limit must cover the current balance plus the new charge: with a limit of 1000,
            ' a balance of 600 and 500 in new payments, 1000 < 1100 rejects the save, while an
            ' exact match passes.
            If Cls.Factura.Cliente.cupo < saldo + pagos Then
                MessageBox.Show("El cupo del cliente para Cuenta Corriente no es suficiente.")
                Return False
            End If
        End If
        Return True

    End Function

    Private Sub btnNuevoLoteFiscal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoLoteFiscal.Click
        ' Only one open batch is allowed per fiscal controller, so a second one is refused before
        ' the dialog opens.
        If Me.Cls.Fiscal.LotesAbiertos.Count > 0 Then
            MessageBox.Show("Ya existe un lote abierto para esta controladora fiscal.")
            Exit Sub
        End If

        ' On OK the dialog returns the created fiscal_lote in its Tag, which is added to the open
        ' batches and selected.
        Dim frm = New FrmLoteFiscal(ClsVariablesSesion.Instancia, Nothing)
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Cls.Fiscal.LotesAbiertos.Add(frm.Tag)
            lblNroLoteFiscal.Text = CType(frm.Tag, fiscal_lote).nro_lote
            With cbxLoteFiscal
                ' Clearing DataSource before assigning the same list again forces the combo to
                ' reload it, so the newly added batch appears and can be selected.
                .DataSource = Nothing
                .ValueMember = "id"
                .DisplayMember = "nro_lote"
                .DataSource = Cls.Fiscal.LotesAbiertos
                ' Selecting the new batch raises SelectedIndexChanged, which copies it into
                ' Cls.FiscalLote.
                .SelectedItem = frm.Tag
            End With
        End If
    End Sub

    ''' <summary>
    ''' Keeps Cls.FiscalLote and the batch label in step with the combo; no selection clears both.
    ''' </summary>
    Private Sub cbxLoteFiscal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxLoteFiscal.SelectedIndexChanged
        If Me.cbxLoteFiscal.SelectedItem Is Nothing Then
            Me.Cls.FiscalLote = Nothing
            Me.lblNroLoteFiscal.Text = ""
        Else
            Me.Cls.FiscalLote = DirectCast(Me.cbxLoteFiscal.SelectedItem, fiscal_lote)
            Me.lblNroLoteFiscal.Text = Me.Cls.FiscalLote.nro_lote
        End If
    End Sub

    Private Sub cbxLoteFiscal_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cbxLoteFiscal.Validating
        ' A missing batch only blocks when the combo is enabled; cancelling makes ValidateChildren
        ' return False, so neither save button proceeds.
        If Me.cbxLoteFiscal.Enabled AndAlso Me.cbxLoteFiscal.SelectedItem Is Nothing Then
            Me.erpError.SetError(Me.lblNroLoteFiscal, "Abra un nuevo lote")
            e.Cancel = True
        Else
            Me.erpError.SetError(Me.lblNroLoteFiscal, Nothing)
        End If
    End Sub

    Private Sub cbxFiscal_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cbxFiscal.Validating
        ' The controller is required only while its combo is both enabled and visible; otherwise
        ' any earlier error mark is cleared.
        If (Me.cbxFiscal.Enabled AndAlso Me.cbxFiscal.Visible AndAlso Me.cbxFiscal.SelectedItem Is Nothing) Then
            Me.erpError.SetError(Me.cbxFiscal, "Indique la controladora fiscal")
            e.Cancel = True
        Else
            Me.erpError.SetError(Me.cbxFiscal, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Saves only the payments, with no Handles clause here; it needs valid controls, a zero
    ''' difference and accepted payments before the transaction starts.
    ''' </summary>
    Public Sub btnGuardarSoloPagos_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim success As Boolean = False
        If Me.ValidateChildren AndAlso CalcularDiferencia() = 0 Then
            If ControlarPagos(sender, e) Then
                Me.Cls.IniciarTrn()
                Try
                    ' Card batches are persisted before the payments, inside the same transaction,
                    ' so a failure in either rolls both back.
                    Me.Cls.PersistirLotesTarjetas()
                    Me.Cls.PersistirFacturaSoloPagos()
                    Me.Cls.gettrn.Commit()
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    success = True
                Catch ex As Exception
                    ' On any error the transaction is undone and the form stays open with success
                    ' still False.
                    Me.Cls.gettrn.Rollback()
                    MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbCrLf & ex.Message)
                End Try

                ' The confirmation and close happen only after a successful commit.
                If (success) Then
                    MessageBox.Show("¡Alta exitosa!" & vbCrLf & "Los datos fueron dados de alta con exito", My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Close()
                End If
            End If
        End If
    End Sub

    Public Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        ' The flag is set before any check, so it stays True even when validation fails below.
        Me.intentaGuardar = True

        Dim success As Boolean = False

        ' Type "X" never saves, and there must be at least one line; when this fails nothing is
        ' shown here beyond the error marks set by the Validating handlers.
        If Me.cbxTipo.Text <> "X" AndAlso Me.ValidateChildren = True And Me.dgvLineas.RowCount > 0 Then
            ' Any nonzero difference between amount due and amount paid skips everything and ends
            ' at the "Diferencia" message.
            If Me.CalcularDiferencia() = 0 Then

                'Controlar promociones por cantidad
                If Not ControlarPromociones() Then Exit Sub

                If Not ControlarCupoCtaCte() Then Exit Sub

                'Comprobar si son devoluciones de lineas con entrega
                If Me.Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                    ' For credit notes, returned orders and products are handled first; either
                    ' follow-up check failing aborts before the confirmation prompt.
                    Me.TratarOrdenesDevueltas()
                    'Controlo el caso en el que justo el stock previsto haya entrado sin productos defectuosos
                    If Not TratarProductosDevueltos() Then Exit Sub
                    If Not ValidarDevolucionLineasConEntrega() Then Exit Sub
                End If

                ' The default button is No, so pressing Enter does not save.
                If MessageBox.Show(My.Resources.Resources.CONFIRMACION_GUARDAR, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                    With Me.Cls.Factura
                        .fecha = Me.dtpFecha.Value
                        .Usuario = Me.cbxVendedor.SelectedItem
                        .usuario_id = CType(Me.cbxVendedor.SelectedItem, usuario).id
                        ' Builds the number from the point-of-sale text, a hyphen and the numeric
                        ' entry passed through CerosAIzq with width 8; CInt needs the text to be
                        ' numeric.
                        .nro_factura = Me.cbxPtoVta.Text & "-" & FuncUtiles.CerosAIzq(CInt(Me.txtNroFact.Text), 8)
                        .observacion = Me.txtObservacion.Text
                        .tipo = Me.cbxTipo.Text
                        .vConsumidorFinal = Me.chkConsumidorFinal.Checked
                        .pto_vta_id = Me.cbxPtoVta.SelectedValue

                        .vencimiento = .vVencimientoFact
                        ' Stores the print-observations choice as 1 or 0.
                        .setAdicional("imprimir_observaciones", IIf(Me.chkObservaciones.Checked, 1, 0))

                        ' A number already in the database stops the save and shows the message at
                        ' the end, quoting the number just built.
                        If Not Cls.Factura.get_nroRepetido Then

                            ' The zero-invoice adjustment is applied here; every later exit before
                            ' a commit calls QuitarAjusteFacturaCero to undo it.
                            If Not Me.Cls.AjustarFacturaCero Then
                                Exit Sub
                            Else
                                Try
                                    ' Electronic points of sale skip the printer pre-check; for
                                    ' the rest, any exception is shown as a warning and the
                                    ' adjustment is removed.
                                    If Not Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                                        Me.Cls.iFiscal.puedeImprimir(Me.Cls.Factura)
                                    End If
                                Catch ex As Exception
                                    MessageBox.Show(ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Me.Cls.QuitarAjusteFacturaCero()
                                    Exit Sub
                                End Try

                                If Not Me.ControlarPagos(sender, e) Then
                                    Me.Cls.QuitarAjusteFacturaCero()
                                    Exit Sub
                                End If
                                If Me.Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                                    ' Credit note lines are linked to their source lines before
                                    ' the transaction opens.
                                    Me.Cls.VincularLineasFacturaNC()
                                End If

                                ' Everything from here to the commit, including the fiscal
                                ' emission, shares one transaction.
                                Me.Cls.IniciarTrn()
                                Try
                                    With Me.Cls.Factura
                                        Me.Cls.PersistirLotesTarjetas()
                                        Me.Cls.PersistirLoteFiscal()

                                        If .tipo_factura <> "NOTA DE CREDITO" Then
                                            ' Passes True when the delivery-order box is checked
                                            ' or FacturaSinStock is set.
                                            Me.Cls.PersistirFacturaVenta(IIf((Me.chkOrdenEntrega.Checked Or FacturaSinStock), True, False))
                                        ElseIf .tipo_factura = "NOTA DE CREDITO" Then
                                            ' Delivery orders of the returned lines are cancelled
                                            ' before the credit note itself is persisted.
                                            Me.Cls.AnularOrdenesEntregaLineas()
                                            Me.Cls.PersistirNotaCredito()

                                            'Si es una devolución de una prestación de servicio con orden checkeada lockear la orden
                                            'Determinar si existe alguna linea con orden de servicio
                                            If Me.Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 And x.servicio_id = 0) Then
                                                Dim ordsrv As New modServicios.ClsServicios
                                                ' The extra field holds pipe-separated order ids;
                                                ' for example, "12| 15" becomes the list 12, 15
                                                ' after trimming each part.
                                                Dim strNDev_id = Me.Cls.Factura.getAdicional("orden_devuelta_id")
                                                If Not String.IsNullOrWhiteSpace(strNDev_id) Then
                                                    Dim ord_devueltas = strNDev_id.Split("|").Select(Function(x) CInt(x.Trim)).ToList
                                                    'Bajar el estado de las ordenes para lockear
                                                    For Each o In Me.Cls.Factura.lst_FacturaLinea.Where(Function(l) ord_devueltas.Contains(l.orden_id) AndAlso Not l.Orden.vAnulada).GroupBy(Function(l) l.orden_id, Function(orden_id, a) New With {orden_id, .Group = a}).Select(Function(a) a.Group.First.Orden).ToList
                                                        ordsrv.Orden = o
                                                        ordsrv.VolverEstadoAnterior("SUPERVISADA")
                                                    Next
                                                End If

                                            End If
                                        End If
                                    End With

                                    ' Electronic invoicing replaces nro_factura with the number
                                    ' returned by FacturaFiscal and writes it inside the open
                                    ' transaction; a non-null error message throws, which rolls
                                    ' back that update too.
                                    If Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                                        Dim iFiscalElectronica As New ClsFiscal
                                        If iFiscalElectronica.ControlarSiTieneFiscal(Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                                            Cls.Factura.nro_factura = iFiscalElectronica.FacturaFiscal(Cls.Factura)
                                            Me.Cls.Factura.Update(Me.Cls.getConn, Me.Cls.gettrn)
                                            If iFiscalElectronica.oFiscalElectronica.Errmensaje IsNot Nothing Then
                                                Throw New Exception(iFiscalElectronica.oFiscalElectronica.Errmensaje)
                                            End If
                                        Else
                                            Throw New Exception(iFiscalElectronica.oFiscalElectronica.Errmensaje)
                                        End If

                                        'Controladora fiscal
                                    ElseIf Cls.Factura.Pto_vta.vEsFiscal AndAlso Me.Cls.iFiscal.ControlarSiTieneFiscal(Me.Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                                        If Me.Cls.Factura.tipo_factura = "VENTA" Then
                                            Me.Cls.iFiscal.FacturaFiscal(Me.Cls.Factura)
                                        ElseIf Me.Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                                            Me.Cls.iFiscal.NotaCreditoFiscal(Me.Cls.Factura, Me.Cls.Factura.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.tipo, Me.Cls.Factura.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.nro_factura)
                                        ElseIf Me.Cls.Factura.tipo_factura = "NOTA DE DEBITO" Then
                                            Me.Cls.iFiscal.NotaDebitoFiscal(Me.Cls.Factura)
                                        End If
                                    End If

                                    ' The linked budget is marked as invoiced only when it exists
                                    ' and belongs to the same entity as the invoice.
                                    If Cls.Presupuesto.id > 0 AndAlso Cls.Presupuesto.entidad_id = Cls.Factura.entidad_id Then
                                        Cls.UpdatePresupuestoFacturado()
                                    End If

                                    ' Committing after the fiscal emission means a fiscal failure
                                    ' also undoes the database writes.
                                    Me.Cls.gettrn.Commit()
                                    Me.DialogResult = Windows.Forms.DialogResult.OK
                                    success = True
                                Catch ex As Exception
                                    Me.Cls.gettrn.Rollback()
                                    MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbCrLf & ex.Message, "Error al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End Try

                                If (success) Then

                                    Me.Cursor = Cursors.WaitCursor
                                    ' E-commerce processing runs after the commit and outside the
                                    ' try, so its failure cannot roll back the saved invoice.
                                    modEcom.ClsAltaEcom.ProcesarVenta(Me.Cls.Factura)
                                    Me.Cursor = Cursors.Default

                                    MessageBox.Show("La Factura se ha Creado Correctamente" & vbCrLf, "Factura Guardada", MessageBoxButtons.OK, MessageBoxIcon.Information)

                                    ' Non-fiscal points print the sales voucher unless the invoice
                                    ' is reconciled, in which case they print the purchase
                                    ' description; electronic points print the voucher; other
                                    ' fiscal points print nothing here.
                                    If Not Me.Cls.Factura.Pto_vta.vEsFiscal Then
                                        If Not Cls.Factura.conciliado Then
                                            Me.Cls.ImprimirReporteComprobanteVenta()
                                        Else
                                            Me.Cls.PrintDescripcionDeCompraGarsania()
                                        End If
                                    ElseIf Me.Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                                        Me.Cls.ImprimirReporteComprobanteVenta()
                                    End If

                                    'Si es una factura de venta de billetes, imprimir reporte'
                                    'Pasar todos los billetes del pago'
                                    Dim frm_b = New FrmConsultaReports
                                    Dim l_bll As New List(Of billete)
                                    ' Collects the notes from every payment that carries any, into
                                    ' one list for the report.
                                    For Each pagoBillete In Me.Cls.Factura.lst_Pago.Where(Function(pag) pag.v_lst_Billete.Count > 0).ToList
                                        l_bll.AddRange(pagoBillete.v_lst_Billete)
                                    Next
                                    ' The notes report opens non-modally only when at least one
                                    ' note was collected.
                                    If l_bll.Count > 0 Then
                                        Dim Report1 As New rptBilletes(ClsVariablesSesion.Instancia)
                                        Report1.CargarDatos(l_bll, Me.Cls.Factura, Nothing, Nothing)
                                        frm_b.ReportViewer1.Report = Report1
                                        frm_b.ReportViewer1.RefreshReport()
                                        frm_b.Show()
                                    End If

                                    Me.Close()
                                Else
                                    ' A failed transaction removes the zero-invoice adjustment and
                                    ' leaves the form open for another attempt.
                                    Me.Cls.QuitarAjusteFacturaCero()
                                End If
                            End If
                        Else
                            MessageBox.Show("El número de factura " & Me.Cls.Factura.nro_factura & " ya se encuentra guardado en la base de datos. Debe seleccionar otro número", "Atención", MessageBoxButtons.OK)
                        End If
                    End With
                End If
            Else
                'Else de la diferencia
                MessageBox.Show("Verifique que la diferencia a cobrar y a pagar sea CERO", "Diferencia", MessageBoxButtons.OK)
            End If
        End If
    End Sub

End Class
