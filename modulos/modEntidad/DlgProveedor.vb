Imports modEntities

''' <summary>Elige un proveedor activo. El elegido queda en Tag.</summary>
Public Class DlgProveedor
    Inherits Form

    Private txtBuscar As New TextBox With {.Width = 260}
    Private WithEvents dgvProveedores As DataGridView = Grilla(480, 260, "razon_social", "Proveedor", "cuit", "CUIT")
    Private WithEvents btnAceptar As New Button
    Private WithEvents btnCancelar As New Button
    ''' <summary>
    ''' The shared proveedor list from ClsEnumerados. Filtering works over it in memory, so typing
    ''' never queries the database.
    ''' </summary>
    Private ReadOnly lst As List(Of proveedor)

    Public Sub New()
        lst = ClsEnumerados.Instancia.lst_Proveedor
        ArmarDialogo(Me, "Elegir proveedor", btnAceptar, btnCancelar, Campo("Buscar", txtBuscar), dgvProveedores)
        AddHandler txtBuscar.TextChanged, Sub() Filtrar()
        ' Runs once before any typing, so the grid opens showing every proveedor.
        Filtrar()
    End Sub

    Private Sub Filtrar()
        Dim t = txtBuscar.Text.Trim.ToUpper
        ' Case-insensitive substring match on razon_social, so "sur" matches "DEL SUR SA". Blank
        ' text keeps every item. A new list is built each time so the grid rebinds.
        dgvProveedores.DataSource = lst.Where(Function(p) t = "" OrElse p.razon_social.ToUpper.Contains(t)).ToList
    End Sub

    ''' <summary>
    ''' A click on Aceptar with no current row does nothing. Otherwise the bound proveedor goes to
    ''' Tag and the dialog closes with OK.
    ''' </summary>
    Private Sub Elegir() Handles btnAceptar.Click, dgvProveedores.CellDoubleClick
        If dgvProveedores.CurrentRow Is Nothing Then Exit Sub
        Tag = dgvProveedores.CurrentRow.DataBoundItem
        DialogResult = DialogResult.OK
    End Sub
End Class
