Imports modEntities

''' <summary>Busca y elige un cliente (por nombre, documento o CUIT); también da de alta uno nuevo. El elegido queda en Tag.</summary>
Public Class DlgCliente
    Inherits Form

    ''' <summary>
    ''' When set, the dialog searches only this list and never queries the database.
    ''' </summary>
    Private ReadOnly lstFija As List(Of cliente)
    Private txtBuscar As New TextBox With {.Width = 260}
    Private WithEvents btnBuscar As New Button With {.Text = "Buscar"}
    Private WithEvents btnNuevo As New Button With {.Text = "Nuevo"}
    Private WithEvents dgvClientes As DataGridView = Grilla(520, 260, "ApeyNom", "Cliente", "nro_documento", "Documento", "domicilio", "Domicilio")
    Private WithEvents btnAceptar As New Button
    Private WithEvents btnCancelar As New Button

    Public Sub New()
        Me.New(Nothing)
    End Sub

    ''' <summary>Con una lista, elige sólo entre esos clientes.</summary>
    Public Sub New(lstCli As List(Of cliente))
        lstFija = lstCli
        Dim busqueda As New FlowLayoutPanel With {.AutoSize = True}
        busqueda.Controls.AddRange({txtBuscar, btnBuscar, btnNuevo})
        ArmarDialogo(Me, "Buscar cliente", btnAceptar, btnCancelar, busqueda, dgvClientes)
        ' Clears the accept button so Enter in the search box runs a search instead of choosing
        ' the current row.
        AcceptButton = Nothing
        AddHandler txtBuscar.KeyDown, Sub(s, e) If e.KeyCode = Keys.Enter Then Buscar()
        If lstFija IsNot Nothing Then
            ' With a fixed list, creating a client is hidden and the whole list is shown at once.
            btnNuevo.Visible = False
            Buscar()
        End If
    End Sub

    ''' <summary>Los clientes activos cuyo nombre, documento o CUIT contienen el texto (o los de la lista dada).</summary>
    Public Sub Buscar()
        Dim texto = txtBuscar.Text.Trim
        Dim lst As List(Of cliente)
        If lstFija IsNot Nothing Then
            ' In the fixed list the name match ignores letter case and the document match is a
            ' plain substring. CUIT is not checked here, unlike in the database search.
            lst = lstFija.Where(Function(c) texto = "" OrElse c.ApeyNom.ToUpper.Contains(texto.ToUpper) OrElse c.nro_documento.ToString.Contains(texto)).ToList
        Else
            ' Only clients not marked baja are searched, ordered by surname and name and capped at
            ' 200 rows. One "%text%" pattern serves all three conditions, so empty text lists the
            ' first 200.
            lst = TablaDB.ClsEntidadAbstract.FillListWhere(Of cliente)(Nothing,
                  "baja = 0 AND (CONCAT(apellido, ' ', nombre) LIKE @p0 OR CAST(nro_documento AS CHAR) LIKE @p0 OR cuil LIKE @p0) ORDER BY apellido, nombre LIMIT 200",
                  "%" & texto & "%")
        End If
        dgvClientes.DataSource = lst
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Buscar()
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        ' A client created in FrmCliente becomes the choice directly and closes this dialog as
        ' well.
        Dim frm As New FrmCliente
        If frm.ShowDialog(Me) = DialogResult.OK Then
            Tag = frm.Tag
            DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub Elegir() Handles btnAceptar.Click, dgvClientes.CellDoubleClick
        ' There is nothing to choose when the grid is empty.
        If dgvClientes.CurrentRow Is Nothing Then Exit Sub
        Tag = dgvClientes.CurrentRow.DataBoundItem
        DialogResult = DialogResult.OK
    End Sub
End Class
