' Miembros de las entidades que usan las consultas de comprobantes electrónicos (modVentas).

Partial Public Class afip_tablas
    Public Property tabla As String
    Public Property descripcion As String

    ''' <summary>Los tipos de comprobante de venta de ARCA (tabla "COMPROBANTE").</summary>
    Public Shared Function GetListaTiposComprobanteVenta() As List(Of afip_tablas)
        Return FillListBy(Of afip_tablas)(ClsVariablesSesion.Instancia.getConn, "tabla", "COMPROBANTE")
    End Function
End Class
