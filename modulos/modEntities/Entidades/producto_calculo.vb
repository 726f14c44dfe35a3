Imports MySql.Data.MySqlClient

Partial Public Class producto_calculo
    Inherits TablaDB.ClsEntidadAbstract

    Public Property importe As Decimal
    Public Property moneda_id As Integer
    Public Property producto_id As Integer
    Public Property tipo_producto_calculo_id As Integer
End Class
