Imports MySql.Data.MySqlClient

Partial Public Class pago_digital
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Only the link that pago.PagoDigital looks up by pago_id.
    ''' </summary>
    Public Property pago_id As Integer

End Class
