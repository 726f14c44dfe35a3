Imports MySql.Data.MySqlClient

Partial Public Class ecom_alta
    Inherits TablaDB.ClsEntidadAbstract

    Public Property factura_id As Integer
    ''' <summary>PENDIENTE hasta que se informa; después, el estado que le da ECOM (ENVIADA).</summary>
    Public Property estado As String
    ''' <summary>Número del comprobante informado, importe e id que le dio ECOM.</summary>
    Public Property comprobante As String
    Public Property importe As Decimal
    Public Property id_ecom As String

    Public Shared Function FillListByFactura(facturaId As Integer, conn As MySqlConnection) As List(Of ecom_alta)
        Return FillListBy(Of ecom_alta)(conn, "factura_id", facturaId)
    End Function
End Class
