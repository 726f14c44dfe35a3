Imports modEntities
Imports Xunit

''' <summary>Los trabajos de pedidos hechos desde sus pantallas, como el usuario: modificar, buscar, reimprimir, facturar y el alta de cliente.</summary>
<Collection("BaseDatos")>
Public Class PedidosPantallaTests

    ''' <summary>La lista de pedidos del cliente, con todos los estados, buscada y con el pedido elegido.</summary>
    Private Shared Function Lista(cs As cliente_sucursal) As FrmAdmPedidos
        ' The administration form is built for the branch's client, and the search below lists the
        ' orders it finds for it.
        Dim adm As New FrmAdmPedidos(cs.Cliente)
        adm.Show()
        ' Every state in the Telerik drop-down is ticked so the search returns orders in any
        ' state, not only those in the default selection.
        For Each estado In Pantalla.Control(Of Telerik.WinControls.UI.RadCheckedDropDownList)(adm, "cbxRadEstado").Items.OfType(Of Telerik.WinControls.UI.RadCheckedListDataItem)
            estado.Checked = True
        Next
        Clic(adm, "btnBuscar")
        Dim grilla = Pantalla.Control(Of DataGridView)(adm, "dgvPedidos")
        ' Selects the first row only, so callers rely on the client having a single order, or on
        ' the wanted one coming first.
        grilla.Rows(0).Selected = True
        Return adm
    End Function

    ''' <summary>Ventas → Pedidos en la ventana principal, con todos los estados, buscada y con el pedido dado elegido.</summary>
    Private Shared Function DesdeElMenu(p As pedido) As FrmAdmPedidos
        ' Opens the list the way a user does, through the Ventas menu of the main MDI window, so
        ' the menu wiring is exercised too.
        Dim principal = DirectCast(ClsVariablesSesion.Instancia.GetMDI, FrmPrincipal)
        principal.mnuVentas.DropDownItems.Cast(Of ToolStripItem).Single(Function(i) i.Text = "Pedidos").PerformClick()
        ' The click opens the list as an MDI child; Last is taken because more than one
        ' FrmAdmPedidos may already be open among the children.
        Dim adm = principal.MdiChildren.OfType(Of FrmAdmPedidos).Last
        For Each estado In Pantalla.Control(Of Telerik.WinControls.UI.RadCheckedDropDownList)(adm, "cbxRadEstado").Items.OfType(Of Telerik.WinControls.UI.RadCheckedListDataItem)
            estado.Checked = True
        Next
        Pantalla.Control(Of Button)(adm, "btnBuscar").PerformClick()
        Dim grilla = Pantalla.Control(Of DataGridView)(adm, "dgvPedidos")
        ' Single throws if the order is missing from the grid or appears twice, so the test fails
        ' at once instead of acting on the wrong row.
        Pantalla.Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, pedido).id = p.id))
        Return adm
    End Function

    Private Shared Sub Guardar(frm As Form)
        ' Saving is bound to F10 in a non-public KeyDown handler, so reflection calls it with the
        ' form as sender, as a key press would.
        frm.GetType.GetMethod("FrmPedido_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {frm, New KeyEventArgs(Keys.F10)})
    End Sub

    ''' <summary>Da de alta una promoción de una línea, la aplica desde el menú a todas las líneas del pedido y lo guarda; devuelve la línea de la promoción.</summary>
    Private Shared Function PromocionAplicadaYGuardada(cls As ClsPedido, tipo As String, descuento As Decimal) As promocion_linea
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The order id in the description makes it unique, so the search text typed into
        ' DlgPromocion finds only this promotion.
        Dim desc = "PROMO PEDIDO " & cls.Pedido.id
        ' The promotion runs from yesterday to thirty days ahead, so today falls inside its
        ' validity.
        Dim prom As New promocion With {.descripcion = desc, .tipo = "DESCUENTO", .fecha_inicio = ClsMain.FechaHoy.AddDays(-1), .fecha_fin = ClsMain.FechaHoy.AddDays(30)}
        prom.Insert(conn, Nothing)
        Dim lin As New promocion_linea With {.promocion_id = prom.id, .descripcion = tipo, .tipo = tipo, .descuento = descuento}
        lin.Insert(conn, Nothing)
        Using frm As New FrmPedido(cls.Pedido)
            frm.Show()
            ' Every line is selected so the promotion applies to the whole order.
            Pantalla.Control(Of DataGridView)(frm, "dgvLnPedidos").SelectAll()
            ' The same handler answers every dialog the menu opens: it types the search text only
            ' into DlgPromocion, then presses Aceptar on each one.
            Pantalla.ConDialogos(Sub() Pantalla.Clic(frm, "mnuPromocion_Click"),
                                 Sub(d)
                                     If TypeOf d Is modStock.DlgPromocion Then Pantalla.Campo(Of TextBox)(d, "txtBuscar").Text = desc
                                     Pantalla.Campo(Of Button)(d, "btnAceptar").PerformClick()
                                 End Sub)
            ' Saving may raise dialogs; each is simply closed. The Using block disposes the form
            ' once it is saved.
            Pantalla.ConDialogos(Sub() Guardar(frm), Sub(d) d.Close())
        End Using
        Return lin
    End Function

    <Fact>
    Public Sub EliminarLaUltimaLineaDelPedidoLaQuitaYActualizaLosTotales()
        Dim cs As cliente_sucursal = Nothing
        Dim pedido = PedidosTests.PedidoGuardado(cs).Pedido
        Dim total = "", lineas = ""
        Using adm = DesdeElMenu(pedido)
            Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnModificar"),
                                 Sub(d)
                                     ' The handler may run for later dialogs too; it acts only on
                                     ' the FrmPedido, and only once, because after that total is
                                     ' no longer empty.
                                     If Not TypeOf d Is FrmPedido OrElse total <> "" Then Exit Sub
                                     Dim grilla = Pantalla.Control(Of DataGridView)(d, "dgvLnPedidos")
                                     ' Rows(1) is the second line; removing it leaves one line.
                                     Pantalla.Elegir(grilla, grilla.Rows(1))
                                     Pantalla.Clic(d, "btnEliminar")
                                     ' Both labels are read after the deletion and before saving,
                                     ' to check that the totals refresh on screen and not only in
                                     ' the database.
                                     total = Pantalla.Control(Of Label)(d, "lblSubTotalRedondeo").Text
                                     lineas = Pantalla.Control(Of Label)(d, "lblCantidadDeProductosCargados").Text
                                     Guardar(d)
                                 End Sub)
        End Using
        ' The expected text uses the culture's N2 format for 242, the value of the remaining line.
        Assert.Equal("Total: " & 242D.ToString("N2"), total)
        Assert.Equal("#Lineas:  1", lineas)
        ' A new query confirms that the deletion reached the database: one pedido_linea is left.
        Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of pedido_linea)(Nothing, "pedido_id", pedido.id))
    End Sub

    <Fact>
    Public Sub LaListaMuestraElVendedorLaZonaYElNumeroDeFactura()
        Dim cs As cliente_sucursal = Nothing
        Dim pedido = PedidosTests.PedidoGuardado(cs).Pedido
        ' The branch is moved to zone 14000 and stored, so the list must show that zone's name,
        ' which the test expects to be CENTRO.
        cs.zona_id = 14000
        cs.Update(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim fact As New ClsFacturarPedidos
        ' Invoicing runs in its own transaction and is committed before the list opens, so the
        ' list's query sees the invoice and its number.
        fact.IniciarTrn()
        ' The order is invoiced at point of sale 1, dated today.
        fact.FacturarPedidos(New List(Of pedido) From {pedido}, ClsEnumerados.Instancia.lstPtoVtaSucursal.First(Function(p) p.id = 1), ClsMain.FechaHoy, Nothing, "ENTREGA", 1)
        fact.gettrn.Commit()
        Using adm = DesdeElMenu(pedido)
            Dim fila = Pantalla.Control(Of DataGridView)(adm, "dgvPedidos").CurrentRow
            Assert.Equal("ADMINISTRADOR", fila.Cells("colVendedorPedido").Value)
            Assert.Equal("CENTRO", fila.Cells("colZonaPedido").Value)
            ' The number in the row must match the one the invoicing produced.
            Assert.Equal(fact.lstFactura.Single.nro_factura, fila.Cells("colNroFactura").Value)
        End Using
    End Sub

    <Fact>
    Public Sub FacturarUnPedidoConUnaLineaBonificadaDejaElAsientoBalanceado()
        Dim cs As cliente_sucursal = Nothing
        Dim cls = PedidosTests.PedidoGuardado(cs)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The 10 bonus is written straight to the database, so the list and its invoicing read it
        ' from there, not from this object.
        cls.Pedido.lst_Pedido_linea.First.bonificacion = 10D
        cls.Pedido.lst_Pedido_linea.First.Update(conn, Nothing)
        Using adm = DesdeElMenu(cls.Pedido)
            Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnCargarFactura"),
                                 Sub(d) Pantalla.Control(Of Button)(d, "btnFacturar").PerformClick())
        End Using
        Dim fac = factura.FillListWhere(Of factura)(conn, "entidad_id = @p0", cs.cliente_id).Single
        ' With the 10 bonus the expected invoice total is 353, that is 10 below the order's 363
        ' without the bonus.
        Assert.Equal(353D, fac.v_TotalFactura)
        Dim asiento = TablaDB.ClsEntidadAbstract.FillListWhere(Of libro_diario)(conn, "proceso_id = @p0", fac.proceso_id)
        ' The ledger entries of the invoice's process must balance: total debit equals total
        ' credit.
        Assert.Equal(asiento.Sum(Function(x) x.haber), asiento.Sum(Function(x) x.debe))
    End Sub

    ''' <summary>Tras un Cargar Factura fallido (sin stock), el segundo intento en la misma lista factura todas las líneas con stock; el pedido queda facturado y el pedido nuevo no lo ofrece como pendiente.</summary>
    <Fact>
    Public Sub FacturarDeNuevoTrasUnIntentoFallidoFacturaElPedido()
        Dim cs As cliente_sucursal = Nothing
        Dim cls = PedidosTests.PedidoGuardado(cs)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        For Each d In ClsEnumerados.Instancia.lst_Deposito
            ' One unit of the first line's product is placed in every deposit, so its stock is
            ' limited and known.
            Call New producto_cantidad With {.producto_id = cls.Pedido.lst_Pedido_linea.First.producto_id, .deposito_id = d.id, .cantidad = 1D}.Insert(conn, Nothing)
        Next
        ' La segunda línea pide más que el stock: falla ya vinculada la primera.
        cls.Pedido.lst_Pedido_linea.Last.cantidad = 2D
        ' The quantities are updated in the database, which the invoicing reads; the two lines of
        ' this product ask for 1 and 2 units.
        cls.Pedido.lst_Pedido_linea.Last.Update(conn, Nothing)
        cls.Pedido.lst_Pedido_linea.First.cantidad = 1D
        cls.Pedido.lst_Pedido_linea.First.Update(conn, Nothing)
        Dim sinStock As New producto With {.descripcion = "SIN STOCK", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        sinStock.Insert(conn, Nothing)
        ' A third line is added directly in the database for a product with no stock, so it can
        ' never be invoiced while negative stock is not allowed.
        Call New pedido_linea With {.pedido_id = cls.Pedido.id, .producto_id = sinStock.id, .descripcion = "SIN STOCK", .cantidad = 1D, .precio = 121D, .iva = 21D, .moneda_id = 1}.Insert(conn, Nothing)
        ' The parameter is read, with SI as its default, before the UPDATE below, which can only
        ' change a row that already exists.
        parametro.GetValor("FACTURAR CON STOCK NEGATIVO", "SI", "")
        Dim stockNegativo = Sub(v As String)
                                Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE parametro SET valor = @v WHERE nombre = 'FACTURAR CON STOCK NEGATIVO'", conn)
                                    cmd.Parameters.AddWithValue("@v", v)
                                    cmd.ExecuteNonQuery()
                                End Using
                            End Sub
        ' -1 marks "not yet counted", so the nested handler runs once and a final 0 means the
        ' order was really not offered.
        Dim pendientes = -1
        Using adm = DesdeElMenu(cls.Pedido)
            Try
                ' Negative stock is turned off so the first Cargar Factura fails for lack of
                ' stock.
                stockNegativo("NO")
                Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnCargarFactura"),
                                     Sub(d) Pantalla.Control(Of Button)(d, "btnFacturar").PerformClick())
                ' Llega stock para las dos líneas del producto; el otro sigue sin stock.
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE producto_cantidad SET cantidad = 2 WHERE producto_id = @p", conn)
                    ' Stock for the product rises to 2 in every deposit, enough for both of its
                    ' lines; the other product still has none.
                    cmd.Parameters.AddWithValue("@p", cls.Pedido.lst_Pedido_linea.First.producto_id)
                    cmd.ExecuteNonQuery()
                End Using
                Dim grilla = Pantalla.Control(Of DataGridView)(adm, "dgvPedidos")
                ' The order is chosen again in the same list after the failed attempt, so the
                ' second attempt starts from the list's state after the failure.
                Pantalla.Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, pedido).id = cls.Pedido.id))
                Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnCargarFactura"),
                                     Sub(d) Pantalla.Control(Of Button)(d, "btnFacturar").PerformClick())
            Finally
                ' Finally puts SI back even if an assertion or click fails, so later tests in the
                ' collection see the parameter as before.
                stockNegativo("SI")
            End Try
            ' El pedido nuevo no ofrece el pedido facturado entre los pendientes de Buscar pedido pendiente.
            Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnAgregarPedido"),
                                 Sub(d)
                                     ' Acts only on the new FrmPedido, and only the first time;
                                     ' later calls for other dialogs are skipped.
                                     If Not TypeOf d Is FrmPedido OrElse pendientes >= 0 Then Exit Sub
                                     Pantalla.ConDialogos(Sub() Pantalla.Control(Of Button)(d, "btnBuscarPedido").PerformClick(),
                                                          Sub(dlg)
                                                              If Not TypeOf dlg Is DlgPedidos Then Exit Sub
                                                              ' Counts the rows holding the invoiced order; the
                                                              ' test expects none.
                                                              pendientes = Pantalla.Control(Of DataGridView)(dlg, "dgvPedidos").Rows.Cast(Of DataGridViewRow).Count(Function(r) DirectCast(r.DataBoundItem, pedido).id = cls.Pedido.id)
                                                              dlg.Close()
                                                          End Sub)
                                     d.Close()
                                 End Sub)
        End Using
        ' Single also checks that the failed attempt left no second invoice for the client.
        Dim fac = factura.FillListWhere(Of factura)(conn, "entidad_id = @p0", cs.cliente_id).Single
        ' Only the two lines with stock are invoiced; the line without stock is left out.
        Assert.Equal(2, fac.lst_FacturaLinea.Count)
        Assert.Equal(0, pendientes)
    End Sub

    <Fact>
    Public Sub EliminarElPedidoDesdeLaListaLoBorra()
        Dim cs As cliente_sucursal = Nothing
        Dim pedido = PedidosTests.PedidoGuardado(cs).Pedido
        Using adm = DesdeElMenu(pedido)
            ' A null handler is passed, so the test supplies no answers of its own to the dialogs
            ' the deletion opens.
            Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnEliminar"), Nothing)
            Assert.DoesNotContain(Pantalla.Control(Of DataGridView)(adm, "dgvPedidos").Rows.Cast(Of DataGridViewRow), Function(r) DirectCast(r.DataBoundItem, pedido).id = pedido.id)
        End Using
        ' Fill returning False shows the row is gone from the database, not just from the grid.
        Assert.False(New pedido().Fill(pedido.id, ClsVariablesSesion.Instancia.getConn))
    End Sub

    <Fact>
    Public Sub ElRecargoDelPedidoModificadoDesdeLaListaAgregaSuLinea()
        Dim cs As cliente_sucursal = Nothing
        Dim pedido = PedidosTests.PedidoGuardado(cs).Pedido
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim prom As New promocion With {.descripcion = "RECARGO PEDIDO " & pedido.id, .tipo = "RECARGO", .fecha_inicio = ClsMain.FechaHoy.AddDays(-1), .fecha_fin = ClsMain.FechaHoy.AddDays(30)}
        prom.Insert(conn, Nothing)
        ' A surcharge is stored with a negative amount: -50 of type IMPORTE.
        Dim lin As New promocion_linea With {.promocion_id = prom.id, .descripcion = "FLETE", .tipo = "IMPORTE", .descuento = -50D}
        lin.Insert(conn, Nothing)
        Dim hecho = False
        Using adm = DesdeElMenu(pedido)
            Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnModificar"),
                                 Sub(d)
                                     ' The hecho flag keeps the outer handler from running again
                                     ' for the dialogs that open inside it.
                                     If Not TypeOf d Is FrmPedido OrElse hecho Then Exit Sub
                                     hecho = True
                                     Pantalla.Control(Of DataGridView)(d, "dgvLnPedidos").SelectAll()
                                     Pantalla.ConDialogos(Sub() Pantalla.Clic(d, "mnuRecargo"),
                                                          Sub(i)
                                                              ' The inner handler skips the FrmPedido itself and
                                                              ' accepts any other dialog, typing the promotion
                                                              ' name first when it is DlgPromocion.
                                                              If TypeOf i Is FrmPedido Then Exit Sub
                                                              If TypeOf i Is modStock.DlgPromocion Then Pantalla.Campo(Of TextBox)(i, "txtBuscar").Text = prom.descripcion
                                                              Pantalla.Campo(Of Button)(i, "btnAceptar").PerformClick()
                                                          End Sub)
                                     Guardar(d)
                                 End Sub)
        End Using
        Dim recargo = TablaDB.ClsEntidadAbstract.FillListBy(Of pedido_linea)(Nothing, "pedido_id", pedido.id).Single(Function(l) l.promocion_linea_id = lin.id)
        ' The added line keeps the surcharge as a bonus of -50, linked to the promotion line.
        Assert.Equal(-50D, recargo.bonificacion)
    End Sub

    <Fact>
    Public Sub ModificarElPedidoDesdeLaListaGuardaLaNuevaCantidad()
        Dim cs As cliente_sucursal = Nothing
        Dim ped = PedidosTests.PedidoGuardado(cs).Pedido
        Dim id = ped.id
        ' Con una promoción automática del producto, la cantidad nueva de la línea no se cuenta dos veces.
        Dim prom As New promocion With {.descripcion = "AUTOMATICA " & id, .tipo = "DESCUENTO", .fecha_inicio = ClsMain.FechaHoy.AddDays(-1), .fecha_fin = ClsMain.FechaHoy.AddDays(30)}
        prom.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' vAutomaticaAdic with aplicable FACTURA LINEA CLIENTE marks the 10% promotion as
        ' automatic for that product's lines.
        Call New promocion_linea With {.promocion_id = prom.id, .descripcion = "DIEZ", .tipo = "PORCENTAJE", .descuento = 10D, .aplicable = "FACTURA LINEA CLIENTE", .producto_id = ped.lst_Pedido_linea.First.producto_id, .vAutomaticaAdic = True}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim hecho = False
        Using adm = Lista(cs)
            Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnModificar_Click"),
                                 Sub(d)
                                     If TypeOf d Is FrmPedido AndAlso Not hecho Then
                                         hecho = True
                                         Dim lineas = Pantalla.Control(Of DataGridView)(d, "dgvLnPedidos")
                                         ' The selection is cleared first, so only the first line
                                         ' is the one edited.
                                         lineas.ClearSelection()
                                         lineas.Rows(0).Selected = True
                                         Pantalla.ConDialogos(Sub() Pantalla.Clic(d, "btnModificar_Click"),
                                                              Sub(i)
                                                                  ' Only the quantity prompt, FrmIngresar, is
                                                                  ' answered, with 5; other dialogs are ignored.
                                                                  If Not TypeOf i Is modFunciones.FrmIngresar Then Exit Sub
                                                                  Pantalla.Campo(Of TextBox)(i, "txtDato").Text = "5"
                                                                  Pantalla.Campo(Of Button)(i, "btnAceptar").PerformClick()
                                                              End Sub)
                                         ' Saves with F10 through the non-public KeyDown handler,
                                         ' as Guardar does.
                                         d.GetType.GetMethod("FrmPedido_KeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d, {d, New KeyEventArgs(Keys.F10)})
                                     End If
                                 End Sub)
        End Using
        Dim guardadas = TablaDB.ClsEntidadAbstract.FillListBy(Of pedido_linea)(Nothing, "pedido_id", id)
        ' The order must keep its two lines, with no extra line from the automatic promotion, and
        ' one of them must have the new quantity of 5.
        Assert.Equal(2, guardadas.Count)
        Assert.Contains(guardadas, Function(l) l.cantidad = 5D)
    End Sub

    ''' <summary>Con una promoción automática del producto, la línea que se agrega al pedido nuevo la lleva con la cantidad pedida.</summary>
    <Fact>
    Public Sub LaLineaConPromocionAutomaticaGuardaLaCantidadPedida()
        Dim cs As cliente_sucursal = Nothing
        Dim anterior = PedidosTests.PedidoGuardado(cs).Pedido
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' Una promoción automática ya vencida no se aplica.
        Dim vencida As New promocion With {.descripcion = "VENCIDA " & anterior.id, .tipo = "DESCUENTO", .fecha_inicio = ClsMain.FechaHoy.AddDays(-30), .fecha_fin = ClsMain.FechaHoy.AddDays(-1)}
        vencida.Insert(conn, Nothing)
        Call New promocion_linea With {.promocion_id = vencida.id, .descripcion = "VEINTE", .tipo = "PORCENTAJE", .descuento = 20D, .aplicable = "FACTURA LINEA CLIENTE", .producto_id = anterior.lst_Pedido_linea.First.producto_id, .vAutomaticaAdic = True}.Insert(conn, Nothing)
        Dim prom As New promocion With {.descripcion = "AUTOMATICA " & anterior.id, .tipo = "DESCUENTO", .fecha_inicio = ClsMain.FechaHoy.AddDays(-1), .fecha_fin = ClsMain.FechaHoy.AddDays(30)}
        prom.Insert(conn, Nothing)
        Dim lin As New promocion_linea With {.promocion_id = prom.id, .descripcion = "DIEZ", .tipo = "PORCENTAJE", .descuento = 10D, .aplicable = "FACTURA LINEA CLIENTE", .producto_id = anterior.lst_Pedido_linea.First.producto_id, .vAutomaticaAdic = True}
        lin.Insert(conn, Nothing)
        ' OnKeyDown is protected on Control, so reflection raises Enter on the textbox just as
        ' typing Enter would.
        Dim tecla = Sub(c As Control) GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {New KeyEventArgs(Keys.Enter)})
        Dim hecho = False
        Using adm = Lista(cs)
            Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnAgregarPedido"),
                                 Sub(d)
                                     If Not TypeOf d Is FrmPedido OrElse hecho Then Exit Sub
                                     hecho = True
                                     ' Enter is pressed on the code, the quantity and then the
                                     ' bonus box, the order in which the form is expected to add
                                     ' the line.
                                     Pantalla.Control(Of TextBox)(d, "txtCodigoProducto").Text = anterior.lst_Pedido_linea.First.Producto.cod_bar
                                     tecla(Pantalla.Control(Of TextBox)(d, "txtCodigoProducto"))
                                     Pantalla.Control(Of TextBox)(d, "txtCantidadPedido").Text = "2"
                                     tecla(Pantalla.Control(Of TextBox)(d, "txtCantidadPedido"))
                                     tecla(Pantalla.Control(Of TextBox)(d, "txtBonif"))
                                     ' Saves, closing every dialog other than the order form
                                     ' itself.
                                     Pantalla.ConDialogos(Sub() Guardar(d), Sub(i) If Not TypeOf i Is FrmPedido Then i.Close())
                                 End Sub)
        End Using
        ' The new order is the client's only order besides the one made at setup.
        Dim nuevo = TablaDB.ClsEntidadAbstract.FillListBy(Of pedido)(Nothing, "cliente_sucursal_id", cs.id).Single(Function(p) p.id <> anterior.id)
        Dim linea = Assert.Single(nuevo.lst_Pedido_linea)
        Assert.Equal(2D, linea.cantidad)
        ' The line carries the valid automatic promotion, not the expired one, and the quantity
        ' typed, 2.
        Assert.Equal(lin.id, linea.promocion_linea_id)
    End Sub

    <Fact>
    Public Sub ElPedidoPendienteSeEligeEnDlgPedidosDesdeElPedidoNuevo()
        Dim cs As cliente_sucursal = Nothing
        Dim pendiente = PedidosTests.PedidoGuardado(cs).Pedido
        Dim nro = "", lineas = 0, aLaVista = False, mostrado = ""
        Using adm = DesdeElMenu(pendiente)
            Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnAgregarPedido"),
                                 Sub(d)
                                     If Not TypeOf d Is FrmPedido OrElse nro <> "" Then Exit Sub
                                     ' Ningún otro control tapa el botón.
                                     Dim boton = Pantalla.Control(Of Button)(d, "btnBuscarPedido")
                                     ' GetChildAtPoint at the button's centre, using integer
                                     ' division, returns the button only if no sibling control
                                     ' covers it.
                                     aLaVista = boton.Parent.GetChildAtPoint(New Drawing.Point(boton.Left + boton.Width \ 2, boton.Top + boton.Height \ 2)) Is boton
                                     Pantalla.ConDialogos(Sub() boton.PerformClick(),
                                                          Sub(dlg)
                                                              If Not TypeOf dlg Is DlgPedidos Then Exit Sub
                                                              Dim grilla = Pantalla.Control(Of DataGridView)(dlg, "dgvPedidos")
                                                              Dim fila = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, pedido).id = pendiente.id)
                                                              ' The formatted cell value is read, as shown to the
                                                              ' user, to compare it with the order number.
                                                              mostrado = CStr(fila.Cells("colNroPediro").FormattedValue)
                                                              ' The row is clicked as a user would before Aceptar,
                                                              ' so the dialog takes its choice from the click.
                                                              Pantalla.ClicEnFila(grilla, fila.Index)
                                                              Pantalla.Control(Of Button)(dlg, "btnAceptar").PerformClick()
                                                          End Sub)
                                     ' The form must show the chosen order's number and load its
                                     ' two lines.
                                     nro = Pantalla.Control(Of Label)(d, "lblNro").Text
                                     lineas = Pantalla.Control(Of DataGridView)(d, "dgvLnPedidos").RowCount
                                     d.Close()
                                 End Sub)
        End Using
        Assert.True(aLaVista)
        Assert.Equal(pendiente.nro, mostrado)
        Assert.Equal("Nro. " & pendiente.nro, nro)
        Assert.Equal(2, lineas)
    End Sub

    <Fact>
    Public Sub ReimprimirElPedidoMuestraSuComprobante()
        Dim cs As cliente_sucursal = Nothing
        PedidosTests.PedidoGuardado(cs)
        ' La lista ofrece reimprimir donde se usa el comprobante de pedido.
        FacturaExistenciaGuardarTests.CambiarParametro("USA COMPROBANTE PEDIDO", "1")
        Dim reporte As Object = Nothing
        Using adm = Lista(cs)
            Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnReimprimir_Click"),
                                 Sub(d)
                                     ' DirectCast throws if the dialog is not FrmConsultaReports,
                                     ' so any other dialog fails the test.
                                     reporte = DirectCast(d, modReportes.FrmConsultaReports).ReportViewer1.Report
                                     d.Close()
                                 End Sub)
        End Using
        Assert.IsType(Of modReportes.rptPedidoCliente)(reporte)
    End Sub

    <Fact>
    Public Sub ElAltaDeClienteDelPedidoLoCargaSiTieneSucursalEnLaZona()
        ' Opens a fresh session before the form is built, since this test starts without an order
        ' made in setup.
        BaseDatos.AbrirSesion()
        ' A random suffix keeps the surname unique, so the label check cannot match an older
        ' client.
        Dim apellido = "ALTA " & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper
        Using frm As New FrmPedidoDalvoRo(ClsVariablesSesion.Instancia)
            frm.Show()
            ' FrmPedidoDalvoRo holds exactly one FrmPedido among its controls; Single fails
            ' otherwise.
            Dim pedido = frm.Controls.OfType(Of FrmPedido).Single
            Dim zona = Pantalla.Control(Of ComboBox)(pedido, "cbxZona")
            ' Zone 14000 is chosen both on the order and for the new client, so the client has a
            ' branch in the order's zone.
            zona.SelectedItem = zona.Items.Cast(Of zona).Single(Function(z) z.id = 14000)
            ' El botón se ve entero dentro del grupo de datos del pedido.
            Dim boton = Pantalla.Control(Of Button)(frm, "btnAltaDeCliente")
            ' The button's bounds must lie fully inside its parent's client area, so it is shown
            ' whole.
            Assert.True(boton.Parent.ClientRectangle.Contains(boton.Bounds))
            Pantalla.ConDialogos(Sub() Pantalla.Clic(frm, "btnAltaDeCliente_Click"),
                                 Sub(d)
                                     Pantalla.Campo(Of TextBox)(d, "txtApellido").Text = apellido
                                     Dim zonaCliente = Pantalla.Campo(Of ComboBox)(d, "cbxZona")
                                     zonaCliente.SelectedItem = zonaCliente.Items.Cast(Of zona).Single(Function(z) z.id = 14000)
                                     ' The failure message lists the loaded zone ids and the
                                     ' combo's item count to show why the zone could not be
                                     ' chosen.
                                     Assert.True(zonaCliente.SelectedIndex >= 0, String.Join(",", ClsEnumerados.Instancia.lstZona.Select(Function(z) z.id)) & " / " & zonaCliente.Items.Count)
                                     Pantalla.Campo(Of Button)(d, "btnAceptar").PerformClick()
                                 End Sub)
            Assert.Equal(apellido, Pantalla.Control(Of Label)(pedido, "lblCliente").Text)
            ' Once the client is loaded, the order's line group is enabled for adding lines.
            Assert.True(Pantalla.Control(Of GroupBox)(pedido, "gbxPedidoLinea").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub FacturarDesdeLaListaRegistraElDevengamientoYGuardaLasFacturasComoPdf()
        Dim cs As cliente_sucursal = Nothing
        Dim pedido = PedidosTests.PedidoGuardado(cs).Pedido
        Using adm = Lista(cs)
            Pantalla.ConDialogos(Sub() Pantalla.Clic(adm, "btnCargarFactura_Click"),
                                 Sub(d) Pantalla.Control(Of Button)(d, "btnFacturar").PerformClick())
            ' The client has exactly one invoice, the one just created.
            Dim fac = factura.FillListWhere(Of factura)(Nothing, "entidad_id = @p0", cs.cliente_id).Single
            ' Takes the last accrual recorded today for FACTURAR PEDIDOS and checks that the
            ' invoice's process is among its processes.
            Dim dev = devengamiento.FillListByParameters(ClsVariablesSesion.Instancia.getConn, ClsMain.FechaHoy, ClsMain.FechaHoy, "FACTURAR PEDIDOS").Last
            Assert.Contains(fac.proceso_id, devengamiento_proceso.FillListByDevengamientoIds(New List(Of Integer) From {dev.id}, Nothing).Select(Function(x) x.proceso_id))
            ' El punto de venta electrónico imprime las facturas como PDF.
            Assert.True(IO.File.Exists(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "FacturasElectronicas", fac.v_PrefijoTipoNro & ".pdf")))

        End Using
    End Sub

    <Fact>
    Public Sub LaPromocionDelPedidoBonificaElPorcentajeDeLasLineasElegidas()
        Dim cs As cliente_sucursal = Nothing
        Dim cls = PedidosTests.PedidoGuardado(cs)
        ' A 10% promotion is applied to all lines and the order saved.
        Dim lin = PromocionAplicadaYGuardada(cls, "PORCENTAJE", 10D)
        Dim lineas = TablaDB.ClsEntidadAbstract.FillListBy(Of pedido_linea)(Nothing, "pedido_id", cls.Pedido.id)
        Dim promo = lineas.Single(Function(l) l.promocion_linea_id = lin.id)
        ' 36.3 is 10% of 363, the sum of the order's two lines.
        Assert.Equal(36.3D, promo.bonificacion)
        ' La línea de la promoción va después de las del pedido.
        Assert.True(promo.vOrdenAdic > lineas.Where(Function(l) l IsNot promo).Max(Function(l) l.vOrdenAdic))
    End Sub

    ''' <summary>Un descuento cuyo IVA supera el del grupo de IVA mayor se reparte: ese grupo toma su bruto menos 0,10 y el resto va a la alícuota del segundo.</summary>
    <Fact>
    Public Sub LaPromocionQueSuperaElIvaDelGrupoMayorSeRepartePorAlicuota()
        Dim cs As cliente_sucursal = Nothing
        Dim cls = PedidosTests.PedidoGuardado(cs)
        ' Only the object in memory changes; the form is opened on this same order, so it sees the
        ' second line at 10.5% IVA.
        cls.Pedido.lst_Pedido_linea(1).iva = 10.5D
        Dim lin = PromocionAplicadaYGuardada(cls, "IMPORTE", 300D)
        Dim promos = TablaDB.ClsEntidadAbstract.FillListBy(Of pedido_linea)(Nothing, "pedido_id", cls.Pedido.id).Where(Function(l) l.promocion_linea_id = lin.id).OrderBy(Function(l) l.iva).ToList
        ' The 300 discount is split into one line per rate, ordered here by rate.
        Assert.Equal({10.5D, 21D}, promos.Select(Function(l) l.iva))
        ' The 21% group takes its gross of 242 less 0.10, that is 241.9; the remaining 300 - 241.9
        ' = 58.1 goes to 10.5%.
        Assert.Equal({58.1D, 241.9D}, promos.Select(Function(l) l.bonificacion))
    End Sub

    <Fact>
    Public Sub ElPedidoSinClienteOSinLineasNoSeGuarda()
        Dim cs As cliente_sucursal = Nothing
        PedidosTests.PedidoGuardado(cs)
        ' An empty cliente stands for an order with no client chosen.
        Using sinCliente As New FrmPedido(New cliente, False)
            sinCliente.Show()
            Guardar(sinCliente)
            ' Saving without a client sets the error on the client name box.
            Assert.Equal("Elija el cliente del pedido.", Pantalla.Campo(Of ErrorProvider)(sinCliente, "erpError").GetError(Pantalla.Control(Of TextBox)(sinCliente, "txtClienteAyN")))
        End Using
        Using sinLineas As New FrmPedido(cs.Cliente, False)
            sinLineas.Show()
            Guardar(sinLineas)
            ' Saving with a client but no lines sets the error on the product code box.
            Assert.Equal("El pedido no tiene líneas.", Pantalla.Campo(Of ErrorProvider)(sinLineas, "errPedidoLinea").GetError(Pantalla.Control(Of TextBox)(sinLineas, "txtCodigoProducto")))
            ' A failed save leaves the form open so the user can correct it.
            Assert.False(sinLineas.IsDisposed)
        End Using
        ' Neither attempt stored an order; only the one from setup remains.
        Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of pedido)(Nothing, "cliente_sucursal_id", cs.id))
    End Sub

    <Fact>
    Public Sub EliminarElPedidoEnDlgPedidosLoSacaDeLosPendientes()
        Dim cs As cliente_sucursal = Nothing
        Dim pendiente = PedidosTests.PedidoGuardado(cs).Pedido
        ' Even with an empty list, the dialog is expected to show the pending order in its grid.
        Using dlg As New DlgPedidos(New List(Of pedido))
            dlg.Show()
            Dim grilla = Pantalla.Control(Of DataGridView)(dlg, "dgvPedidos")
            Pantalla.Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, pedido).id = pendiente.id))
            ' A null handler is passed, so the test gives no answers of its own to the dialogs the
            ' deletion opens.
            Pantalla.ConDialogos(Sub() Pantalla.Clic(dlg, "btnEliminar_Click"), Nothing)
            Assert.DoesNotContain(grilla.Rows.Cast(Of DataGridViewRow), Function(r) DirectCast(r.DataBoundItem, pedido).id = pendiente.id)
        End Using
        ' Fill returning False confirms the order was deleted from the database.
        Assert.False(New pedido().Fill(pendiente.id, ClsVariablesSesion.Instancia.getConn))
    End Sub
End Class
