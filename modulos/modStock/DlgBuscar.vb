''' <summary>
''' Diálogo de búsqueda: texto a buscar, grilla de resultados, Aceptar y Cancelar. Cada diálogo da la búsqueda (filas a
''' mostrar) y lo que devuelve en Tag al aceptar.
''' </summary>
Public Class DlgBuscar
    Inherits Form

    Protected WithEvents txtBuscar As New TextBox With {.Dock = DockStyle.Top}
    Protected WithEvents dgvResultados As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
    Protected WithEvents btnAceptar As New Button With {.Text = "Aceptar", .Dock = DockStyle.Right}
    Protected WithEvents btnCancelar As New Button With {.Text = "Cancelar", .Dock = DockStyle.Right, .DialogResult = DialogResult.Cancel}
    ''' <summary>Los objetos de cada fila de la grilla, en su orden.</summary>
    Protected Filas As New List(Of Object)

    Public Sub New()
        Dim pnlBotones As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        pnlBotones.Controls.Add(btnAceptar)
        pnlBotones.Controls.Add(btnCancelar)
        Controls.Add(dgvResultados)
        Controls.Add(txtBuscar)
        Controls.Add(pnlBotones)
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        StartPosition = FormStartPosition.CenterScreen
        Size = New Size(800, 450)
    End Sub

    ''' <summary>Las filas que coinciden con el texto: cada una es (objeto a devolver, vista a mostrar).</summary>
    Protected Overridable Function Buscar(texto As String) As List(Of KeyValuePair(Of Object, Object))
        Return New List(Of KeyValuePair(Of Object, Object))
    End Function

    ''' <summary>Lo que el diálogo devuelve en Tag para las filas elegidas; Nothing no cierra.</summary>
    Protected Overridable Function Resultado(elegidos As List(Of Object)) As Object
        Return elegidos.FirstOrDefault
    End Function

    Protected Sub Refrescar()
        Dim r = Buscar(txtBuscar.Text.Trim)
        Filas = r.Select(Function(kv) kv.Key).ToList
        dgvResultados.DataSource = r.Select(Function(kv) kv.Value).ToList
    End Sub

    Private Sub DlgBuscar_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Refrescar()
        txtBuscar.Focus()
    End Sub

    Private Sub txtBuscar_TextChanged(sender As Object, e As EventArgs) Handles txtBuscar.TextChanged
        Refrescar()
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click, dgvResultados.CellDoubleClick
        Dim elegidos = dgvResultados.SelectedRows.Cast(Of DataGridViewRow).OrderBy(Function(r) r.Index).Select(Function(r) Filas(r.Index)).ToList
        If elegidos.Count = 0 AndAlso dgvResultados.CurrentRow IsNot Nothing Then elegidos.Add(Filas(dgvResultados.CurrentRow.Index))
        If elegidos.Count = 0 Then Return
        Dim res = Resultado(elegidos)
        If res Is Nothing Then Return
        Tag = res
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
