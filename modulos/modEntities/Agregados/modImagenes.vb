Partial Public Class foto
    ''' <summary>El contenido del archivo (imagen o documento).</summary>
    Public Property foto As Byte()
End Class
