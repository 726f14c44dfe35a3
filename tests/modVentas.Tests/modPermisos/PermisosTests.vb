Imports Xunit
Imports MySql.Data.MySqlClient
Imports modEntities
Imports modPermisos

''' <summary>db/datos_modPermisos.sql: el usuario 1 (clave "admin") tiene todos los permisos; el 2 (clave "vendedor"), ninguno.</summary>
<Collection("BaseDatos")>
Public Class PermisosTests
    ''' <summary>
    ''' Action checked by every permission test in this class. FrmAutorizar also has to name it in
    ''' its refusal message.
    ''' </summary>
    Private Const Accion As String = "ANULAR PREFACTURA"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so a session opens before every test. The
    ''' "BaseDatos" collection keeps these tests from running in parallel with other tests in that
    ''' collection.
    ''' </summary>
    Public Sub New()
        BaseDatos.AbrirSesion()
    End Sub

    ''' <summary>
    ''' Loads the user row through Fill on the session connection, so permission checks see what the
    ''' database holds.
    ''' </summary>
    Private Shared Function Usuario(id As Integer) As usuario
        Dim u As New usuario
        u.Fill(id, ClsVariablesSesion.Instancia.getConn)
        Return u
    End Function

    ''' <summary>
    ''' Authorization is given by login name, not id, so the tests look up the name of the seeded
    ''' user here.
    ''' </summary>
    Private Shared Function NombreUsuario(id As Integer) As String
        Using cmd As New MySqlCommand("SELECT usuario FROM usuario WHERE id = @id", ClsVariablesSesion.Instancia.getConn)
            cmd.Parameters.AddWithValue("@id", id)
            Return CStr(cmd.ExecuteScalar)
        End Using
    End Function

    <Fact>
    Public Sub ElPermisoSeConcedeSoloAQuienLoTiene()
        ' The same action passes for user 1 and fails for user 2, so the result depends on the
        ' user's grants and not only on the action existing.
        Assert.True(ClsPermisos.EstaAutorizadoPara(Usuario(1), Accion))
        Assert.False(ClsPermisos.EstaAutorizadoPara(Usuario(2), Accion))
    End Sub

    <Fact>
    Public Sub UnPermisoNuevoSeCreaSinConcederse()
        ' The GUID suffix gives a permission name that no earlier run can have created, so this is
        ' always the first time it is asked for.
        Dim nombre = "PERMISO DE PRUEBA " & Guid.NewGuid.ToString("N")
        ' Asking about an unknown permission returns False even for user 1. The call still leaves
        ' the permission stored with its description, which the next line reads back by name.
        Assert.False(usuario_autorizado.EstaAutorizado(nombre, "Descripción de prueba", 1))
        Assert.Equal("Descripción de prueba", permiso.FillByNombre(nombre, ClsVariablesSesion.Instancia.getConn).descripcion)
    End Sub

    <Fact>
    Public Sub AutorizarExigeContraseñaYPermisoDelAutorizante()
        Dim msg As String = ""
        Using frm As New FrmAutorizar(ClsVariablesSesion.Instancia, Accion, "prueba")
            ' Checked in order: a wrong password is refused, the right password of a user without
            ' the grant is refused with a message naming the action, and a valid pair is accepted.
            Assert.False(frm.Autorizar(NombreUsuario(1), "incorrecta", msg))
            Assert.False(frm.Autorizar(NombreUsuario(2), "vendedor", msg))
            Assert.Contains(Accion, msg)
            Assert.True(frm.Autorizar(NombreUsuario(1), "admin", msg))
            ' Tag must hold a log whose usuario_id is the authorizing user, here 1.
            Assert.Equal(1, DirectCast(frm.Tag, log).usuario_id)
        End Using
    End Sub

    ''' <summary>Como lo hacen las pantallas: hija de la ventana principal, suelta y abierta como diálogo, que cambia su título y se mueve.</summary>
    <Fact>
    Public Sub UnaHijaSueltaSeAbreComoDialogoSinFallar()
        ' loadMForm is expected to make the form a child of the session's main window. The form is
        ' then detached, because ShowDialog cannot show an MDI child.
        Dim frm = ClsPermisos.loadMForm(New Form)
        Assert.Same(ClsVariablesSesion.Instancia.GetMDI, frm.MdiParent)
        frm.MdiParent = Nothing
        Dim fallas As New List(Of Exception)
        ' Exceptions raised on the UI thread while the dialog runs go to
        ' Application.ThreadException instead of out of ShowDialog. They are collected here and
        ' asserted after cleanup.
        Dim anotar As Threading.ThreadExceptionEventHandler = Sub(s, e) fallas.Add(e.Exception)
        AddHandler Application.ThreadException, anotar
        ' Changing title, location and size after Shown drives whatever handlers react to them.
        ' Setting DialogResult ends the modal loop, so ShowDialog returns OK without input.
        AddHandler frm.Shown, Sub()
                                  frm.Text = "Otro título"
                                  frm.Location = New Point(frm.Left + 10, frm.Top + 10)
                                  frm.Size = New Size(frm.Width + 10, frm.Height + 10)
                                  frm.DialogResult = DialogResult.OK
                              End Sub
        Try
            Assert.Equal(DialogResult.OK, frm.ShowDialog())
        Finally
            ' The static event handler is removed even if the dialog fails, so it cannot collect
            ' exceptions from later tests.
            RemoveHandler Application.ThreadException, anotar
            frm.Dispose()
        End Try
        Assert.Empty(fallas)
    End Sub
End Class
