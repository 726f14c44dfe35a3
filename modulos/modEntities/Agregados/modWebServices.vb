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
