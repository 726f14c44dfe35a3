Imports modEntities

''' <summary>Productos de stock individual (producto_stk): sincronización con la tienda web.</summary>
Public Class ClsProductoStk
    Inherits ClsMain

    ''' <summary>
    ''' Informa a la tienda web el estado de cada producto de stock movido.
    ''' Solo con la venta web activa; un envío fallido se agrega a strErrores y no corta la operación.
    ''' </summary>
    Public Shared Sub ActualizarStockSimpleCommerce(lst As List(Of producto_stk), ByRef strErrores As String)
        If Not cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE OrElse lst Is Nothing Then Return
        For Each ps In lst.Where(Function(x) x IsNot Nothing)
            SimpleCommerce.Enviar("/api/stock", New With {.producto_stk_id = ps.id, .producto_id = ps.producto_id, .cod_bar = ps.cod_bar, .vendido = ps.vendido}, strErrores)
        Next
    End Sub
End Class
