Imports MySql.Data.MySqlClient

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
