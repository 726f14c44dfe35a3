Imports modEntities

''' <summary>Cuentas de la tienda de puntos (dirección en el parámetro "URL TIENDA DE PUNTOS").</summary>
Public Class api_tienda_de_puntos

    Public Class Cliente
        Public Property Id As Integer
        Public Property Email As String = ""
        Public Property Nombre As String = ""
        Public Property Puntos As Decimal
    End Class

    ''' <summary>La cuenta del cliente de la venta (Id 0 mientras no se busca o no tiene).</summary>
    Public Property ClientResponse As New Cliente

    Private Shared Function Url() As String
        Return ClsRest.Url("URL TIENDA DE PUNTOS", "Dirección de la API de la tienda de puntos.")
    End Function

    ''' <summary>Busca la cuenta por mail y la deja en ClientResponse. False si no tiene o falló (el motivo en msjError).</summary>
    Public Function BuscarCliente(email As String, ByRef msjError As String) As Boolean
        ClientResponse = New Cliente
        Try
            ClientResponse = ClsRest.Pedir(Of Cliente)("GET", $"{Url()}/clientes?email={Uri.EscapeDataString(email)}")
            Return True
        Catch ex As Exception
            msjError &= ex.Message
            Return False
        End Try
    End Function

    Public Sub SumarPuntos(importe As Decimal, email As String, comprobante As String, concepto As String, detalle As String, ByRef msjError As String)
        Mover("SUMA", importe, email, comprobante, concepto, detalle, msjError)
    End Sub

    Public Sub QuitarPuntos(importe As Decimal, email As String, comprobante As String, concepto As String, detalle As String, ByRef msjError As String)
        Mover("RESTA", importe, email, comprobante, concepto, detalle, msjError)
    End Sub

    Private Sub Mover(tipo As String, importe As Decimal, email As String, comprobante As String, concepto As String, detalle As String, ByRef msjError As String)
        Try
            Dim r = Newtonsoft.Json.Linq.JObject.Parse(ClsRest.Pedir("POST", Url() & "/movimientos", New With {email, importe, tipo, comprobante, concepto, detalle}))
            If ClientResponse.Email = email Then ClientResponse.Puntos = CDec(r("saldo"))
        Catch ex As Exception
            msjError &= ex.Message
        End Try
    End Sub
End Class
