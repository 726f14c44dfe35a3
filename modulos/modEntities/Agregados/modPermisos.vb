Imports MySql.Data.MySqlClient

''' <summary>Un permiso: una acción o una pantalla que se concede a los usuarios por su nombre.</summary>
Partial Public Class permiso
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
    Public Property descripcion As String

    ''' <summary>El permiso de ese nombre, o Nothing si no existe.</summary>
    Public Shared Function FillByNombre(nombre As String, conn As MySqlConnection) As permiso
        Dim p As New permiso
        Return If(p.FillBy(conn, "nombre", nombre), p, Nothing)
    End Function
End Class

''' <summary>Un permiso concedido a un usuario.</summary>
Partial Public Class usuario_autorizado
    Inherits TablaDB.ClsEntidadAbstract

    Public Property usuario_id As Integer
    Public Property permiso_id As Integer

    ''' <summary>Si el usuario (0 = el de la sesión) tiene el permiso.</summary>
    Public Shared Function EstaAutorizado(accion As String, Optional usuario_id As Integer = 0) As Boolean
        Return EstaAutorizado(accion, "Creado dinamicamente, agregar descripcion", usuario_id)
    End Function

    ''' <summary>
    ''' Si el usuario (0 = el de la sesión) tiene el permiso. Un permiso que todavía no existe se crea
    ''' con la descripción dada, sin concederlo a nadie.
    ''' </summary>
    Public Shared Function EstaAutorizado(accion As String, descripcion As String, Optional usuario_id As Integer = 0) As Boolean
        Dim conn = ClsVariablesSesion.Instancia.getConn
        If usuario_id = 0 Then usuario_id = ClsVariablesSesion.Instancia.Usuario.id
        Dim p = permiso.FillByNombre(accion, conn)
        If p Is Nothing Then
            p = New permiso With {.nombre = accion, .descripcion = If(descripcion, "")}
            p.Insert(conn, ClsVariablesSesion.Instancia.getTrnActiva)
            Return False
        End If
        Return FillListBy(Of usuario_autorizado)(conn, "usuario_id", usuario_id, "permiso_id", p.id).Any
    End Function
End Class

Partial Public Class usuario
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
