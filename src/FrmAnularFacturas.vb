' Voids a range of invoice numbers for a chosen point of sale, invoice type and date. Load fills
' both combos. Leaving either number box pads its text and re-runs the range check. Anular runs
' that check again, asks for confirmation and hands everything to Cls.GenerarYAnularFacturas.
Imports System.Windows.Forms
Imports modEntities
Imports modFunciones

Public Class FrmAnularFacturas
    Dim Cls As New ClsFacturaVta
    Private Sub FrmAnularFacturas_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim estilo As New modEstilos.ClsEstilo(Nothing)
        estilo.AplicarEstilo(Me, False)
        ' The chosen date may be at most one month after ClsMain.FechaHoy.
        dtpFecha.MaxDate = ClsMain.FechaHoy.AddMonths(1)
        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vNro"
            ' Only points of sale flagged conciliado and not fiscal are offered.
            .DataSource = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(pt) pt.conciliado And Not pt.vEsFiscal).ToList
        End With
        cbxTipo.DataSource = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, "RESPONSABLE INSCRIPTO", False, False, True, True, True)
    End Sub
    Private Sub txtNro_Leave(sender As System.Object, e As System.EventArgs) Handles txtNroHasta.Leave, txtNroDesde.Leave
        Dim txt As TextBox = CType(sender, TextBox)
        ' The text is reformatted before validation, so the check sees the stored form.
        txt.Text = FuncUtiles.CerosAIzq(txt.Text, 8, "0", True)
        ' Called directly so the error icon refreshes on leaving a box; the Cancel flag is
        ' discarded here, so focus is not held (the range is checked again on Anular).
        txtNro_Validating(sender, New System.ComponentModel.CancelEventArgs)
    End Sub
    Private Sub cbxPtoVta_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbxPtoVta.SelectedIndexChanged
        lblPtoVta.Text = cbxPtoVta.Text & " -"
    End Sub

    Private Sub txtNro_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs)
        ' Both boxes are cleared first so an old error vanishes once the range is corrected.
        ErrorProvider1.SetError(txtNroHasta, Nothing)
        ErrorProvider1.SetError(txtNroDesde, Nothing)
        ' OrElse short-circuits, so CInt runs only on numeric text. For example, 5 to 3 fails, 0
        ' to 4 fails, and 3 to 3 passes.
        If Not IsNumeric(txtNroDesde.Text) OrElse Not IsNumeric(txtNroHasta.Text) OrElse _
            CInt(txtNroHasta.Text) < CInt(txtNroDesde.Text) OrElse CInt(txtNroDesde.Text) = 0 _
        Then
            ErrorProvider1.SetError(txtNroHasta, "El número de inicio debe ser anterior o igual al de fin, y distinto de cero.")
            e.Cancel = True
        End If
    End Sub

    Private Sub btnAnular_Click(sender As Object, e As System.EventArgs) Handles btnAnular.Click
        ' The range check runs again before asking; the confirmation defaults to No.
        Dim rango As New System.ComponentModel.CancelEventArgs
        txtNro_Validating(sender, rango)
        If Not rango.Cancel AndAlso MessageBox.Show("¿Está seguro de que desea anular las facturas indicadas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            ' The type is passed as its display text and the point of sale as the selected pto_vta
            ' object.
            Cls.GenerarYAnularFacturas(cbxTipo.Text, CType(cbxPtoVta.SelectedItem, pto_vta), CInt(txtNroDesde.Text), CInt(txtNroHasta.Text), dtpFecha.Value, txtMotivoAnulacion.Text)
            ' Focus returns to the start box for entering another range.
            txtNroDesde.Select()
        End If
    End Sub
End Class
