Imports MySql.Data.MySqlClient

''' <summary>Registro de una operación hecha por un usuario.</summary>
Partial Public Class log
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Log_categoria As String
    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property
    Public Property clave As String
    Public Property fechahora As Date
    Public Property log As String
    Public Property log_categoria_id As Integer
    Public Property tabla As String
    Public Property usuario_id As Integer
End Class
