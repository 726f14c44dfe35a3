Imports MySql.Data.MySqlClient

Partial Public Class parametro
    ''' <summary>El parámetro de ese nombre y sucursal, o Nothing si no existe.</summary>
    Public Shared Function ObtenerParametro(nombre As String, sucursal_id As Integer) As parametro
        Dim p As New parametro
        If p.FillBy(ClsVariablesSesion.Instancia.getConn, "nombre", nombre, "sucursal_id", sucursal_id) Then Return p
        Return Nothing
    End Function
End Class
