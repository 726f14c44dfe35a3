' Lists the CAI codes from the shared ClsEnumerados list, filters them by number as the user types
' and shows the selected code's lines in a second grid. Cls.cai holds the current selection, which
' is set by the selection handler and read by the context menu and the Modificar button. Add and
' modify open FrmCaiAltaModificar through ClsPermisos.loadForm, and only an OK result clears the
' cached list and reloads the grid.
Imports modEntities
Imports modEstilos
Imports modPermisos

Public Class FrmCai

    Private ClsEst As ClsEstilo
    Private Cls As ClsCAI

    Private Sub FrmCAI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEst = New ClsEstilo(ClsVariablesSesion.Instancia)
        ClsEst.AplicarEstilo(Me, False)

        Cls = New ClsCAI
        Dim tt As New ToolTip
        tt.SetToolTip(tbxBuscar, "Busca por Nro. de CAI")

        RefrescarLstCai(True)
        tbxBuscar.Focus()
    End Sub

    Private Sub RefrescarLstCai(flagRefrescarEnumerados As Boolean)
        ' Only add and modify pass True; typing reuses the list already held in ClsEnumerados.
        If flagRefrescarEnumerados Then ClsEnumerados.Instancia.lstCai = Nothing
        If tbxBuscar.Text.Length > 0 Then
            ' The match ignores case and trims the search text, so typing "a1 " finds a code whose
            ' nro is "xa12".
            dgvCai.DataSource = New SortList(Of cai)(ClsEnumerados.Instancia.lstCai.FindAll(Function(x) x.nro.ToUpper.Contains(tbxBuscar.Text.ToUpper.Trim)))
        Else
            dgvCai.DataSource = New SortList(Of cai)(ClsEnumerados.Instancia.lstCai)
        End If
        ' SelectionChanged only refreshes the detail grid and the selected code while rows exist, so
        ' an empty result (a filter, or the last code deleted) would otherwise leave the previous
        ' code's lines on screen and Modificar open on it.
        If dgvCai.RowCount = 0 Then
            dgvCaiLinea.DataSource = New List(Of cai_linea)
            Cls.cai = Nothing
        End If
    End Sub

    Private Sub dgv_SelectionChanged(sender As Object, e As EventArgs) Handles dgvCai.SelectionChanged
        If dgvCai.RowCount > 0 Then
            If dgvCai.CurrentRow IsNot Nothing Then
                ' DataBoundItem is the cai object in the bound list, and Modificar later passes
                ' that same object to the edit form.
                Cls.cai = dgvCai.CurrentRow.DataBoundItem
                dgvCaiLinea.DataSource = New SortList(Of cai_linea)(Cls.cai.lstCaiLinea)
            End If
        End If
    End Sub

    Private Sub cmsCai_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCai.Opening
        For Each tsmi As ToolStripItem In cmsCai.Items
            tsmi.Enabled = False
        Next
        ' Every menu item starts disabled, and then only Modificar is turned back on, when the
        ' selected code has an id above zero.
        If Cls.cai.id > 0 Then
            btnModificar.Enabled = True
        End If
    End Sub

    Private Sub btnAgregarCAI_Click_1(sender As Object, e As EventArgs) Handles btnAgregarCAI.Click
        Using form As Form = ClsPermisos.loadForm(New FrmCaiAltaModificar, True)
            If form.ShowDialog() = DialogResult.OK Then
                RefrescarLstCai(True)
            End If
        End Using
    End Sub

    Private Sub btnModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        Using form As Form = ClsPermisos.loadForm(New FrmCaiAltaModificar(Cls.cai), True)
            If form.ShowDialog() = DialogResult.OK Then
                RefrescarLstCai(True)
            End If
        End Using
    End Sub

    Private Sub tbxBuscar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbxBuscar.KeyPress
        If e.KeyChar = ChrW(Keys.Return) Then
            ' Enter filters the list and then moves focus to the grid so the user can pick a row.
            RefrescarLstCai(False)
            dgvCai.Focus()
        End If
    End Sub

    Private Sub tbxBuscar_KeyUp(sender As Object, e As KeyEventArgs) Handles tbxBuscar.KeyUp
        ' Runs after every key, so the grid follows the text as it is typed.
        RefrescarLstCai(False)
    End Sub
End Class
