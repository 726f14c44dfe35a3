''' <summary>Datos de la sesión para cargar pagos.</summary>
Public Class ClsPago
    ''' <summary>El último posnet usado en un cupón de tarjeta en la sesión.</summary>
    Public Shared Property UltimoPosnet As Integer

    Public Shared Sub GuardarUltimoPosnet(posnetId As Integer)
        UltimoPosnet = posnetId
    End Sub
End Class
