' Saves a customer invoice, credit note or debit note entered on the form, and keeps the fiscal
' batch selection in step with the session object Cls. A save first runs the checks: validation, a
' zero payment difference, promotions, the current-account limit and, for credit notes, the
' returned orders. It then asks for confirmation, copies the form values into Cls.Factura, rejects
' a repeated number and applies the zero-invoice adjustment. In one transaction it writes card
' batches, the fiscal batch, the document, the fiscal or electronic issue and the quotation
' status. After a commit it sends the sale to e-commerce, prints and closes; after a failure it
' rolls back and removes the zero-invoice adjustment. Option Compare Text makes every string
' comparison here case-insensitive, so "cta cte" also matches "CTA CTE".
Option Compare Text

Imports MyResources = modVentas.My.Resources.Resources
Imports modEntities
Imports modFunciones.FuncUtiles
Imports modReportes
Imports modStock.ClsStock
Imports modServicios
Imports MySql.Data.MySqlClient
Imports modTesoreria

Partial Public Class FrmFacturaCliente
    Inherits Form

    ''' <summary>
    ''' Adds up the peso amounts of payments whose payment form type is "CTA CTE". It rejects the
    ''' invoice when the customer's limit is below the current balance plus that sum. Example: cupo
    ''' 10000, saldo 8000 and 2500 on account gives 10000 &lt; 10500, so it shows the message and
    ''' returns False; at exactly 10000 it passes.
    ''' </summary>
    Private Function ControlarCupoCtaCte() As Boolean

        With Cls.Factura

            Dim pagosCtaCte = .lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE").Sum(Function(x) x.ImportePesos)

            ' The balance is only looked up when at least one current-account payment exists, so
            ' invoices paid otherwise skip the query.
            If pagosCtaCte > 0 Then
                Dim saldoCtaCte = .Cliente.SaldoCtaCte(Nothing, Nothing, Date.MinValue, Date.MinValue)
                Dim limite = .Cliente.cupo

                If limite < saldoCtaCte + pagosCtaCte Then
                    MessageBox.Show("El cupo del cliente para Cuenta Corriente no es suficiente.")
                    Return False
                End If

            End If

        End With

        Return True

    End Function

    ''' <summary>
    ''' Allows a single open batch per fiscal controller. When the dialog returns OK, its Tag
    ''' carries the new fiscal_lote, which is added to the open list and bound to the combo.
    ''' </summary>
    Private Sub btnNuevoLoteFiscal_Click(sender As Object, e As EventArgs) Handles btnNuevoLoteFiscal.Click

        If Cls.Fiscal.LotesAbiertos.Count > 0 Then
            MessageBox.Show("Ya existe un lote abierto para esta controladora fiscal.")
        Else

            Dim frmLote As New FrmLoteFiscal(ClsVariablesSesion.Instancia, Nothing)
            If frmLote.ShowDialog() = DialogResult.OK Then

                Cls.Fiscal.LotesAbiertos.Add(frmLote.Tag)
                lblNroLoteFiscal.Text = CType(frmLote.Tag, fiscal_lote).nro_lote

                With cbxLoteFiscal
                    ' Clearing DataSource before assigning the same list again forces the combo to
                    ' rebind, so the batch just added shows up; the value and display members are
                    ' set before the list is attached.
                    .DataSource = Nothing
                    .ValueMember = "id"
                    .DisplayMember = "nro_lote"
                    .DataSource = Cls.Fiscal.LotesAbiertos
                    ' Selecting the new batch lets the selection handler below store it in
                    ' Cls.FiscalLote.
                    .SelectedItem = frmLote.Tag
                End With

            End If

        End If

    End Sub

    ''' <summary>
    ''' Keeps Cls.FiscalLote and the label matched to the combo. An empty selection clears both,
    ''' which then makes the batch validation fail.
    ''' </summary>
    Private Sub cbxLoteFiscal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxLoteFiscal.SelectedIndexChanged

        If cbxLoteFiscal.SelectedItem IsNot Nothing Then
            Cls.FiscalLote = cbxLoteFiscal.SelectedItem
            lblNroLoteFiscal.Text = Cls.FiscalLote.nro_lote
        Else
            Cls.FiscalLote = Nothing
            lblNroLoteFiscal.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' While the combo is enabled and nothing is selected, focus changes and ValidateChildren are
    ''' blocked. The error is shown next to the batch number label, not the combo; a disabled combo
    ''' always passes.
    ''' </summary>
    Private Sub cbxLoteFiscal_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxLoteFiscal.Validating

        If cbxLoteFiscal.Enabled AndAlso cbxLoteFiscal.SelectedItem Is Nothing Then
            erpError.SetError(lblNroLoteFiscal, "Abra un nuevo lote")
            e.Cancel = True
        Else
            erpError.SetError(lblNroLoteFiscal, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Same rule for the fiscal controller, but the combo must also be visible; a hidden controller
    ''' combo never blocks saving.
    ''' </summary>
    Private Sub cbxFiscal_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxFiscal.Validating
        If cbxFiscal.Enabled AndAlso cbxFiscal.Visible AndAlso cbxFiscal.SelectedItem Is Nothing Then
            erpError.SetError(cbxFiscal, "Indique la controladora fiscal")
            e.Cancel = True
        Else
            erpError.SetError(cbxFiscal, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Saves only the payments of the document. It does nothing, and shows no message, unless
    ''' validation passes and the difference is exactly zero.
    ''' </summary>
    Public Sub btnGuardarSoloPagos_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim OK As Boolean = False

        If Me.ValidateChildren() Then
            If CalcularDiferencia() = 0 Then

                If ControlarPagos(sender, e) = False Then Exit Sub

                ' The transaction has to be opened before the persist calls, because they and the
                ' Commit/Rollback work through Cls.gettrn.
                Cls.IniciarTrn()

                Try
                    Cls.PersistirLotesTarjetas()

                    Cls.PersistirFacturaSoloPagos()

                    Cls.gettrn.Commit()

                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    ' OK is set only after Commit, so the success message and Close run only when
                    ' the data was written.
                    OK = True

                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbCrLf & ex.Message)
                End Try


                If OK Then
                    MessageBox.Show("¡Alta exitosa!" & vbCrLf & "Los datos fueron dados de alta con exito", MyResources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Me.Close()
                End If
            End If
        End If

    End Sub

    Public Sub btnGuardar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnGuardar.Click
        ' Set before any check, so it stays True even when the save is later abandoned.
        Me.intentaGuardar = True
        Dim OK As Boolean = False
        Dim ok_NotaFiscalElectronica As Boolean = False

        ' Type "X" (or "x") skips the whole save silently.
        If cbxTipo.Text <> "X" Then
            ' ValidateChildren is combined bitwise with the row count: False yields 0, and True
            ' (-1) yields the count itself. The save goes on only when validation passes and the
            ' grid has at least one row.
            If Me.ValidateChildren And dgvLineas.RowCount Then
                If CalcularDiferencia() <> 0 Then
                    MessageBox.Show("Verifique que la diferencia a cobrar y a pagar sea CERO", "Diferencia", MessageBoxButtons.OK)
                    Exit Sub
                End If

                If ControlarPromociones() = False Then
                    Exit Sub
                End If

                If ControlarCupoCtaCte() = False Then Exit Sub

                ' For credit notes, TratarOrdenesDevueltas records which orders are fully returned
                ' before the product and delivery checks. If either check fails, the save stops
                ' before anything is written.
                If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                    TratarOrdenesDevueltas()
                    If TratarProductosDevueltos() = False Then Exit Sub
                    If ValidarDevolucionLineasConEntrega() = False Then Exit Sub
                End If

                ' The default button is No, so pressing Enter does not save.
                If MessageBox.Show(MyResources.CONFIRMACION_GUARDAR, MyResources.ATENCION, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    With Cls.Factura
                        .fecha = dtpFecha.Value
                        .Usuario = CType(cbxVendedor.SelectedItem, usuario)
                        .usuario_id = CType(CType(cbxVendedor.SelectedItem, usuario), entidad).id

                        .nro_factura = String.Concat(cbxPtoVta.Text, "-", CerosAIzq(txtNroFact.Text, 8))

                        .observacion = txtObservacion.Text
                        .tipo = cbxTipo.Text 'Solamente cuando va a imprimir el presupuesto
                        .vConsumidorFinal = chkConsumidorFinal.Checked

                        .pto_vta_id = cbxPtoVta.SelectedValue

                        .vencimiento = .vVencimientoFact
                        ' The observation print flag is stored as 1 or 0.
                        .setAdicional("imprimir_observaciones", IIf(chkObservaciones.Checked, 1, 0))

                    End With

                    ' The repeated-number check runs before the zero adjustment, so a rejected
                    ' number needs no undo.
                    If Cls.Factura.get_nroRepetido = False Then

                        ' From here on every abandoned path calls QuitarAjusteFacturaCero: a
                        ' failed printer check, a failed payment check or a rolled-back save. Only
                        ' a committed save keeps the adjustment.
                        If Cls.AjustarFacturaCero(True) = False Then
                            Exit Sub
                        End If

                        Try
                            ' Points of sale without the TIPO_FACTURA "E" additional ask the
                            ' fiscal interface whether it can print. Its exception text is shown
                            ' as a warning and the save stops.
                            If Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") = False Then
                                Cls.iFiscal.puedeImprimir(Cls.Factura)
                            End If
                        Catch ex As Exception
                            MessageBox.Show(ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Cls.QuitarAjusteFacturaCero()
                            Exit Sub
                        End Try

                        If ControlarPagos(sender, e) = False Then
                            Cls.QuitarAjusteFacturaCero()
                            Exit Sub
                        End If

                        If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                            ' Credit-note lines are linked to the original invoice lines before
                            ' the transaction opens.
                            Cls.VincularLineasFacturaNC()
                        End If

                        Cls.IniciarTrn()

                        Try
                            With Cls.Factura

                                Dim errstock As String

                                Cls.PersistirLotesTarjetas()

                                Cls.PersistirLoteFiscal()

                                'Si es nota de credito no controla el stock (se lo esta devolviendo)
                                If .tipo_factura <> "NOTA DE CREDITO" Then
                                    ' Stock handling is relaxed when the delivery-order box is
                                    ' checked or FacturaSinStock returns True. With Or,
                                    ' FacturaSinStock is called in both cases.
                                    Cls.PersistirFacturaVenta(IIf(chkOrdenEntrega.Checked Or FacturaSinStock(), True, False), , errstock)
                                ElseIf .tipo_factura = "NOTA DE CREDITO" Then

                                    ' The credit note cancels the delivery-order lines before it
                                    ' is written.
                                    Cls.AnularOrdenesEntregaLineas()

                                    Cls.PersistirNotaCredito(errstock)

                                    ' When lines come from orders and not from services, the
                                    ' orders the user chose to revert are put back to their
                                    ' previous state. Their ids come from TratarOrdenesDevueltas
                                    ' as text split on "|", so "12|15" gives 12 and 15; an empty
                                    ' value skips the step.
                                    If Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 And x.servicio_id = 0) Then
                                        Dim clsServicio As New ClsServicios
                                        Dim ordenes_devueltas_id = Cls.Factura.getAdicional("orden_devuelta_id")

                                        If Not String.IsNullOrWhiteSpace(ordenes_devueltas_id) Then
                                            Dim lista_ordenes_id = ordenes_devueltas_id.Split("|").Select(Function(x) CType(x.Trim, Int32)).ToList

                                            ' Grouping by orden_id yields one order object per id
                                            ' and leaves out cancelled orders, so each order is
                                            ' reverted once.
                                            Dim listOrdenes = Cls.Factura.lst_FacturaLinea.Where(Function(x) x.Orden IsNot Nothing AndAlso x.Orden.vAnulada = False AndAlso lista_ordenes_id.Exists(Function(o) o = x.orden_id)) _
                                       .GroupBy(Function(l) l.orden_id, _
                                                Function(orden_id, a) New With {.orden_id = orden_id, .Group = a}) _
                                       .Select(Function(a) a.Group.First.Orden).ToList

                                            For Each o In listOrdenes
                                                clsServicio.Orden = o
                                                clsServicio.VolverEstadoAnterior()
                                            Next

                                        End If
                                    End If

                                End If

                                ' On electronic points of sale, the number returned by
                                ' FacturaFiscal replaces nro_factura and is updated inside the
                                ' same transaction. Any error message is thrown, which rolls back
                                ' everything written above.
                                If Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                                    Dim iFiscalElectronica As New modFiscal.ClsFiscal
                                    If iFiscalElectronica.ControlarSiTieneFiscal(Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                                        Cls.Factura.nro_factura = iFiscalElectronica.FacturaFiscal(Cls.Factura)
                                        Cls.Factura.Update(Cls.getConn, Cls.gettrn)

                                        If iFiscalElectronica.oFiscalElectronica.Errmensaje IsNot Nothing Then
                                            Throw New Exception(iFiscalElectronica.oFiscalElectronica.Errmensaje)
                                        End If
                                    Else
                                        Throw New Exception(iFiscalElectronica.oFiscalElectronica.Errmensaje)
                                    End If
                                Else
                                    ' Fiscal printer path, chosen by tipo_factura. A credit note
                                    ' also passes the type and number of the invoice that its
                                    ' first line refers to through CredDeb.
                                    If Cls.Factura.Pto_vta.vEsFiscal AndAlso Cls.iFiscal.ControlarSiTieneFiscal(Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                                        If Cls.Factura.tipo_factura = "VENTA" Then
                                            Cls.iFiscal.FacturaFiscal(Cls.Factura)
                                        ElseIf Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                                            Cls.iFiscal.NotaCreditoFiscal(Cls.Factura, Cls.Factura.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.tipo, Cls.Factura.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.nro_factura)
                                        ElseIf Cls.Factura.tipo_factura = "NOTA DE DEBITO" Then
                                            Cls.iFiscal.NotaDebitoFiscal(Cls.Factura)
                                        End If

                                    End If
                                End If

                                ' The loaded quotation is marked as invoiced only when it belongs
                                ' to the same customer as the invoice.
                                If Cls.Presupuesto.id > 0 AndAlso Cls.Presupuesto.entidad_id = Cls.Factura.entidad_id Then
                                    Cls.UpdatePresupuestoFacturado()
                                End If

                                ' Commit comes last, so a failure in fiscal issuing or the
                                ' quotation update undoes all the writes.
                                Cls.gettrn.Commit()

                                Me.DialogResult = Windows.Forms.DialogResult.OK
                                OK = True

                            End With

                        Catch ex As Exception
                            Cls.gettrn.Rollback()
                            MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbCrLf & ex.Message, "Error al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End Try

                        If OK Then
                            ' E-commerce sending, printing and the banknote report happen only
                            ' after a successful commit and outside the transaction.
                            Cursor = Cursors.WaitCursor

                            '' Se envia la Informacion de las Ordenes de Trabajo al e-Commerce
                            modEcom.ClsAltaEcom.ProcesarVenta(Cls.Factura)
                            Cursor = Cursors.Default

                            MessageBox.Show("La Factura se ha Creado Correctamente" & vbCrLf, "Factura Guardada", MessageBoxButtons.OK, MessageBoxIcon.Information)

                            ' Non-fiscal points of sale print the sale report, or the purchase
                            ' description when the invoice is conciliado. Fiscal points of sale
                            ' print here only when they are electronic.
                            If Cls.Factura.Pto_vta.vEsFiscal = False Then

                                If Cls.Factura.conciliado = False Then
                                    Cls.ImprimirReporteComprobanteVenta(False, True)
                                Else
                                    Cls.PrintDescripcionDeCompraGarsania()
                                End If
                            Else
                                If Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                                    Cls.ImprimirReporteComprobanteVenta(False, True)
                                End If
                            End If

                            Dim frm As New FrmConsultaReports
                            Dim ListBilletes As New List(Of billete)

                            ' Banknotes from all payments are gathered into one report, which
                            ' opens only when there is at least one.
                            For Each pag As pago In Cls.Factura.lst_Pago.Where(Function(p) p.v_lst_Billete.Count > 0).ToList
                                ListBilletes.AddRange(pag.v_lst_Billete)
                            Next

                            If ListBilletes.Count > 0 Then
                                Dim rptBilletes As New rptBilletes(ClsVariablesSesion.Instancia)

                                rptBilletes.CargarDatos(ListBilletes, Cls.Factura)

                                frm.ReportViewer1.Report = rptBilletes
                                frm.ReportViewer1.RefreshReport()
                                frm.Show()

                            End If

                            Me.Close()
                        Else
                            ' A failed transaction leaves the form open and removes the
                            ' zero-invoice adjustment.
                            Cls.QuitarAjusteFacturaCero()
                        End If
                    Else
                        MessageBox.Show("El número de factura " & Cls.Factura.nro_factura & " ya se encuentra guardado en la base de datos. Debe seleccionar otro número", "Atención", MessageBoxButtons.OK)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub TratarOrdenesDevueltas()
        ' Clears any earlier answer, so a declined prompt leaves the orders unreverted.
        Cls.Factura.setAdicional("orden_devuelta_id", "")

        ' Only lines whose order belongs to the session's branch are considered.
        If Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 AndAlso x.Orden.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) Then
            Dim lst_OrdenesDevueltas As New List(Of orden)
            Dim totCantDevueltas As Decimal = 0
            Dim totCantLineasNC As Decimal = 0

            Dim lstOrdenes = Cls.Factura.lst_FacturaLinea.Where(Function(x) x.orden_id > 0 AndAlso x.Orden.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) _
       .GroupBy(Function(l) l.orden_id, _
                Function(orden_id, a) New With {.orden_id = orden_id, .Group = a}) _
       .Select(Function(a) a.Group.First.Orden).ToList

            For Each o In lstOrdenes
                ' An order counts as fully returned when its active work items plus active product
                ' quantities equal the credit-note quantity for that order. Example: 2 jobs + 3
                ' units = 5, and credit lines totalling 5 mark it as returned.
                totCantDevueltas = o.lst_OrdenTrabajo.FindAll(Function(x) x.vAnulado = False).Count() +
                                   o.lst_OrdenProducto_stk.FindAll(Function(x) x.vAnulado = False).Sum(Function(x) x.cantidad)
                totCantLineasNC = Cls.Factura.lst_FacturaLinea.FindAll(Function(x) x.orden_id = o.id).Sum(Function(x) x.cantidad)

                If totCantDevueltas = totCantLineasNC Then
                    lst_OrdenesDevueltas.Add(o)
                End If
            Next

            If lst_OrdenesDevueltas.Count > 0 Then
                'Orden Devuelta
                If MessageBox.Show("Las órdenes de trabajo Nro: " & String.Join(", ", lst_OrdenesDevueltas.Select(Function(x) x.nro_orden)) & " serán devueltas en su totalidad. ¿Desea volverlas al estado SUPERVISADA? Sus productos volverán al depósito de la orden.", "", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    Cls.Factura.setAdicional("orden_devuelta_id", lst_OrdenesDevueltas.Select(Function(x) CStr(x.id)).ToArray)
                End If
            End If
        End If
    End Sub

End Class
