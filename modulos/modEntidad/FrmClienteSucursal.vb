Imports modEntities

''' <summary>Una dirección de entrega de un cliente: la dada (se modifica en el lugar) o una nueva. Al aceptar queda en Tag; la guarda quien la pidió.</summary>
Public Class FrmClienteSucursal
    Inherits Form

    ''' <summary>
    ''' Edited in place. This form never saves it; the caller reads it from Tag and persists it.
    ''' </summary>
    Protected ReadOnly ClienteSucursal As cliente_sucursal
    Private txtDescripcion As New TextBox With {.Width = 220}
    Private txtDireccion As New TextBox With {.Width = 260}
    ''' <summary>
    ''' Read-only: the localidad comes from the constructor and is never changed here.
    ''' </summary>
    Private txtLocalidad As New TextBox With {.Width = 220, .ReadOnly = True}
    Private cbxZona As New ComboBox With {.Width = 220, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "nombre"}
    Private lblMensaje As New Label With {.AutoSize = True, .ForeColor = Color.DarkRed}
    Private WithEvents btnAceptar As New Button
    Private WithEvents btnCancelar As New Button

    ''' <summary>Una dirección nueva en la localidad y el domicilio dados.</summary>
    Public Sub New(ses As ClsVariablesSesion, loc As localidad, domicilio As String, descripcion As String)
        ' Builds a new unsaved address, with localidad_id 0 when no localidad is given, and reuses
        ' the editing constructor.
        Me.New(ses, New cliente_sucursal With {.direccion = domicilio, .descripcion = descripcion,
                                               .localidad_id = If(loc Is Nothing, 0, loc.id), .fecha_alta = ses.FechaHoy})
    End Sub

    Public Sub New(ses As ClsVariablesSesion, cs As cliente_sucursal)
        ClienteSucursal = cs
        cbxZona.DataSource = ClsEnumerados.Instancia.lstZona
        ArmarDialogo(Me, "Dirección de entrega", btnAceptar, btnCancelar, Campo("Descripción", txtDescripcion), Campo("Dirección", txtDireccion),
                     Campo("Localidad", txtLocalidad), Campo("Zona", cbxZona), lblMensaje)
        txtDescripcion.Text = cs.descripcion
        txtDireccion.Text = cs.direccion
        txtLocalidad.Text = cs.Localidad.nombre
        ' Only an address that already has a zone preselects it. Otherwise the combo keeps
        ' whatever selection binding gave it.
        If cs.zona_id <> 0 Then cbxZona.SelectedItem = ClsEnumerados.Instancia.lstZona.Find(Function(z) z.id = cs.zona_id)
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Dirección is the only required field.
        If txtDireccion.Text.Trim = "" Then
            lblMensaje.Text = "Ingrese la dirección."
            Exit Sub
        End If
        With ClienteSucursal
            .descripcion = txtDescripcion.Text.Trim
            .direccion = txtDireccion.Text.Trim
            ' The zone is overwritten only when one is selected, so no selection keeps the
            ' previous zona_id.
            If cbxZona.SelectedItem IsNot Nothing Then .zona_id = CType(cbxZona.SelectedItem, zona).id
        End With
        ' Tag returns the same instance that was passed in or built.
        Tag = ClienteSucursal
        DialogResult = DialogResult.OK
    End Sub
End Class

''' <summary>La misma dirección de entrega, como la abren los contratos.</summary>
Public Class FrmClienteSucursalNuevo
    Inherits FrmClienteSucursal

    ''' <summary>
    ''' Forwards both constructors unchanged to FrmClienteSucursal.
    ''' </summary>
    Public Sub New(ses As ClsVariablesSesion, loc As localidad, domicilio As String, descripcion As String)
        MyBase.New(ses, loc, domicilio, descripcion)
    End Sub

    Public Sub New(ses As ClsVariablesSesion, cs As cliente_sucursal)
        MyBase.New(ses, cs)
    End Sub
End Class
