Imports MySql.Data.MySqlClient

''' <summary>Sesión de trabajo: la conexión, la transacción en curso, la ventana principal y los datos del usuario.</summary>
Public Class ClsVariablesSesion
    Private Shared _instancia As ClsVariablesSesion
    Private Shared _cadenaUltima As String
    Private Shared _usuarioUltimo As Integer
    Private _conn As MySqlConnection
    Private _trn As MySqlTransaction
    Private _mdi As Form

    Public Shared Property Instancia As ClsVariablesSesion
        Get
            If _instancia Is Nothing Then
                _instancia = New ClsVariablesSesion
                ' Una sesión dejada en Nothing se abre de nuevo para el mismo usuario y la misma base, sin sucursal.
                If _cadenaUltima IsNot Nothing Then _instancia.Iniciar(_cadenaUltima, _usuarioUltimo, 0)
            End If
            Return _instancia
        End Get
        Set(value As ClsVariablesSesion)
            _instancia = value
        End Set
    End Property

    Public Property Usuario As usuario
    Public Property Sucursal As sucursal
    Public Property Empresa As empresa
    ''' <summary>La apertura de caja en curso del usuario en la sucursal (vacía si no tiene).</summary>
    Public Property CajaOperacion As caja_operacion
    Public Property cfg As cfg_Configuracion

    ''' <summary>Abre la conexión de la sesión y lee el usuario, la sucursal, su empresa y la caja abierta.</summary>
    Public Sub Iniciar(cadenaConexion As String, usuarioId As Integer, sucursalId As Integer)
        _cadenaUltima = cadenaConexion
        _usuarioUltimo = usuarioId
        If _conn IsNot Nothing Then _conn.Dispose()
        _conn = New MySqlConnection(cadenaConexion)
        _conn.Open()
        _trn = Nothing
        ClsEnumerados.Instancia.Limpiar()
        Usuario = New usuario
        Usuario.Fill(usuarioId, _conn)
        Sucursal = New sucursal
        Sucursal.Fill(sucursalId, _conn)
        Empresa = Sucursal.Empresa
        CajaOperacion = caja_operacion.FillAbierta(usuarioId, sucursalId, _conn)
        cfg = New cfg_Configuracion
    End Sub

    Public Function getConn() As MySqlConnection
        Return _conn
    End Function

    Public Function getTrn() As MySqlTransaction
        Return _trn
    End Function

    ''' <summary>La transacción en curso si todavía no terminó; si no, Nothing.</summary>
    Public Function getTrnActiva() As MySqlTransaction
        If _trn IsNot Nothing AndAlso (_trn.Connection Is Nothing OrElse Not TransaccionAbierta(_trn)) Then _trn = Nothing
        Return _trn
    End Function

    ''' <summary>MySqlTransaction no deja su Connection en Nothing al terminar: su estado está en el campo "open".</summary>
    Private Shared ReadOnly _campoAbierta As Reflection.FieldInfo = GetType(MySqlTransaction).GetField("open", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

    Private Shared Function TransaccionAbierta(trn As MySqlTransaction) As Boolean
        Return _campoAbierta Is Nothing OrElse CBool(_campoAbierta.GetValue(trn))
    End Function

    ''' <summary>Comienza una transacción, salvo que ya haya una en curso (que sigue).</summary>
    Public Function IniciarTrn() As MySqlTransaction
        If getTrnActiva() Is Nothing Then _trn = _conn.BeginTransaction
        Return _trn
    End Function

    Public ReadOnly Property FechaHoy As Date
        Get
            Return Date.Today
        End Get
    End Property

    Public ReadOnly Property FechaHora As Date
        Get
            Return Date.Now
        End Get
    End Property

    Public Sub SetMDI(mdi As Form)
        _mdi = mdi
    End Sub

    Public Function GetMDI() As Form
        Return _mdi
    End Function
End Class
