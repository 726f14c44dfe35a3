Imports modEntities
Imports Xunit

''' <summary>Las líneas de pronto consumo en stock: solo los clones con existencia, con su stock, el vencimiento de su lote y los días que faltan; el clon sin su promoción se da de baja.</summary>
Public Class ProntoConsumoEnStockTests
    <Fact>
    Public Sub ListaSoloLosClonesConStockYDaDeBajaElClonQuitado()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' One parent product gets two clones through padre_producto_id, and only the first clone
        ' receives stock and a lot.
        Dim padre As New producto With {.descripcion = "YOGUR", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        padre.Insert(conn, Nothing)
        Dim clon As New producto With {.descripcion = "YOGUR PRONTO", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12), .padre_producto_id = padre.id}
        clon.Insert(conn, Nothing)
        Dim clonSinStock As New producto With {.descripcion = "YOGUR SIN STOCK", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12), .padre_producto_id = padre.id}
        clonSinStock.Insert(conn, Nothing)
        ' The clone gets 4 units in depot 1, matching the lot of 4 inserted below.
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, clon.id, 4D, 1)
        ' The lot expires three days after ClsMain.FechaHoy, which is the value the grid's days
        ' column must show.
        Call New producto_lote With {.producto_id = clon.id, .deposito_id = 1, .nro_lote = 7, .cantidad = 4D, .vencimiento = ClsMain.FechaHoy.AddDays(3)}.Insert(conn, Nothing)
        ' The promotion started yesterday, is of type PRONTO CONSUMO and belongs to the session's
        ' company, and its description carries the clone id to keep it unique.
        Dim prom As New promocion With {.descripcion = "PRUEBA PRONTO " & clon.id, .tipo = "PRONTO CONSUMO", .fecha_inicio = Date.Today.AddDays(-1),
                                         .empresa_id = ClsVariablesSesion.Instancia.Empresa.id}
        prom.Insert(conn, Nothing)
        ' The parent, the clone and the clone without stock each get a line at 30 percent.
        For Each p In {padre, clon, clonSinStock}
            Call New promocion_linea With {.promocion_id = prom.id, .producto_id = p.id, .tipo = "PORCENTAJE", .descuento = 30D}.Insert(conn, Nothing)
        Next

        Dim frm = modPermisos.ClsPermisos.loadForm(New modVentas.FrmAdmPromocionProntoConsumoEnStock, False)
        frm.Show()
        Dim grilla = Control(Of DataGridView)(frm, "dgvPromocionLinea")
        ' Single on the promotion id proves that only one of the three lines is listed: the clone
        ' with stock.
        Dim fila = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, promocion_linea).promocion_id = prom.id)
        Assert.Equal(clon.cod_bar, fila.Cells("clCodBarra").FormattedValue)
        Assert.Equal(4D, CDec(fila.Cells("colCantidad").FormattedValue))
        Assert.Equal(ClsMain.FechaHoy.AddDays(3).Date, CDate(fila.Cells("colVencimiento").FormattedValue).Date)
        ' The remaining days are shown as text, here "3" for a lot expiring at FechaHoy plus three
        ' days.
        Assert.Equal("3", fila.Cells("colDiasVencimiento").FormattedValue)
        ' The list handed to ProcesarBajaPromoProductosClones holds just the one line bound to the
        ' row found above.
        Dim lineas = New List(Of promocion_linea) From {fila.DataBoundItem}

        Call New modStock.ClsProducto().ProcesarBajaPromoProductosClones(lineas)
        ' Iniciar reloads the screen, so the grid's DataSource is read again after the removal.
        DirectCast(frm, modVentas.FrmAdmPromocionProntoConsumoEnStock).Iniciar()
        Assert.DoesNotContain(DirectCast(grilla.DataSource, IEnumerable(Of promocion_linea)), Function(l) l.promocion_id = prom.id)
        frm.Close()
        Dim leido As New producto
        leido.Fill(clon.id, conn)
        ' The clone is read again from the database to check that it was marked as removed,
        ' vDadoDeBajo.
        Assert.True(leido.vDadoDeBajo)
    End Sub
End Class
