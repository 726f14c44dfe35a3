Imports modEntities

''' <summary>
''' Fotos y archivos guardados en el servicio web de fotos (parámetro "USA WEBSERVICE FOTOS" = 1; dirección en
''' "URL WEBSERVICE FOTOS"), por el id de su fila en la tabla foto.
''' </summary>
Public Class ClsFoto

    Private Shared Function UsaWs() As Boolean
        Return parametro.GetValor("USA WEBSERVICE FOTOS", "0", "Si las fotos se guardan en un webservice en vez de la BD.", ClsEnumerados.Acceso.Administrador, "IMAGENES") = "1"
    End Function

    Private Shared Function Url() As String
        Return ClsRest.Url("URL WEBSERVICE FOTOS", "Dirección del servicio web de fotos.")
    End Function

    ''' <summary>Trae del servicio los datos de cada foto: en fotoReal si real, si no en foto.</summary>
    Public Shared Sub GetWsFotos(fotos As List(Of foto), real As Boolean)
        If fotos Is Nothing OrElse Not UsaWs() Then Exit Sub
        For Each f In fotos.Where(Function(x) x.id > 0)
            Dim datos = Traer(f.id)
            If datos Is Nothing Then Continue For
            If real Then f.fotoReal = datos Else f.foto = datos
        Next
    End Sub

    Public Shared Sub GetWsFotoReal(f As foto)
        If f Is Nothing OrElse f.id = 0 OrElse Not UsaWs() Then Exit Sub
        Dim datos = Traer(f.id)
        If datos IsNot Nothing Then f.fotoReal = datos
    End Sub

    ''' <summary>Sube los datos de la foto (ya guardada en la tabla) con su tipo ("P" = PDF).</summary>
    Public Shared Sub SetWsFoto(f As foto, tipo As String)
        Dim datos = If(f.foto, f.fotoReal)
        ClsRest.Pedir("PUT", $"{Url()}/{f.id}", New With {.tipo = If(tipo, ""), .nombre = f.getAdicional("NOMBRE"), .datos = Convert.ToBase64String(datos)})
    End Sub

    Private Shared Function Traer(id As Integer) As Byte()
        Try
            Dim r = Newtonsoft.Json.Linq.JObject.Parse(ClsRest.Pedir("GET", $"{Url()}/{id}"))
            Return Convert.FromBase64String(CStr(r("datos")))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
