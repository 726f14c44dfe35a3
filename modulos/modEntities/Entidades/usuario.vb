Imports MySql.Data.MySqlClient

Partial Public Class usuario
    Inherits entidad

    Public Property lst_UsuarioComision As List(Of usuario_comision)
        Get
            Return RefList(Of usuario_comision)("usuario_id")
        End Get
        Set(value As List(Of usuario_comision))
            SetCache(value)
        End Set
    End Property
    Public Property usuario As String
    Public Property lst_DepositoEntidad As List(Of deposito_entidad)
        Get
            Return RefList(Of deposito_entidad)("usuario_id")
        End Get
        Set(value As List(Of deposito_entidad))
            SetCache(value)
        End Set
    End Property
    Public Property activo As Boolean = True
    Public Property superusuario As Boolean

    Public Property lst_UsuarioSucursal As List(Of usuario_sucursal)
        Get
            Return RefList(Of usuario_sucursal)("usuario_id")
        End Get
        Set(value As List(Of usuario_sucursal))
            SetCache(value)
        End Set
    End Property

    Public Property lst_UsuarioRol As List(Of usuario_rol)
        Get
            Return RefList(Of usuario_rol)("usuario_id")
        End Get
        Set(value As List(Of usuario_rol))
            SetCache(value)
        End Set
    End Property

    ''' <summary>Los nombres de los roles del usuario, separados por coma (columna Rol de la lista de usuarios).</summary>
    Public ReadOnly Property vRoles As String
        Get
            Return String.Join(", ", lst_UsuarioRol.Select(Function(ur) ur.Rol.nombre))
        End Get
    End Property

    ''' <summary>Si el usuario puede operar con caja: no hace falta si no se controla la caja; si no, debe tener una abierta.</summary>
    Public Function CajaValida(Optional mostrarMensaje As Boolean = False) As Boolean
        If cfg_Configuracion.Param_USA_CONTROL_DE_CAJA <> "1" Then Return True
        Dim ok = ClsVariablesSesion.Instancia.CajaOperacion IsNot Nothing AndAlso ClsVariablesSesion.Instancia.CajaOperacion.id > 0
        If Not ok AndAlso mostrarMensaje Then MessageBox.Show("El usuario no tiene una caja abierta.", "Caja", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return ok
    End Function

    ''' <summary>El id de la entidad del usuario (es el mismo id).</summary>
    <TablaDB.NoColumna>
    Public Property entidad_id As Integer
        Get
            Return id
        End Get
        Set(value As Integer)
            id = value
        End Set
    End Property

    ''' <summary>Contraseña con la que el usuario autoriza operaciones de otros.</summary>
    Public Property clave As String

    ''' <summary>El usuario con ese nombre de usuario y esa contraseña, o Nothing.</summary>
    Public Shared Function FillByUsuarioClave(nombreUsuario As String, clave As String, conn As MySqlConnection) As usuario
        Using cmd = Comando("SELECT id FROM usuario WHERE usuario = @p0 AND clave = @p1", conn, ClsVariablesSesion.Instancia.getTrnActiva, {nombreUsuario, clave})
            Dim id = cmd.ExecuteScalar
            If id Is Nothing Then Return Nothing
            Dim u As New usuario
            u.Fill(CInt(id), conn)
            Return u
        End Using
    End Function
End Class
