Imports modEntities
Imports modEstilos

''' <summary>Permisos del usuario de la sesión: apertura de pantallas y autorización de acciones.</summary>
Public Class ClsPermisos

    ''' <summary>
    ''' Prepara la pantalla para el usuario de la sesión y la devuelve sin mostrarla: si puede
    ''' abrirla, le aplica el estilo y, salvo modal, la hace hija de la ventana principal. Si no
    ''' puede, devuelve en su lugar un aviso que al mostrarse lo informa y se cierra con Cancel.
    ''' </summary>
    Public Shared Function loadForm(frm As Form, Optional modal As Boolean = False) As Form
        If Not getPermisoForm(frm) Then Return New FrmSinPermiso(frm.Text)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If Not modal Then
            Dim mdi = ClsVariablesSesion.Instancia.GetMDI
            If mdi IsNot Nothing AndAlso mdi.IsMdiContainer Then
                frm.MdiParent = mdi
                SoltarGestorMdiAlQuitarPadre(frm)
            End If
        End If
        Return frm
    End Function

    ''' <summary>
    ''' Las pantallas que se abren como diálogo quitan el MdiParent que les dio loadForm. Mono deja entonces en la
    ''' pantalla los manejadores de su gestor de ventanas MDI, que fallan al moverla o cambiarle el título: se
    ''' quitan cuando la pantalla deja la ventana principal. En .NET la pantalla no tiene ese gestor.
    ''' </summary>
    Private Shared Sub SoltarGestorMdiAlQuitarPadre(frm As Form)
        Const privado = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim gestor = GetType(Form).GetField("window_manager", privado)?.GetValue(frm)
        If gestor Is Nothing Then Return
        Dim soltar As EventHandler = Nothing
        soltar = Sub()
                     If frm.Parent IsNot Nothing Then Return
                     RemoveHandler frm.ParentChanged, soltar
                     For Each evento In {"TextChanged", "SizeChanged", "LocationChanged", "VisibleChanged"}
                         Dim manejador = gestor.GetType.GetMethod("Form" & evento & "Handler", privado)
                         GetType(Form).GetEvent(evento).RemoveEventHandler(frm, [Delegate].CreateDelegate(GetType(EventHandler), gestor, manejador))
                     Next
                     RemoveHandler frm.Closed, DirectCast(gestor.GetType.GetField("form_closed_handler", privado).GetValue(gestor), EventHandler)
                 End Sub
        AddHandler frm.ParentChanged, soltar
    End Sub

    ''' <summary>loadForm como hija de la ventana principal.</summary>
    Public Shared Function loadMForm(frm As Form) As Form
        Return loadForm(frm, False)
    End Function

    ''' <summary>
    ''' Si el usuario de la sesión puede abrir la pantalla. Una pantalla está restringida cuando existe
    ''' un permiso con el nombre de su clase; entonces sólo la abre quien lo tiene.
    ''' </summary>
    Public Shared Function getPermisoForm(frm As Form) As Boolean
        Dim nombre = frm.GetType.Name
        If permiso.FillByNombre(nombre, ClsVariablesSesion.Instancia.getConn) Is Nothing Then Return True
        Return usuario_autorizado.EstaAutorizado(nombre)
    End Function

    ''' <summary>
    ''' Si el usuario tiene el permiso. Si no lo tiene y se pide autorización, otro usuario que lo
    ''' tenga puede autorizar la acción con su contraseña (queda registrado con msjLog). Un permiso
    ''' que todavía no existe se crea con la descripción dada.
    ''' </summary>
    Public Shared Function EstaAutorizadoPara(usuario As usuario, permiso As String, Optional pedirAutorizacion As Boolean = False,
                                              Optional msjLog As String = "", Optional descripcion As String = "Creado dinamicamente, agregar descripcion") As Boolean
        If usuario_autorizado.EstaAutorizado(permiso, descripcion, usuario.id) Then Return True
        If Not pedirAutorizacion Then Return False
        Using frm As New FrmAutorizar(ClsVariablesSesion.Instancia, permiso, msjLog)
            Return frm.ShowDialog = DialogResult.OK
        End Using
    End Function

    ''' <summary>Lo que loadForm devuelve en lugar de una pantalla que el usuario no puede abrir.</summary>
    Private Class FrmSinPermiso
        Inherits Form

        Private ReadOnly _pantalla As String

        Public Sub New(pantalla As String)
            _pantalla = pantalla
            Text = pantalla
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            MessageBox.Show(String.Format(modRecursos.My.Resources.SIN_PERMISO, _pantalla), modRecursos.My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            DialogResult = DialogResult.Cancel
            BeginInvoke(New MethodInvoker(AddressOf Close))
        End Sub
    End Class
End Class
