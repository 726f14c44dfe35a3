''' <summary>imSectores</summary>
Public Class imSectores
End Class
