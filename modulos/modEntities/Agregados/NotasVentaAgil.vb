Imports MySql.Data.MySqlClient

' Miembros de las entidades que usan las notas de crédito y débito y la venta ágil (modVentas).

Partial Public Class cheque
    ''' <summary>Los cheques que el cliente entregó en pago de sus comprobantes.</summary>
    Public Shared Function FillListByEntidad(entidad_id As Integer, conn As MySqlConnection) As List(Of cheque)
        Return FillListWhere(Of cheque)(conn, "id IN (SELECT cm.cheque_id FROM cheque_movimiento cm JOIN pago p ON p.id = cm.pago_id JOIN factura f ON f.id = p.factura_id WHERE f.entidad_id = @p0) ORDER BY id", entidad_id)
    End Function
End Class
