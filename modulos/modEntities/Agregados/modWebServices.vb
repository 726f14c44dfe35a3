Imports MySql.Data.MySqlClient

Partial Public Class cliente
    ''' <summary>Los clientes del usuario de la tienda web.</summary>
    Public Shared Function FillListByIdWeb(idWeb As Integer, conn As MySqlConnection) As List(Of cliente)
        Return FillListBy(Of cliente)(conn, "id_web", idWeb)
    End Function
End Class
