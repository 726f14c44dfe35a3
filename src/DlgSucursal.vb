' A dialog that shows the sucursal entries from ClsEnumerados.Instancia.lst_Sucursal, leaving out
' any whose id appears in the optional list, and returns the double-clicked one in Tag with an OK
' result.
Imports modEntities

Public Class DlgSucursal
    Private bgsSucursal As New BindingSource
    Private black As List(Of sucursal)

    Public Sub New(ByVal VariableSesion As ClsVariablesSesion, Optional blackList As List(Of sucursal) = Nothing)
        InitializeComponent()
        ' Assigns the shared session instance, so every later reader of
        ' ClsVariablesSesion.Instancia sees this session.
        ClsVariablesSesion.Instancia = VariableSesion
        black = blackList
    End Sub

    Private Sub DlgSucursal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        dgvSucursal.AutoGenerateColumns = False
        dgvSucursal.DataSource = bgsSucursal
        ' Exclusion matches by id, not reference; a Nothing list shows every entry.
        bgsSucursal.DataSource = ClsEnumerados.Instancia.lst_Sucursal.Where(Function(s) black Is Nothing OrElse Not black.Select(Function(b) b.id).Contains(s.id)).Select(Function(s) s).ToList
    End Sub

    Private Sub dgvSucursal_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvSucursal.CellDoubleClick
        If dgvSucursal.SelectedRows.Count > 0 Then
            ' The binding position follows the grid's current row, so Tag gets that row's
            ' sucursal.
            Me.Tag = bgsSucursal(bgsSucursal.Position)
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

End Class
