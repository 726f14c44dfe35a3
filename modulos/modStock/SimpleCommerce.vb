Imports modEntities

''' <summary>Envíos a la tienda web SimpleCommerce (dirección en el parámetro URL SIMPLECOMMERCE).</summary>
Friend Module SimpleCommerce
    ''' <summary>Envía el objeto como JSON a la ruta de la tienda; un fallo se agrega a strErrores.</summary>
    Friend Sub Enviar(ruta As String, datos As Object, ByRef strErrores As String)
        Dim url = parametro.GetValor("URL SIMPLECOMMERCE", "http://127.0.0.1:8085", "Dirección de la tienda web SimpleCommerce.")
        Try
            Using wc As New Net.WebClient
                wc.Encoding = Text.Encoding.UTF8
                wc.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
                wc.UploadString(url.TrimEnd("/"c) & ruta, "POST", Newtonsoft.Json.JsonConvert.SerializeObject(datos))
            End Using
        Catch ex As Exception
            If strErrores Is Nothing Then strErrores = ""
            strErrores &= "Tienda web (" & ruta & "): " & ex.Message & vbNewLine
        End Try
    End Sub
End Module
