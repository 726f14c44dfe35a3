Imports Xunit
Imports modEntities

''' <summary>Las pestañas de remitos y órdenes de entrega que la gestión del cliente agrega cuando se usan órdenes de entrega.</summary>
Public Class PestaniasStockTests

    <Fact>
    Public Sub LaGestionUbicaElRemitoDelClienteYLoAnulaDevolviendoElStock()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "REMITO", .ApeyNom = "CLIENTE REMITO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim prod As New producto With {.descripcion = "PRODUCTO REMITO", .precio_vta = 10D, .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        ' Stock starts at 10 in deposit 1. The remito takes 2, and the delivery order line has 3
        ' ordered with 1 delivered, so 3 - 1 = 2 are pending.
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, prod.id, 10D, 1)
        Dim remi As New remito With {.entidad_id = cli.id, .sucursal_id = 1, .fecha = ClsMain.FechaHoy}
        remi.Insert(conn, Nothing)
        ' Call lets a method run on a new object without naming a variable.
        Call New remito_linea With {.remito_id = remi.id, .producto_id = prod.id, .deposito_id = 1, .cantidad = 2D, .precio = 10D}.Insert(conn, Nothing)
        Dim orden As New orden_entrega With {.entidad_id = cli.id, .sucursal_id = 1, .usuario_id = 1, .fechahora = ClsMain.FechaHora}
        orden.Insert(conn, Nothing)
        Call New orden_entrega_linea With {.Orden_entrega_id = orden.id, .producto_id = prod.id, .deposito_id = 1, .cantidad = 3D, .cantidad_entregada = 1D}.Insert(conn, Nothing)

        ' The current value is kept, defaulting to "0", so Finally can restore it. The branch-1
        ' row is then set to "1" so the management form adds the remito and order tabs.
        Dim usa = parametro.GetValor("USA ORDEN ENTREGA", "0", "", 1)
        Dim param = TablaDB.ClsEntidadAbstract.FillListBy(Of parametro)(conn, "nombre", "USA ORDEN ENTREGA", "sucursal_id", 1).Single
        param.valor = "1" : param.Update(conn, Nothing)
        Try
            ' Opened on "REMITOS" with this remito, the form is expected to select that tab and
            ' place the grid on it.
            Using gestion As New FrmGestionCliente(cli, "REMITOS", False, remi)
                ' Messages shown while loading are answered. DoEvents lets pending load work
                ' finish before the grids are read.
                Dim msjs = Respuestas.Responder(Sub() gestion.Show())
                Application.DoEvents()
                Dim tab = CType(Ctl(gestion, "tabGestion"), TabControl)
                Assert.Equal("Remitos", tab.SelectedTab.Text)
                Dim remitos = tab.SelectedTab.Controls.OfType(Of DataGridView).Single
                Assert.Equal(remi.id, CInt(remitos.CurrentRow.Cells("id").Value))

                Dim ordenes = tab.TabPages.Cast(Of TabPage).Single(Function(p) p.Text = "Órdenes de Entrega").Controls.OfType(Of DataGridView).Single
                Assert.Equal(2D, CDec(ordenes.Rows.Cast(Of DataGridViewRow).Single.Cells("Pendiente").Value))

                Dim anular = tab.SelectedTab.Controls.OfType(Of FlowLayoutPanel).Single.Controls.OfType(Of Button).Single(Function(b) b.Text = "Anular remito")
                ' The first cancellation returns the 2 units to deposit 1, giving the 10 + 2 = 12
                ' checked at the end.
                Respuestas.Responder(Sub() anular.PerformClick())
                ' Ya anulado, no se anula otra vez ni vuelve a entrar la mercadería.
                remitos.CurrentCell = remitos.Rows.Cast(Of DataGridViewRow).Single(Function(r) CInt(r.Cells("id").Value) = remi.id).Cells(0)
                ' The second click must show no message at all.
                Assert.Empty(Respuestas.Responder(Sub() anular.PerformClick()))
            End Using
        Finally
            ' Restored even if an assertion failed, so the parameter change does not reach other
            ' tests.
            param.valor = usa : param.Update(conn, Nothing)
        End Try
        remi.Fill(remi.id, conn)
        Assert.Equal(1, remi.anulado)
        Assert.Equal(12D, TablaDB.ClsEntidadAbstract.FillListBy(Of producto_cantidad)(conn, "producto_id", prod.id, "deposito_id", 1).Single.cantidad)
    End Sub
End Class
