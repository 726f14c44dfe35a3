Imports System.Net
Imports System.Text
Imports modEntities

''' <summary>Envío de SMS y WhatsApp a la pasarela cuya dirección está en el parámetro "URL SMS" o "URL WHATSAPP".</summary>
Public Class ClsMensajeTexto

    ''' <summary>
    ''' SMS and WhatsApp differ only in the parameter that names the gateway. Both post the same
    ''' JSON body.
    ''' </summary>
    Public Shared Function EnviarSMS(telefono As String, texto As String, ByRef msjError As String) As Boolean
        Return Enviar("URL SMS", telefono, texto, msjError)
    End Function

    Public Shared Function EnviarWhatsApp(telefono As String, texto As String, ByRef msjError As String) As Boolean
        Return Enviar("URL WHATSAPP", telefono, texto, msjError)
    End Function

    Private Shared Function Enviar(nombreParametro As String, telefono As String, texto As String, ByRef msjError As String) As Boolean
        Try
            ' Trailing slashes are removed so appending "/mensajes" yields a single slash; a value
            ' ending in "/api/" becomes ".../api/mensajes".
            Dim url As String = parametro.GetValor(nombreParametro, "", "Dirección de la pasarela de mensajes.", ClsEnumerados.Acceso.Administrador, "WEB").Trim.TrimEnd("/"c)
            If url = "" Then Throw New Exception($"Falta configurar el parámetro {nombreParametro}.")
            Using wc As New WebClient With {.Encoding = Encoding.UTF8}
                wc.Headers(HttpRequestHeader.ContentType) = "application/json; charset=utf-8"
                ' Posts a JSON object with the fields telefono and texto. Any network or HTTP
                ' error throws and is reported through msjError.
                wc.UploadString(url & "/mensajes", Newtonsoft.Json.JsonConvert.SerializeObject(New With {telefono, texto}))
            End Using
            Return True
        Catch ex As Exception
            ' Appended, so a caller sending to several phones can gather every failure in one
            ' text.
            msjError &= $"No se pudo enviar el mensaje a {telefono}: {ex.Message}" & vbCrLf
            Return False
        End Try
    End Function
End Class
