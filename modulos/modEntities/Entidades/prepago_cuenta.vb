Imports MySql.Data.MySqlClient

Partial Public Class prepago_cuenta
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Bank-account detail of a prefactura payment, joined to it by prefactura_pago_id.
    ''' </summary>
    Public Property banco_sucursal_cuenta_id As Integer
    Public Property fechahora As Date
    Public Property nro_referencia As String
    Public Property prefactura_pago_id As Integer
End Class
