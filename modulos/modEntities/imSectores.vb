''' <summary>Un sector de internación del sistema de indicaciones: su código (Valor), el del servicio, su descripción y la cantidad indicada.</summary>
Public Class imSectores
    Public Property Valor As String = ""
    Public Property ValorServicio As String = ""
    Public Property Descripcion As String = ""
    Public Property DescripcionCantidad As String = ""
    Public Property ProtocoloN As String = ""
    Public Property AmbInt As String = ""
    Public Property cantIndicada As Decimal
End Class
