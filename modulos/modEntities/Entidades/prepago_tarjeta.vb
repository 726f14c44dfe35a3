Imports MySql.Data.MySqlClient

Partial Public Class prepago_tarjeta
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Card detail of a prefactura payment, joined through pago_id. It holds the installments,
    ''' coupon and batch, and the card, bank and promotion ids. It also keeps three separate
    ''' percentages, for the bank, the merchant and the card, along with the conciliado and
    ''' controlado markers.
    ''' </summary>
    Public Property conciliado As Boolean
    Public Property controlado As String
    Public Property cuotas As Integer
    Public Property cupon As String
    Public Property fecha As Date
    Public Property lote As String
    Public Property lote_id As Integer
    ''' <summary>
    ''' prefactura_pago.PrePagoTarjeta looks up its detail by this column.
    ''' </summary>
    Public Property pago_id As Integer
    Public Property porcentaje_banco As Decimal
    Public Property porcentaje_comercio As Decimal
    Public Property porcentaje_tarjeta As Decimal
    Public Property tarjeta_banco_id As Integer
    Public Property tarjeta_cobro_id As Integer
    Public Property tarjeta_promocion_id As Integer
    Public Property tope_cliente As String
    Public Property vencimiento As Date
End Class
