Imports modEntities

''' <summary>Muestra y deja modificar los valores de las propiedades de unos productos en stock; al aceptar los guarda.</summary>
Public Class DlgProductoStkDetallePropiedades
    Inherits Form

    ''' <summary>
    ''' Columns are not generated, so only the two columns below are shown, each bound by property
    ''' name.
    ''' </summary>
    Private ReadOnly dgvPropiedades As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False}
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar", .Dock = DockStyle.Bottom}
    Private ReadOnly editable As Boolean
    Private lstPropiedades As New List(Of propiedad_producto_stk)

    Public Sub New(lst As List(Of producto_stk), editable As Boolean)
        Me.editable = editable
        Text = "Propiedades de los productos"
        Size = New Drawing.Size(520, 360)
        StartPosition = FormStartPosition.CenterParent
        dgvPropiedades.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Producto", .DataPropertyName = "producto_stk_id", .ReadOnly = True})
        ' Values can be edited only when the dialog was opened as editable.
        dgvPropiedades.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Valor", .DataPropertyName = "valor", .ReadOnly = Not editable, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
        Controls.Add(dgvPropiedades)
        Controls.Add(btnAceptar)
        AcceptButton = btnAceptar
        ' The first load replaces the list instead of adding to it.
        CargarListaProductoStk(lst, False)
    End Sub

    ''' <summary>Muestra las propiedades de los productos dados (<paramref name="agregar"/>: suma a las ya mostradas).</summary>
    Public Sub CargarListaProductoStk(lst As List(Of producto_stk), agregar As Boolean)
        ' When agregar is False the list starts over; otherwise the new properties are added after
        ' the ones already shown.
        If Not agregar Then lstPropiedades = New List(Of propiedad_producto_stk)
        ' Products that are Nothing are skipped.
        For Each ps In lst.Where(Function(x) x IsNot Nothing)
            lstPropiedades.AddRange(ps.lst_PropiedadProducto_stk)
        Next
        ' Setting the same list again would not make the grid show the added rows, so clearing the
        ' data source first forces a full rebind.
        dgvPropiedades.DataSource = Nothing
        dgvPropiedades.DataSource = lstPropiedades
    End Sub

    ''' <summary>
    ''' When editable, every property shown is saved in one session transaction. Any failure rolls
    ''' all of them back, shows the error and leaves the dialog open; when read-only it only closes.
    ''' </summary>
    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If editable Then
            Dim ses = ClsVariablesSesion.Instancia
            ses.IniciarTrn()
            Try
                For Each pps In lstPropiedades
                    pps.Update(ses.getConn, ses.getTrn)
                Next
                ses.getTrn.Commit()
            Catch ex As Exception
                ses.getTrn.Rollback()
                MessageBox.Show("No se pudieron guardar las propiedades." & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End Try
        End If
        ' Setting DialogResult closes the modal dialog with OK.
        DialogResult = DialogResult.OK
    End Sub
End Class
