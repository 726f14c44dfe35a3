Imports modEntities
Imports Xunit

''' <summary>Los trabajos de pedidos como los llaman FrmPedido y FrmAdmPedidos: cargar, listar, eliminar y facturar.</summary>
Public Class PedidosTests

    ''' <summary>Un pedido nuevo de una sucursal de cliente, con una línea de 2 unidades a 121 y otra de cambio, guardado como lo guarda FrmPedido.</summary>
    Friend Shared Function PedidoGuardado(ByRef cs As cliente_sucursal) As ClsPedido
        ' Opens the session whose shared connection every insert below uses without a transaction,
        ' so the client, branch and product already exist before the order's own transaction
        ' begins.
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "PEDIDO", .ApeyNom = "CLIENTE PEDIDO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' The branch is written back through the ByRef parameter, so callers pass Nothing and get
        ' the saved branch to filter by its client.
        cs = New cliente_sucursal With {.cliente_id = cli.id, .direccion = "CALLE 1"}
        cs.Insert(conn, Nothing)
        ' The barcode is the first 12 hex characters of a new GUID, so each run inserts a product
        ' with a different code.
        Dim prod As New producto With {.descripcion = "PRODUCTO PEDIDO", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)

        Dim cls As New ClsPedido
        cls.Pedido.ClienteSucursal = cs
        cls.Pedido.vendedor_id = 1
        cls.Pedido.lst_Pedido_linea.Add(New pedido_linea With {.producto_id = prod.id, .descripcion = prod.descripcion, .cantidad = 2D, .precio = 121D, .iva = 21D, .moneda_id = 1})
        Dim cambio As New pedido_linea With {.producto_id = prod.id, .descripcion = prod.descripcion, .cantidad = 1D, .precio = 121D, .iva = 21D, .moneda_id = 1}
        ' Same product and price as the first line, but flagged as an exchange; the listing test
        ' checks that this flag survives reloading.
        cambio.vEsCambio = True
        cls.Pedido.lst_Pedido_linea.Add(cambio)
        ' IniciarTrn must run before PersistirPedido, because the order and its lines are written
        ' inside that transaction and become visible only after the commit.
        cls.IniciarTrn()
        cls.PersistirPedido()
        cls.gettrn.Commit()
        Return cls
    End Function

    <Fact>
    Public Sub ElPedidoGuardadoSeListaPendienteParaSuCliente()
        Dim cs As cliente_sucursal = Nothing
        Dim guardado = PedidoGuardado(cs).Pedido

        Dim lista As New ClsPedido
        lista.CargarPedidos(ClsMain.FechaHoy, ClsMain.FechaHoy, cs.Cliente, 1, New List(Of String) From {"PENDIENTE"})
        Dim p = Assert.Single(lista.lstPedido)
        Assert.Equal(guardado.id, p.id)
        Assert.Equal(2, p.lst_Pedido_linea.Count)
        Assert.True(p.lst_Pedido_linea.Exists(Function(l) l.vEsCambio))
        ' The total is 363 = 2 × 121 + 1 × 121, so the exchange line counts at full price.
        Assert.Equal(363D, p.vTotalPedido)

        lista.CargarPedidos(ClsMain.FechaHoy, ClsMain.FechaHoy, cs.Cliente, 1, New List(Of String) From {"FACTURADO"})
        ' With the FACTURADO filter, the same client and day return nothing, because this order
        ' has not been invoiced.
        Assert.Empty(lista.lstPedido)
    End Sub

    <Fact>
    Public Sub EliminarPedidoBorraLineasYDejaElLog()
        Dim cs As cliente_sucursal = Nothing
        Dim cls = PedidoGuardado(cs)
        Dim id = cls.Pedido.id

        cls.IniciarTrn()
        cls.EliminarPedido()
        cls.gettrn.Commit()

        ' Fill returns False once the row is gone; the next checks need no lines left and at least
        ' one log row keyed by table "pedido" and the id as text.
        Assert.False(New pedido().Fill(id, ClsVariablesSesion.Instancia.getConn))
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of pedido_linea)(Nothing, "pedido_id", id))
        Assert.NotEmpty(TablaDB.ClsEntidadAbstract.FillListBy(Of log)(Nothing, "tabla", "pedido", "clave", CStr(id)))
    End Sub

    <Fact>
    Public Sub FacturarLosPedidosLosDejaFacturados()
        Dim cs As cliente_sucursal = Nothing
        Dim pedido = PedidoGuardado(cs).Pedido
        Dim ptoVta As New pto_vta
        ptoVta.Fill(1, ClsVariablesSesion.Instancia.getConn)

        Dim fact As New ClsFacturarPedidos
        fact.IniciarTrn()
        ' Invoices this single order with the payment form found by name, CTA CTE; both the
        ' invoice and the order's new state are committed together.
        fact.FacturarPedidos(New List(Of pedido) From {pedido}, ptoVta, ClsMain.FechaHoy, ClsEnumerados.Instancia.Formas_Pago.First(Function(f) f.nombre = "CTA CTE"), "ENTREGA", 1, False, New List(Of Integer), "")
        fact.gettrn.Commit()

        Assert.Single(fact.lstFactura)
        Dim lista As New ClsPedido
        lista.CargarPedidos(ClsMain.FechaHoy, ClsMain.FechaHoy, cs.Cliente, 1, New List(Of String) From {"FACTURADO"})
        ' After invoicing, the FACTURADO filter returns exactly this order.
        Assert.Equal(pedido.id, Assert.Single(lista.lstPedido).id)
    End Sub

    <Fact>
    Public Sub LaBusquedaDeClientesPideCadaPalabraDelNombre()
        Dim cs As cliente_sucursal = Nothing
        PedidoGuardado(cs)
        Dim cls As New ClsPedido With {.Zona = New zona With {.id = 0, .nombre = "TODAS"}}

        ' Both words match the client (nombre PEDIDO, ApeyNom CLIENTE PEDIDO); in the next search,
        ' "otro" matches neither, so the branch drops out.
        cls.CargarListaClienteSuc("pedido, cliente", "")
        Assert.Contains(cls.lstClienteSuc, Function(x) x.id = cs.id)
        cls.CargarListaClienteSuc("cliente otro", "")
        Assert.DoesNotContain(cls.lstClienteSuc, Function(x) x.id = cs.id)
    End Sub

    <Fact>
    Public Sub LasUnidadesPromocionadasSeCuentanPorCadaN()
        BaseDatos.AbrirSesion()
        Dim promo As New promocion_linea With {.vPLCantCadaAdic = "6", .vPLCantPromocionAdic = "1"}
        ' With one extra unit for every 6, 14 units give 14 \ 6 = 2 promoted units.
        Assert.Equal(2D, New ClsPedido().CantidadAgregar(promo, 14D))
    End Sub
    <Fact>
    Public Sub LaListaBuscaOtraVezLosPedidosDelCliente()
        Dim cs As cliente_sucursal = Nothing
        PedidoGuardado(cs)
        Using adm As New FrmAdmPedidos(cs.Cliente)
            adm.Show()
            ' Every state in the dropdown is checked, so the grid is not narrowed by state.
            For Each estado In CType(adm.Controls.Find("cbxRadEstado", True)(0), Telerik.WinControls.UI.RadCheckedDropDownList).Items.OfType(Of Telerik.WinControls.UI.RadCheckedListDataItem)
                estado.Checked = True
            Next
            Clic(adm, "btnBuscar")
            ' Searching a second time must still show a single row for the one saved order.
            Clic(adm, "btnBuscar")
            Assert.Equal(1, CType(adm.Controls.Find("dgvPedidos", True)(0), DataGridView).Rows.Count)
        End Using
    End Sub
End Class
