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

    Public Shared Function ImagenABytes(img As Image) As Byte()
        Using ms As New IO.MemoryStream
            img.Save(ms, Imaging.ImageFormat.Png)
            Return ms.ToArray
        End Using
    End Function
End Class
