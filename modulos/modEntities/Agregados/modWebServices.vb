Imports MySql.Data.MySqlClient

Partial Public Class cliente
    ''' <summary>Los clientes del usuario de la tienda web.</summary>
    Public Shared Function FillListByIdWeb(idWeb As Integer, conn As MySqlConnection) As List(Of cliente)
        Return FillListBy(Of cliente)(conn, "id_web", idWeb)
    End Function
End Class

Partial Public Class mail
End Class

Partial Public Class entidad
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
