Imports MySql.Data.MySqlClient

Partial Public Class prepago_retencion
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Withholding detail of a prefactura payment, joined by prefactura_pago_id, with the net and
    ''' withheld amounts.
    ''' </summary>
    Public Property fecha As Date
    Public Property importe_neto As Decimal
    Public Property importe_retenido As Decimal
    Public Property nro_retencion As Integer
    Public Property prefactura_pago_id As Integer
    Public Property retencion_id As Integer
End Class
