''' <summary>npProductoExistencia</summary>
Public Class npProductoExistencia
End Class
