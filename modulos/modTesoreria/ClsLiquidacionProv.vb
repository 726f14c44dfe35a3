Imports modEntities

''' <summary>Órdenes de pago a proveedores.</summary>
Public Class ClsLiquidacionProv
    Inherits ClsMain

    Public Property OrdenPago As orden_pago

    ''' <summary>Borra la orden de pago en la transacción en curso.</summary>
    Public Sub EliminarOrdenPagoProv(op As orden_pago)
        If op Is Nothing OrElse op.id = 0 Then Exit Sub
        op.Delete(getConn, gettrn)
    End Sub

    ''' <summary>Marca anulada la orden de pago en la transacción en curso.</summary>
    Public Sub AnularOrdenDePago()
        If OrdenPago Is Nothing OrElse OrdenPago.id = 0 Then Exit Sub
        OrdenPago.anulado = True
        OrdenPago.Update(getConn, gettrn)
    End Sub
End Class
