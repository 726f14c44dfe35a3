Imports MySql.Data.MySqlClient

Partial Public Class pago_retencion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property factura_id As Integer
    Public Property Retencion As Decimal
    Public Property factura As String
    Public Property fecha As Date
    Public Property importe_neto As Decimal
    Public Property nro_retencion As Integer
End Class
