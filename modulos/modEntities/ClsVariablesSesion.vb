Imports MySql.Data.MySqlClient

''' <summary>Sesión de trabajo: la conexión, la transacción en curso y la ventana principal.</summary>
Public Class ClsVariablesSesion
    Private Shared _instancia As ClsVariablesSesion
    Private _conn As MySqlConnection
    Private _trn As MySqlTransaction
    Private _mdi As Form

    Public Shared ReadOnly Property Instancia As ClsVariablesSesion
        Get
            If _instancia Is Nothing Then _instancia = New ClsVariablesSesion
            Return _instancia
        End Get
    End Property

    ''' <summary>Abre la conexión de la sesión.</summary>
    Public Sub Iniciar(cadenaConexion As String, usuarioId As Integer, sucursalId As Integer)
        _conn = New MySqlConnection(cadenaConexion)
        _conn.Open()
    End Sub

    Public Function getConn() As MySqlConnection
        Return _conn
    End Function

    Public Function getTrn() As MySqlTransaction
        Return _trn
    End Function

    Public Sub SetMDI(mdi As Form)
        _mdi = mdi
    End Sub

    Public Function GetMDI() As Form
        Return _mdi
    End Function
End Class
