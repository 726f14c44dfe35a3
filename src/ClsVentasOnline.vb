Public Class ClsVentasOnline
End Class
