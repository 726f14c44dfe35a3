Partial Public Class ecom_alta
    ''' <summary>Número del comprobante informado, importe e id que le dio ECOM.</summary>
    Public Property comprobante As String
    Public Property importe As Decimal
    Public Property id_ecom As String
End Class
