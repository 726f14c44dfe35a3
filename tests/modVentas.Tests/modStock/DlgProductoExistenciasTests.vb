Imports Xunit
Imports modEntities

''' <summary>Lo que devuelve el buscador de existencias a la pantalla de venta, que hace una línea por cada existencia con su cantidad.</summary>
<Collection("BaseDatos")>
Public Class DlgProductoExistenciasTests
    ''' <summary>
    ''' Opens the existence search for the code in deposit 1 with the requested quantity. It accepts
    ''' through AcceptButton without choosing a row and returns the list the dialog leaves in Tag.
    ''' </summary>
    Private Shared Function Elegir(codigo As String, cantidad As Decimal, permiteSinStock As Boolean) As List(Of npProductoExistencia)
        Using dlg As New modStock.DlgProductoExistencias(Nothing, True, codigo, True, New deposito With {.id = 1}, True, True, False, permiteSinStock, True,
                                                         cantidad, Nothing, False, False, Nothing, 0, False, False, "", False)
            dlg.Show()
            CType(dlg.AcceptButton, Button).PerformClick()
            Return CType(dlg.Tag, List(Of npProductoExistencia))
        End Using
    End Function

    <Fact>
    Public Sub SinVentaSinStockDevuelveSoloLoQueHayEnElDeposito()
        Dim prod As producto = Nothing
        ' NuevaVenta fills prod through its ByRef argument. The checks assume it left 10 units in
        ' deposit 1.
        ClsFacturaVtaTests.NuevaVenta(prod)
        ' Asking for 15 with 10 in stock and sales without stock not allowed yields one existence
        ' capped at 10. With that allowed, the line below gets the full 15.
        Dim elegida = Elegir(prod.cod_bar, 15D, False).Single
        Assert.Equal(prod.id, elegida.Producto.id)
        Assert.Equal(1, elegida.deposito_id)
        Assert.Equal(10D, elegida.cantidad)
        Assert.Equal(15D, Elegir(prod.cod_bar, 15D, True).Single.cantidad)
    End Sub
End Class
