Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_cupon_gastos
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Tarjeta_Percepcion As Decimal
    Public Property tarjeta_percepcion_id As Integer
    Public Property pago_tarjeta_id As Integer
End Class
