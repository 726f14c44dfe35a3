Imports modEntities

''' <summary>
''' Autorización de una acción por otro usuario: pide su nombre de usuario y su contraseña, y
''' acepta sólo si son correctos y ese usuario tiene el permiso. La autorización queda en el
''' registro (log) con el mensaje dado; ese registro, cuyo Usuario es quien autorizó, queda en Tag.
''' </summary>
Public Class FrmAutorizar
    Inherits Form

    Private ReadOnly txtUsuario As New TextBox
    Private ReadOnly txtClave As New TextBox With {.UseSystemPasswordChar = True}
    Private ReadOnly _sesion As ClsVariablesSesion
    Private ReadOnly _accion As String
    Private ReadOnly _msjLog As String

    Public Sub New(sesion As ClsVariablesSesion, accion As String, Optional msjLog As String = "")
        _sesion = sesion
        _accion = accion
        _msjLog = msjLog
        Text = "Autorización"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        ClientSize = New Size(360, 150)
        Dim lblMensaje As New Label With {.Text = $"La acción ""{accion}"" requiere la autorización de un usuario habilitado.", .AutoSize = False}
        lblMensaje.SetBounds(12, 10, 336, 36)
        Dim lblUsuario As New Label With {.Text = "Usuario", .AutoSize = False, .TextAlign = ContentAlignment.MiddleRight}
        lblUsuario.SetBounds(12, 52, 90, 22)
        txtUsuario.SetBounds(108, 52, 240, 22)
        Dim lblClave As New Label With {.Text = "Contraseña", .AutoSize = False, .TextAlign = ContentAlignment.MiddleRight}
        lblClave.SetBounds(12, 80, 90, 22)
        txtClave.SetBounds(108, 80, 240, 22)
        Dim btnAceptar As New Button With {.Text = "Aceptar"}
        btnAceptar.SetBounds(180, 114, 80, 26)
        Dim btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}
        btnCancelar.SetBounds(268, 114, 80, 26)
        Controls.AddRange({lblMensaje, lblUsuario, txtUsuario, lblClave, txtClave, btnAceptar, btnCancelar})
        AcceptButton = btnAceptar
        CancelButton = btnCancelar
        ActiveControl = txtUsuario
        AddHandler btnAceptar.Click, Sub()
                                         Dim msg As String = ""
                                         If Autorizar(txtUsuario.Text.Trim, txtClave.Text, msg) Then
                                             DialogResult = DialogResult.OK
                                         Else
                                             MessageBox.Show(msg, "Autorización", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                             txtClave.SelectAll()
                                             txtClave.Focus()
                                         End If
                                     End Sub
    End Sub

    ''' <summary>
    ''' Comprueba el usuario y la contraseña y que ese usuario tenga el permiso; si es así registra la
    ''' autorización y la deja en Tag. Si no, devuelve False con el motivo en msg.
    ''' </summary>
    Public Function Autorizar(nombreUsuario As String, clave As String, ByRef msg As String) As Boolean
        Dim autorizante = usuario.FillByUsuarioClave(nombreUsuario, clave, _sesion.getConn)
        If autorizante Is Nothing OrElse String.IsNullOrEmpty(clave) Then
            msg = modRecursos.My.Resources.AUTORIZACION_INCORRECTA
            Return False
        End If
        If Not usuario_autorizado.EstaAutorizado(_accion, autorizante.id) Then
            msg = $"El usuario {nombreUsuario} no tiene el permiso ""{_accion}""."
            Return False
        End If
        Dim lg As New log With {.Log_categoria = _accion, .tabla = "usuario_autorizado", .fechahora = Date.Now, .usuario_id = autorizante.id,
                                .log = If(String.IsNullOrEmpty(_msjLog), $"Autorizado por {nombreUsuario}", _msjLog)}
        lg.Insert(_sesion.getConn, _sesion.getTrnActiva)
        Tag = lg
        Return True
    End Function
End Class
