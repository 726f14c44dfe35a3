Imports modEntities

''' <summary>Elige una cuenta contable del plan de cuentas. La elegida queda en Tag.</summary>
Public Class DlgCuenta
    Inherits Form

    Private txtBuscar As New TextBox With {.Width = 260}
    ''' <summary>
    ''' With AutoGenerateColumns off, the grid shows only the two columns added in the constructor.
    ''' </summary>
    Private WithEvents dgvCuentas As New DataGridView With {.Width = 480, .Height = 300, .AutoGenerateColumns = False, .ReadOnly = True,
                                                            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
                                                            .AllowUserToAddRows = False, .RowHeadersVisible = False}
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar"}
    Private WithEvents btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}

    Public Sub New(ses As ClsVariablesSesion)
        Text = "Elegir cuenta"
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        FormBorderStyle = FormBorderStyle.FixedDialog
        ' DataPropertyName binds each column to the id or descripcion of the account objects that
        ' Filtrar supplies.
        dgvCuentas.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "id", .HeaderText = "Cuenta", .Width = 80})
        dgvCuentas.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = "descripcion", .HeaderText = "Descripción", .Width = 360})
        Dim botones As New FlowLayoutPanel With {.AutoSize = True}
        botones.Controls.AddRange({btnAceptar, btnCancelar})
        Dim todo As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .Padding = New Padding(8)}
        todo.Controls.AddRange({txtBuscar, dgvCuentas, botones})
        Controls.Add(todo)
        ' Enter triggers Aceptar and Escape triggers Cancelar.
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        ' Every change to the search text refilters the list. The call right after fills the grid
        ' with all accounts before anything is typed.
        AddHandler txtBuscar.TextChanged, Sub() Filtrar()
        Filtrar()
    End Sub

    Private Sub Filtrar()
        Dim t = txtBuscar.Text.Trim.ToUpper
        ' An account matches when the text is empty, appears anywhere in its upper-cased
        ' description, or equals its id exactly. Typing "41" lists account 41 but not 410, unless
        ' "41" occurs in 410's description.
        dgvCuentas.DataSource = ClsEnumerados.Instancia.Cuentas.Where(Function(c) t = "" OrElse c.descripcion.ToUpper.Contains(t) OrElse c.id.ToString = t).ToList
    End Sub

    Private Sub Elegir() Handles btnAceptar.Click, dgvCuentas.CellDoubleClick
        ' There is nothing to choose when the filter leaves the grid empty.
        If dgvCuentas.CurrentRow Is Nothing Then Exit Sub
        ' Tag receives the account object bound to the current row.
        Tag = dgvCuentas.CurrentRow.DataBoundItem
        DialogResult = DialogResult.OK
    End Sub
End Class
