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
    Public Sub New()
    End Sub

    ''' <summary>Una entrada del registro: categoría, tabla, texto; del usuario de la sesión, ahora.</summary>
    Public Sub New(categoria As String, tabla As String, texto As String)
        Me.New(categoria, tabla, 0, texto)
    End Sub

    ''' <summary>Una entrada del registro sobre la fila de id dado (clave) de la tabla.</summary>
    Public Sub New(categoria As String, tabla As String, clave As Integer, texto As String)
        Log_categoria = If(categoria, "")
        Me.tabla = If(tabla, "")
        Me.clave = If(clave = 0, "", clave.ToString)
        log = If(texto, "")
        fechahora = ClsVariablesSesion.Instancia.FechaHora
        usuario_id = ClsVariablesSesion.Instancia.Usuario.id
    End Sub

End Class
