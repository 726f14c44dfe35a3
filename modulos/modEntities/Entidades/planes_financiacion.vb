Imports MySql.Data.MySqlClient

Partial Public Class planes_financiacion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property CuentaInteres As Decimal
    Public Property cuenta_interes_id As Integer
    Public Property cuota As Integer
    Public Property forma_pago_id As Integer
End Class
