' Keeps the shared cai list from ClsEnumerados in the top grid, filtered by the search box, and
' shows the lines of the current row in the lower grid. Cls.cai holds that current record for the
' context menu and the modify button. Adding or modifying opens FrmCaiAltaModificar as a dialog,
' and only an OK result rebuilds the list.
Imports modPermisos.ClsPermisos
Imports modEntities

Public Class FrmCai

    Private ClsEst As modEstilos.ClsEstilo
    Private Cls As ClsCAI

    Private Sub FrmCAI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEst = New modEstilos.ClsEstilo(ClsVariablesSesion.Instancia)
        ClsEst.AplicarEstilo(Me, False)
        Cls = New ClsCAI
        Dim ttBuscar As ToolTip = New ToolTip()
        ttBuscar.SetToolTip(Me.tbxBuscar, "Busca por Nro. de CAI")
        RefrescarLstCai(True)
        tbxBuscar.Focus()
    End Sub

    ''' <summary>
    ''' After a dialog saves, callers pass True so the shared list is discarded before it is read
    ''' below; search keystrokes pass False and reuse it.
    ''' </summary>
    Private Sub RefrescarLstCai(flagRefrescarEnumerados As Boolean)
        If flagRefrescarEnumerados Then
            ClsEnumerados.Instancia.lstCai = Nothing
        End If
        ' Matching is a case-insensitive substring test on nro with the search text trimmed, so "
        ' ab " becomes "AB" and matches "XAB12".
        If tbxBuscar.Text.Length > 0 Then
            dgvCai.DataSource = New SortList(Of cai)(ClsEnumerados.Instancia.lstCai.FindAll(Function(x) x.nro.ToUpper().Contains(tbxBuscar.Text.ToUpper().Trim())))
        Else
            dgvCai.DataSource = New SortList(Of cai)(ClsEnumerados.Instancia.lstCai)
        End If
        ' With no rows, the detail grid and Cls.cai are emptied so no earlier selection remains
        ' for the modify action.
        If dgvCai.RowCount = 0 Then
            dgvCaiLinea.DataSource = New List(Of cai_linea)
            Cls.cai = Nothing
        End If
    End Sub

    Private Sub dgv_SelectionChanged(sender As Object, e As EventArgs) Handles dgvCai.SelectionChanged
        If dgvCai.RowCount > 0 Then
            If dgvCai.CurrentRow IsNot Nothing Then
                Cls.cai = dgvCai.CurrentRow.DataBoundItem
                dgvCaiLinea.DataSource = New SortList(Of cai_linea)(Cls.cai.lstCaiLinea)
            End If
        End If
    End Sub

    Private Sub cmsCai_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCai.Opening
        For Each Item As ToolStripItem In cmsCai.Items
            Item.Enabled = False
        Next
        ' Every menu item starts disabled, and modify is enabled only for a selected record with a
        ' positive id.
        If Cls.cai IsNot Nothing AndAlso Cls.cai.id > 0 Then
            btnModificar.Enabled = True
        End If
    End Sub

    Private Sub btnAgregarCAI_Click_1(sender As Object, e As EventArgs) Handles btnAgregarCAI.Click
        Dim frm As New Form
        frm = loadForm(New FrmCaiAltaModificar(), True)
        ' Any result other than OK leaves the grid as it was.
        If frm.ShowDialog() = DialogResult.OK Then
            RefrescarLstCai(True)
        End If
        frm.Dispose()
    End Sub

    Private Sub btnModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        Dim frm As New Form
        frm = loadForm(New FrmCaiAltaModificar(Cls.cai), True)
        If frm.ShowDialog() = DialogResult.OK Then
            RefrescarLstCai(True)
        End If
        frm.Dispose()
    End Sub

    Private Sub tbxBuscar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbxBuscar.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            RefrescarLstCai(False)
            dgvCai.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Refilters after every key release, so Enter filters once here and once in KeyPress.
    ''' </summary>
    Private Sub tbxBuscar_KeyUp(sender As Object, e As KeyEventArgs) Handles tbxBuscar.KeyUp
        RefrescarLstCai(False)
    End Sub

End Class
