' Handles the payment, fiscal-lot, invoice-number and payments-only save actions of the
' credit/debit note form. Every change to a payment edits `Cls.Factura.lst_Pago` and then follows
' the same steps: rebind `bgsPagos`, reapply card interest, then call `actualizarLineas`.
' Rebinding fires `DataBindingComplete`, which recalculates `TotalPago`. `CalcularDiferencia`
' compares that total with `TotalPedido`, and saving is only allowed when the difference is 0.
' `Option Compare Text` makes `=` string comparisons such as `"X"` or `"SI"` case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modTesoreria
Imports modPermisos

Partial Public Class FrmNotaCD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Edits the payment in the current row. If the invoice comes from a prefactura (`Prefactura.id
    ''' &gt; 0`) and is not a prefactura itself, it opens `FrmPagoFactura` with the payment's own
    ''' amount. Otherwise it opens `FrmPago` with the current difference. `And` evaluates both
    ''' operands, so `Prefactura` must not be Nothing here.
    ''' </summary>
    Private Sub btnModificarPago_Click(sender As Object, e As EventArgs) Handles btnModificarPago.Click
        If Me.dgvPago.CurrentRow IsNot Nothing Then
            Cls.Pago = dgvPago.CurrentRow.DataBoundItem
            Dim FPago As Form
            If Cls.Factura.Prefactura.id > 0 And Cls.Factura.v_isPreFactura = False Then
                FPago = New FrmPagoFactura(ClsVariablesSesion.Instancia, Cls.Pago, Cls.Pago.importe, True)
                With CType(FPago, FrmPagoFactura)
                    If Cls.Factura.v_isPreFactura Then
                        ' The "SI" check runs first, so it wins over "NO". For example, one
                        ' payment marked "SI" and one marked "NO" gives `True`. If no payment has
                        ' either value, `Conciliado` is left as Nothing.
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
            Else
                ' Calling `CalcularDiferencia` also refreshes the difference label. The dialog
                ' receives the rounded amount still pending at this moment.
                FPago = New FrmPago(Cls.Factura, Cls.Pago, CalcularDiferencia, True, 1)
                With CType(FPago, FrmPago)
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

            End If
            FPago.MdiParent = Nothing
            With CType(FPago, FrmPago)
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
            ' `ResetBindings` shows the edited payment in the grid and, through
            ' `DataBindingComplete`, recalculates totals before card interest is reapplied. The
            ' `Try/Finally` turns `recalcularPagosCredito` back on even if `actualizarLineas`
            ' throws, so credit payments are not left without recalculation.
            If FPago.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Cls.AdecuarImportePago()
                bgsPagos.ResetBindings(False)
                Cls.AplicarInteresesTarjeta()
                recalcularPagosCredito = False
                Try
                    actualizarLineas()
                Finally
                    recalcularPagosCredito = True
                End Try
            End If

        End If
    End Sub
    Private Sub btnEliminarPago_Click(sender As Object, e As EventArgs) Handles btnEliminarPago.Click
        ' For an invoice that comes from a prefactura, removal needs the named permission. Because
        ' of `AndAlso`, the authorization dialog only appears when the user lacks it. The method
        ' stops unless that dialog returns OK.
        If Me.dgvPago.SelectedRows.Count > 0 Then
            If Cls.Factura.Prefactura.id > 0 And Cls.Factura.v_isPreFactura = False Then
                Dim FAutorizado As New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PAGO DE PREFACTURA", "")
                If Not usuario_autorizado.EstaAutorizado("MODIFICAR PAGO DE PREFACTURA", 0) AndAlso FAutorizado.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
            End If
            ' The bound items are gathered first and removed in a second loop. This way the
            ' enumeration of `SelectedRows` finishes before the payment list changes. Rows with no
            ' bound item are skipped.
            Dim aEliminados As New List(Of Object)
            For Each row As DataGridViewRow In Me.dgvPago.SelectedRows
                If row.DataBoundItem IsNot Nothing Then
                    aEliminados.Add(row.DataBoundItem)
                End If
            Next
            For Each eliminado As Object In aEliminados
                Cls.Factura.lst_Pago.Remove(eliminado)
            Next
            bgsPagos.ResetBindings(False)
            Cls.AplicarInteresesTarjeta()
            recalcularPagosCredito = False
            Try
                actualizarLineas()
            Finally
                recalcularPagosCredito = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs after every `ResetBindings` on `bgsPagos`, so the payment totals and the difference
    ''' always match the list just shown.
    ''' </summary>
    Private Sub dgvPago_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPago.DataBindingComplete
        CalcularTotalPago()
    End Sub

    ''' <summary>
    ''' Adds a change ("vuelto") payment. It is allowed through the permission or, failing that,
    ''' through a successful `FrmAutorizar`. The dialog receives the absolute difference: an
    ''' overpayment that leaves a difference of -150 opens it with 150.
    ''' </summary>
    Private Sub VueltoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles btnVuelto.Click
        Dim FAutorizado As New FrmAutorizar(ClsVariablesSesion.Instancia, "AREGAR VUELTO", "")
        If usuario_autorizado.EstaAutorizado("AREGAR VUELTO", "Autoriza al usuario a agregar vuelto en la factura o recibo.", 0) OrElse FAutorizado.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim FPago As New FrmPago(ClsVariablesSesion.Instancia, Math.Abs(CalcularDiferencia), True)
            FPago.MdiParent = Nothing
            With CType(FPago, FrmPago)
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
            If FPago.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The payment built by the dialog comes back in `Tag`. A change payment has its
                ' amount forced negative, for example 150 becomes -150, so it lowers `TotalPago`
                ' and brings the difference toward 0.
                With CType(FPago.Tag, pago)
                    If .vuelto Then
                        .importe = Math.Abs(.importe) * (-1)
                    End If
                End With
                Cls.Factura.lst_Pago.Add(FPago.Tag)
                bgsPagos.ResetBindings(False)
                Cls.AplicarInteresesTarjeta()
                ' Unlike edit and delete, this call keeps `recalcularPagosCredito` on while
                ' `actualizarLineas` runs.
                actualizarLineas()
            End If
        End If
    End Sub

    Private Sub btnNuevoLoteFiscal_Click(sender As Object, e As EventArgs) Handles btnNuevoLoteFiscal.Click
        ' Only one open lot is allowed per fiscal controller. A second open lot is refused before
        ' the dialog is shown.
        If Cls.Fiscal.LotesAbiertos.Count > 0 Then
            MessageBox.Show("Ya existe un lote abierto para esta controladora fiscal.")
            Exit Sub
        End If
        Dim FAbrirLotesFiscal As New FrmLoteFiscal(ClsVariablesSesion.Instancia, Nothing)
        If FAbrirLotesFiscal.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Cls.Fiscal.LotesAbiertos.Add(FAbrirLotesFiscal.Tag)
            lblNroLoteFiscal.Text = CType(FAbrirLotesFiscal.Tag, fiscal_lote).nro_lote
            ' `DataSource` is cleared before the same list is assigned again, so the combo
            ' rebuilds its items and includes the lot just added. Setting `SelectedItem` raises
            ' `SelectedIndexChanged`, which stores the lot in `Cls.FiscalLote`.
            With cbxLoteFiscal
                .DataSource = Nothing
                .ValueMember = "id"
                .DisplayMember = "nro_lote"
                .DataSource = Cls.Fiscal.LotesAbiertos
                .SelectedItem = FAbrirLotesFiscal.Tag
            End With
        End If
    End Sub
    ''' <summary>
    ''' Keeps `Cls.FiscalLote` and its label in step with the combo. An empty selection clears both.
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
    Private Sub cbxLoteFiscal_Validating(sender As Object, e As CancelEventArgs) Handles cbxLoteFiscal.Validating
        ' Checked only while the fiscal panel is shown and the combo is enabled. Cancelling keeps
        ' the focus here and makes `ValidateChildren` return False, which blocks the save.
        If Not spcFiscalPagos.Panel1Collapsed AndAlso cbxLoteFiscal.Enabled AndAlso cbxLoteFiscal.SelectedItem Is Nothing Then
            erpError.SetError(lblNroLoteFiscal, "Abra un nuevo lote")
            e.Cancel = True
        Else
            erpError.SetError(lblNroLoteFiscal, Nothing)
        End If
    End Sub

    Private Sub cbxFiscal_Validating(sender As Object, e As CancelEventArgs) Handles cbxFiscal.Validating
        ' Uses the same conditions as the lot check, but the error appears next to the controller
        ' combo itself.
        If Not spcFiscalPagos.Panel1Collapsed AndAlso cbxFiscal.Enabled AndAlso cbxFiscal.SelectedItem Is Nothing Then
            erpError.SetError(cbxFiscal, "Indique la controladora fiscal")
            e.Cancel = True
        Else
            erpError.SetError(cbxFiscal, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Takes the invoice total into both `Total` and `TotalPedido`, then refreshes the difference
    ''' so the label reflects the new total.
    ''' </summary>
    Private Function CalcularTotalFactura() As Decimal
        Total = Cls.Factura.v_TotalFactura
        lblTotalFactura.Text = String.Format("Total: {0:c}", Total)
        TotalPedido = Total
        CalcularDiferencia()
        Return Total
    End Function

    ''' <summary>
    ''' `TotalIntereses` is reset before the loop, so repeated calls do not add up. With no
    ''' payments, both totals are 0. Each payment adds its total and its surcharge in pesos.
    ''' </summary>
    Private Function CalcularTotalPago() As Decimal
        Dim tot As Decimal
        TotalIntereses = 0
        For Each oPago As pago In Cls.Factura.lst_Pago
            tot += oPago.v_total
            TotalIntereses += oPago.vRecargoPesos
        Next
        lblFinanciacion.Text = String.Format("Financiación: {0:c}", TotalIntereses)
        lblTotalPago.Text = String.Format("Total Pesos: {0:c}", tot)
        TotalPago = tot
        CalcularDiferencia()
        Return tot
    End Function
    ''' <summary>
    ''' The difference is rounded to 2 decimals only for the colour and the return value; the label
    ''' shows the unrounded value. For example, 1000.004 - 1000 = 0.004 rounds to 0, which shows
    ''' green and returns 0. That passes the `= 0` check when saving.
    ''' </summary>
    Protected Function CalcularDiferencia() As Decimal
        Dim Dif As Decimal = TotalPedido - TotalPago
        lblDiferencia.Text = String.Format("Diferencia: {0:c}", Dif)
        If Math.Round(Dif, 2) = 0 Then
            modEstilos.ClsEstilo.AplicarPropiedad(lblDiferencia, "ForeColor", "SEMAFORO_VERDE")
        Else
            modEstilos.ClsEstilo.AplicarPropiedad(lblDiferencia, "ForeColor", "SEMAFORO_ROJO")
        End If
        Return Math.Round(Dif, 2)
    End Function
    ''' <summary>
    ''' Clicking the padlock toggles the lock: an enabled number gets locked, and a locked one asks
    ''' for unlocking.
    ''' </summary>
    Private Sub pbxAutorizarNroFactura_Click(sender As Object, e As EventArgs) Handles pbxAutorizarNroFactura.Click
        If Me.txtNroFact.Enabled Then
            BloquearNroFactura(True)
        Else
            BloquearNroFactura(False)
        End If
    End Sub
    ''' <summary>
    ''' The requested state can be overridden. A fiscal point of sale with a fiscal point id always
    ''' forces the lock, because the printer sets the number. Unlocking needs the permission or an
    ''' OK from `FrmAutorizar`; if both fail, nothing changes. A selected point of sale is required,
    ''' since its properties are read without a Nothing check.
    ''' </summary>
    Private Sub BloquearNroFactura(valor As Boolean)
        Dim ptovta As pto_vta = cbxPtoVta.SelectedItem
        If ptovta.vEsFiscal AndAlso ptovta.PtoVtaFiscal.pto_vta_id > 0 Then
            valor = True
        End If
        If valor Then
            Me.txtNroFact.Enabled = False
            Me.pbxAutorizarNroFactura.Image = My.Resources.Resources.lock
            If ptovta.vEsFiscal AndAlso ptovta.PtoVtaFiscal.pto_vta_id > 0 Then
                ToolTip1.SetToolTip(Me.txtNroFact, "El Nro de factura lo coloca la impresora fiscal")
                ToolTip1.SetToolTip(Me.pbxAutorizarNroFactura, "No se puede cambiar el Nro de factura de la impresora fiscal")
            Else
                ToolTip1.SetToolTip(Me.txtNroFact, "Sólo con autorización se puede cambiar el Nro de factura")
                ToolTip1.SetToolTip(Me.pbxAutorizarNroFactura, "Presione para habilitar el Nro de factura")
            End If
        Else
            Dim FAutorizado As New FrmAutorizar(ClsVariablesSesion.Instancia, "CAMBIAR NRO FACTURA VENTA", "")
            If usuario_autorizado.EstaAutorizado("CAMBIAR NRO FACTURA VENTA", "Permite cambiar el número de factura sugerido por el sistema.", 0) OrElse FAutorizado.ShowDialog = Windows.Forms.DialogResult.OK Then
                Me.txtNroFact.Enabled = True
                Me.pbxAutorizarNroFactura.Image = My.Resources.Resources.lock_open
                ToolTip1.SetToolTip(Me.txtNroFact, "Se habilitó el Nro de factura")
                ToolTip1.SetToolTip(Me.pbxAutorizarNroFactura, "Presione para volver a bloquear el Nro de factura")
            End If
        End If
        ' For type "X", which also matches "x" under text comparison, the tooltips are cleared
        ' whatever state was chosen above.
        If Me.cbxTipo.Text = "X" Then
            ToolTip1.SetToolTip(Me.txtNroFact, "")
            ToolTip1.SetToolTip(Me.pbxAutorizarNroFactura, "")
        End If
    End Sub

    ''' <summary>
    ''' Saves only the payments. It requires, in order: all controls validated, a difference of
    ''' exactly 0 after rounding, a confirmation whose default button is No, and `ControlarPagos`
    ''' returning True.
    ''' </summary>
    Public Sub btnGuardarSoloPagos_Click(sender As Object, e As EventArgs)
        Dim ok As Boolean = False
        If Me.ValidateChildren Then
            If CalcularDiferencia() = 0 Then
                '/* Confirmación que quiere guardar los datos*/
                If MessageBox.Show("¿Está seguro de que desea guardar los datos?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then
                    Exit Sub
                End If
                If Not ControlarPagos(sender, e) Then
                    Exit Sub
                End If
                '/* Iniciar la transacción*/

                Cls.IniciarTrn()
                ' Card lots, payments and the electronic invoice number are all written inside the
                ' one transaction opened by `IniciarTrn`. Any exception rolls all of them back
                ' together.
                Try
                    PersistirLotesTarjetas()
                    Cls.PersistirFacturaSoloPagos()
                    ' For an electronic-invoice point of sale, the number comes from
                    ' `FacturaFiscal` and is written in the same transaction. An error message,
                    ' even after a number was returned, throws and undoes the whole save.
                    If Cls.Factura.Pto_vta.v_FEWebService Then
                        Dim fiscal As New modFiscal.ClsFiscal
                        If fiscal.ControlarSiTieneFiscal(Cls.Factura.Pto_vta.PtoVtaFiscal) Then
                            Cls.Factura.nro_factura = fiscal.FacturaFiscal(Cls.Factura)
                            Cls.Factura.Update(Cls.getConn, Cls.gettrn)
                            If Not fiscal.oFiscalElectronica.Errmensaje Is Nothing Then
                                Throw New Exception(fiscal.oFiscalElectronica.Errmensaje)
                            End If
                        Else
                            Throw New Exception(fiscal.oFiscalElectronica.Errmensaje)
                        End If
                    End If
                    Cls.gettrn.Commit()
                    DialogResult = Windows.Forms.DialogResult.OK
                    ok = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbNewLine & ex.Message)
                End Try
                ' The success message, the electronic invoice report and closing the form all
                ' happen only after a commit. After a rollback the form stays open with its data.
                If ok Then
                    MessageBox.Show("¡Alta exitosa!" & vbNewLine & "Los datos fueron dados de alta con exito", My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    If Cls.Factura.Pto_vta.v_FEWebService Then
                        Dim FReporte As New modReportes.FrmConsultaReports
                        Dim reporte As New modReportes.rptFacturaElectronica
                        reporte.CargarDatos(Cls.Factura)
                        FReporte.ReportViewer1.Report = reporte
                        FReporte.ReportViewer1.RefreshReport()
                        FReporte.Show()
                    End If
                    Me.Close()

                End If
            End If
        End If
    End Sub
End Class
