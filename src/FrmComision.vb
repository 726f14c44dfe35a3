''' <summary>
''' Las comisiones: con <c>modificar</c> se editan en la grilla y se guardan al aceptar; con <c>seleccionar</c>, al
''' aceptar la comisión elegida queda en Tag.
''' </summary>
Public Class FrmComision
    Inherits Form

    Private ReadOnly modificar As Boolean
    Private ReadOnly seleccionar As Boolean
    ''' <summary>
    ''' Full-row, single selection makes CurrentRow the one commission that Aceptar returns in
    ''' selection mode.
    ''' </summary>
    Private WithEvents dgvComisiones As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToAddRows = False,
                                                            .AllowUserToDeleteRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar", .Dock = DockStyle.Bottom}

    Public Sub New(modificar As Boolean, seleccionar As Boolean)
        Me.modificar = modificar
        Me.seleccionar = seleccionar
        Text = "Comisiones"
        Size = New Size(560, 400)
        StartPosition = FormStartPosition.CenterParent
        dgvComisiones.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Nombre", .DataPropertyName = "nombre", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
        dgvComisiones.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Período", .DataPropertyName = "periodo"})
        dgvComisiones.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Porcentaje", .DataPropertyName = "porcentaje"})
        dgvComisiones.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Fijo", .DataPropertyName = "fijo"})
        dgvComisiones.ReadOnly = Not modificar
        ' The grid binds straight to the shared lstComision, so edits change those objects in
        ' memory before anything is saved.
        dgvComisiones.DataSource = ClsEnumerados.Instancia.lstComision
        Controls.Add(dgvComisiones)
        Controls.Add(btnAceptar)
        AcceptButton = btnAceptar
    End Sub

    Private Sub dgvComisiones_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvComisiones.CellValueChanged
        ' A negative row index is the header row, which has no bound commission.
        If e.RowIndex < 0 Then Exit Sub
        Dim c = DirectCast(dgvComisiones.Rows(e.RowIndex).DataBoundItem, comision)
        ' A row marked "N" keeps that mark. Any other edited row becomes "U", which is what
        ' Aceptar looks for.
        If c.EstadoFila <> "N" Then c.EstadoFila = "U"
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If modificar Then
            Dim ses = ClsVariablesSesion.Instancia
            ses.IniciarTrn()
            Try
                ' Only rows marked "U" are written, and all of them go in one transaction.
                For Each c In ClsEnumerados.Instancia.lstComision.Where(Function(x) x.EstadoFila = "U")
                    c.Update(ses.getConn, ses.getTrn)
                Next
                ses.getTrn.Commit()
            Catch ex As Exception
                ' On any failure nothing is kept, and the form stays open with no DialogResult.
                ses.getTrn.Rollback()
                MessageBox.Show("No se pudieron guardar las comisiones." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End Try
        End If
        If seleccionar Then
            ' With no current row the form does not close, so Tag is never left unset after an OK.
            If dgvComisiones.CurrentRow Is Nothing Then Exit Sub
            Tag = dgvComisiones.CurrentRow.DataBoundItem
        End If
        ' This is reached with neither flag set too, closing with OK.
        DialogResult = DialogResult.OK
    End Sub
End Class
