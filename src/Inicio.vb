Imports modEntities

''' <summary>Arranque: conecta con la base de My.Settings, abre la sesión y muestra la ventana principal.</summary>
Public Module Inicio
    Public Function CadenaConexion() As String
        With My.Settings
            Return $"server={ .host};database={ .db};user id={ .user};password={ .pass};Allow User Variables=True;Convert Zero Datetime=True;CharSet=utf8"
        End With
    End Function

    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        ClsVariablesSesion.Instancia.Iniciar(CadenaConexion(), My.Settings.UsuId, My.Settings.SucId)
        Dim frm As New FrmPrincipal
        ClsVariablesSesion.Instancia.SetMDI(frm)
        Application.Run(frm)
    End Sub
End Module
