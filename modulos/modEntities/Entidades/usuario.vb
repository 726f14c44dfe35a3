Imports MySql.Data.MySqlClient

Partial Public Class usuario
    Inherits entidad

    Public Property ApeyNom As String
    Public Property apellido As String
    Public Property entidad_id As Integer
    Public Property lst_UsuarioComision As List(Of usuario_comision)
        Get
            Return RefList(Of usuario_comision)("usuario_id")
        End Get
        Set(value As List(Of usuario_comision))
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
    Public Property nombre As String
    Public Property superusuario As Boolean
    Public Property usuario As String
End Class
