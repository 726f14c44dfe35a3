Imports modEntities
Imports Xunit

''' <summary>Las líneas de pronto consumo en stock: solo los clones con existencia; el clon sin su promoción se da de baja.</summary>
Public Class ProntoConsumoEnStockTests
    <Fact>
    Public Sub ListaSoloLosClonesConStockYDaDeBajaElClonQuitado()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim padre As New producto With {.descripcion = "YOGUR", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        padre.Insert(conn, Nothing)
        Dim clon As New producto With {.descripcion = "YOGUR PRONTO", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12), .padre_producto_id = padre.id}
        clon.Insert(conn, Nothing)
        Dim clonSinStock As New producto With {.descripcion = "YOGUR SIN STOCK", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12), .padre_producto_id = padre.id}
        clonSinStock.Insert(conn, Nothing)
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, clon.id, 4D, 1)
        Dim prom As New promocion With {.descripcion = "PRUEBA PRONTO " & clon.id, .tipo = "PRONTO CONSUMO", .fecha_inicio = Date.Today.AddDays(-1),
                                         .empresa_id = ClsVariablesSesion.Instancia.Empresa.id}
        prom.Insert(conn, Nothing)
        For Each p In {padre, clon, clonSinStock}
            Call New promocion_linea With {.promocion_id = prom.id, .producto_id = p.id, .tipo = "PORCENTAJE", .descuento = 30D}.Insert(conn, Nothing)
        Next

        Dim frm As New modVentas.FrmAdmPromocionProntoConsumoEnStock
        Dim grilla = DirectCast(frm.Controls.Find("dgvPromocionLinea", True).Single, DataGridView)
        frm.Iniciar()
        Dim lineas = DirectCast(grilla.DataSource, IEnumerable(Of promocion_linea)).Where(Function(l) l.promocion_id = prom.id).ToList
        Assert.Equal({clon.id}, lineas.Select(Function(l) l.producto_id))

        Call New modStock.ClsProducto().ProcesarBajaPromoProductosClones(lineas)
        frm.Iniciar()
        Assert.DoesNotContain(DirectCast(grilla.DataSource, IEnumerable(Of promocion_linea)), Function(l) l.promocion_id = prom.id)
        Dim leido As New producto
        leido.Fill(clon.id, conn)
        Assert.True(leido.vDadoDeBajo)
    End Sub
End Class
