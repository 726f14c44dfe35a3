Partial Public Class presupuesto
    Public Property fecha As Date
End Class
