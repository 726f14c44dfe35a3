Imports modEntities

''' <summary>Busca y elige una persona o empresa (entidad) distinta de la dada. La elegida queda en Tag.</summary>
Public Class DlgEntidad
    Inherits Form

    ''' <summary>
    ''' Entity left out of the search results. When it is Nothing, the query excludes id 0 instead.
    ''' </summary>
    Private ReadOnly Excluida As entidad
    Private txtBuscar As New TextBox With {.Width = 260}
    Private WithEvents btnBuscar As New Button With {.Text = "Buscar"}
    Private WithEvents dgvEntidades As DataGridView = Grilla(520, 260, "ApeyNom", "Nombre", "nro_documento", "Documento", "domicilio", "Domicilio")
    Private WithEvents btnAceptar As New Button
    Private WithEvents btnCancelar As New Button

    Public Sub New(Optional excluida As entidad = Nothing)
        Me.Excluida = excluida
        Dim busqueda As New FlowLayoutPanel With {.AutoSize = True}
        busqueda.Controls.AddRange({txtBuscar, btnBuscar})
        ArmarDialogo(Me, "Buscar persona o empresa", btnAceptar, btnCancelar, busqueda, dgvEntidades)
        ' ArmarDialogo made Aceptar the AcceptButton. Clearing it lets Enter in the search box run
        ' a search instead of choosing the selected row and closing.
        AcceptButton = Nothing
        AddHandler txtBuscar.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then btnBuscar_Click(Nothing, Nothing)
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' @p0 is the trimmed text wrapped in %, so "perez" becomes "%perez%" and matches anywhere
        ' in "apellido nombre" or in the document digits. Empty text gives "%%", which matches
        ' everything. @p1 is the id to exclude. At most 200 rows come back, by surname and then
        ' name.
        dgvEntidades.DataSource = TablaDB.ClsEntidadAbstract.FillListWhere(Of entidad)(Nothing,
            "id <> @p1 AND (CONCAT(apellido, ' ', nombre) LIKE @p0 OR CAST(nro_documento AS CHAR) LIKE @p0) ORDER BY apellido, nombre LIMIT 200",
            "%" & txtBuscar.Text.Trim & "%", If(Excluida Is Nothing, 0, Excluida.id))
    End Sub

    ''' <summary>
    ''' Both the button and a double-click land here. With an empty grid there is no current row, so
    ''' the dialog stays open. Tag receives the bound entidad object itself.
    ''' </summary>
    Private Sub Elegir() Handles btnAceptar.Click, dgvEntidades.CellDoubleClick
        If dgvEntidades.CurrentRow Is Nothing Then Exit Sub
        Tag = dgvEntidades.CurrentRow.DataBoundItem
        DialogResult = DialogResult.OK
    End Sub
End Class
