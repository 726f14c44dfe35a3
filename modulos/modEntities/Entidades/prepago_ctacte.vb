Imports MySql.Data.MySqlClient

Partial Public Class prepago_ctacte
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Current-account detail of a prefactura payment, linked through pago_id.
    ''' </summary>
    Public Property cuotas As Integer
    Public Property pago_id As Integer
    Public Property vencimiento As Date
End Class
