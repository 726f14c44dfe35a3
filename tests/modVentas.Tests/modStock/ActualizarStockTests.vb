Imports modEntities
Imports Xunit

''' <summary>Movimientos de stock de una venta: la existencia del depósito cambia y queda el movimiento ligado a la factura.</summary>
Public Class ActualizarStockTests
    ''' <summary>
    ''' A deposit with no producto_cantidad row for the product counts as 0 units.
    ''' </summary>
    Private Shared Function Existencia(productoId As Integer, depositoId As Integer) As Decimal
        Dim pc = TablaDB.ClsEntidadAbstract.FillListBy(Of producto_cantidad)(Nothing, "producto_id", productoId, "deposito_id", depositoId).FirstOrDefault
        Return If(pc Is Nothing, 0D, pc.cantidad)
    End Function

    <Fact>
    Public Sub LaVentaEgresaElStockDelDepositoYRegistraElMovimiento()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim prod As New producto With {.descripcion = "PRUEBA STOCK", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        Dim fac As New factura
        fac.Insert(conn, Nothing)
        ' Starts the product at 10 units in deposit 1, so an EGRESO of 3 must leave 7.
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, prod.id, 10D, 1)

        ' ActualizarStock runs inside the session transaction started here. The checks below read
        ' only after the commit.
        ClsVariablesSesion.Instancia.IniciarTrn()
        modStock.ClsProductoCantidad.ActualizarStock("EGRESO", "VENTA", False,
            New List(Of producto_cantidad) From {New producto_cantidad With {.producto_id = prod.id, .deposito_id = 1, .cantidad = 3D}}, fac, Nothing, Nothing, True)
        ClsVariablesSesion.Instancia.getTrn.Commit()

        Assert.Equal(7D, Existencia(prod.id, 1))
        ' The new product must have exactly one movement, recorded as -3 for the egress and tied
        ' to the invoice passed in.
        Dim movs = TablaDB.ClsEntidadAbstract.FillListBy(Of movimiento_cantidad)(Nothing, "producto_id", prod.id)
        Assert.Single(movs)
        Assert.Equal(-3D, movs(0).cantidad)
        Assert.Equal(fac.id, movs(0).factura_id)

    End Sub
End Class
