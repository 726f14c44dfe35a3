''' <summary>ClsAnticipos</summary>
Public Class ClsAnticipos
End Class
