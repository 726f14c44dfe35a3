Partial Public Class recibo
    ''' <summary>The process whose journal lines make the receipt's accounting entry.</summary>
    Public Property proceso_id As Integer
End Class
