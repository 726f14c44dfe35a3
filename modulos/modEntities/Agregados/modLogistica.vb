Partial Public Class presupuesto
    Public Property nro_presupuesto As Integer
    Public Property entidad_id As Integer
    Public Property fecha As Date
    Public Property vehiculo_id As Integer
End Class
