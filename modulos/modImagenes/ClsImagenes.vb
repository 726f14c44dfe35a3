''' <summary>Conversión de imágenes guardadas en la base (bytes) para mostrarlas.</summary>
Public Class ClsImagenes
    ''' <summary>La imagen de los bytes; Nothing si no son una imagen (por ejemplo un PDF).</summary>
    Public Shared Function BytesAImagen(bytes As Byte()) As Image
        If bytes Is Nothing OrElse bytes.Length = 0 Then Return Nothing
        Try
            Using ms As New IO.MemoryStream(bytes)
                Return New Bitmap(Image.FromStream(ms))
            End Using
        Catch ex As ArgumentException
            Return Nothing
        End Try
    End Function

    ''' <summary>Los bytes del archivo de la foto (guardados como bytes o como texto en base 64).</summary>
    Public Shared Function Contenido(f As modEntities.foto) As Byte()
        Dim v As Object = f.foto
        If TypeOf v Is String Then Return If(CStr(v) = "", Nothing, Convert.FromBase64String(CStr(v)))
        Return CType(v, Byte())
    End Function

    Public Shared Function ImagenABytes(img As Image) As Byte()
        Using ms As New IO.MemoryStream
            img.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray
        End Using
    End Function
End Class
