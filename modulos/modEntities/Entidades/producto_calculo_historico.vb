Imports MySql.Data.MySqlClient

Partial Public Class producto_calculo_historico
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' A stored past amount of a product calculation by list price, currency and calculation type.
    ''' </summary>
    Public Property importe As Decimal
    Public Property lista_precio_id As Integer
    Public Property moneda_id As Integer
    Public Property producto_id As Integer
    Public Property tipo_producto_calculo_id As Integer
End Class
