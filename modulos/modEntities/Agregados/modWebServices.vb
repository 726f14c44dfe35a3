Imports MySql.Data.MySqlClient

Partial Public Class cliente
    ''' <summary>Los clientes del usuario de la tienda web.</summary>
    Public Shared Function FillListByIdWeb(idWeb As Integer, conn As MySqlConnection) As List(Of cliente)
        Return FillListBy(Of cliente)(conn, "id_web", idWeb)
    End Function
End Class

Partial Public Class mail
    ''' <summary>La dirección de mail.</summary>
    Public Property mail As String
End Class

Partial Public Class entidad
    ''' <summary>La primera dirección de mail de la entidad ("" si no tiene).</summary>
    Public ReadOnly Property v_FirstMail As String
        Get
            Dim l = FillListBy(Of mail)(ClsVariablesSesion.Instancia.getConn, "entidad_id", id)
            Return If(l.Any, l.First.mail, "")
        End Get
    End Property
End Class

Partial Public Class localidad
    ''' <summary>El id de la localidad en la tienda web.</summary>
    Public Property vIdWebAdic As Integer
        Get
            Return CInt(Val(getAdicional("id_web")))
        End Get
        Set(value As Integer)
            setAdicional("id_web", value)
        End Set
    End Property
End Class
