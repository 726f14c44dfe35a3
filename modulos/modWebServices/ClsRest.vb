Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports modEntities

''' <summary>Llamadas JSON a los servicios web; la dirección de cada uno sale de su fila de parametro.</summary>
Friend Class ClsRest

    ''' <summary>La dirección base del servicio guardada en el parámetro; sin ella no se llama a nada.</summary>
    Public Shared Function Url(nombreParametro As String, descripcion As String) As String
        Dim valor As String = parametro.GetValor(nombreParametro, "", descripcion, ClsEnumerados.Acceso.Administrador, "WEB")
        If String.IsNullOrWhiteSpace(valor) Then Throw New Exception($"Falta configurar la dirección del servicio (parámetro {nombreParametro}).")
        Return valor.Trim.TrimEnd("/"c)
    End Function

    Public Shared Function Pedir(Of T)(metodo As String, url As String, Optional cuerpo As Object = Nothing) As T
        Return JsonConvert.DeserializeObject(Of T)(Pedir(metodo, url, cuerpo))
    End Function

    ''' <summary>Devuelve el texto de la respuesta. Un error del servidor se lanza con su mensaje.</summary>
    Public Shared Function Pedir(metodo As String, url As String, Optional cuerpo As Object = Nothing) As String
        Dim req = CType(WebRequest.Create(url), HttpWebRequest)
        req.Method = metodo
        req.Accept = "application/json"
        req.Timeout = 15000
        If cuerpo IsNot Nothing Then
            Dim bytes = Encoding.UTF8.GetBytes(If(TypeOf cuerpo Is String, CStr(cuerpo), JsonConvert.SerializeObject(cuerpo)))
            req.ContentType = "application/json; charset=utf-8"
            req.ContentLength = bytes.Length
            Using st = req.GetRequestStream()
                st.Write(bytes, 0, bytes.Length)
            End Using
        End If
        Try
            Using res = req.GetResponse(), sr As New StreamReader(res.GetResponseStream(), Encoding.UTF8)
                Return sr.ReadToEnd()
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            Dim detalle As String
            Using sr As New StreamReader(ex.Response.GetResponseStream(), Encoding.UTF8)
                detalle = sr.ReadToEnd()
            End Using
            Try
                detalle = CStr(Linq.JObject.Parse(detalle)("message"))
            Catch
            End Try
            Throw New Exception($"{url}: {CInt(CType(ex.Response, HttpWebResponse).StatusCode)} {detalle}", ex)
        End Try
    End Function
End Class
