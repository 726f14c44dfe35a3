Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La lista de facturas abierta desde Ventas → Facturas de la ventana principal.</summary>
<Collection("BaseDatos")>
Public Class FrmAdmFacturasVtaMenuPrincipalTests
    ''' <summary>Abre la lista desde el menú de la ventana principal y elige la factura.</summary>
    Friend Shared Function ListaDesdeElMenu(fac As factura) As FrmAdmFacturasVta
        BaseDatos.AbrirSesion()
        Dim principal = CType(ClsVariablesSesion.Instancia.GetMDI, FrmPrincipal)
        ' Clicking the Facturas item under mnuVentas opens the list as an MDI child, and Last
        ' takes the list most recently opened when several are open.
        principal.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Facturas").PerformClick()
        Dim frm = principal.MdiChildren.OfType(Of FrmAdmFacturasVta).Last
        Dim grilla = Control(Of DataGridView)(frm, "dgvFacturas")
        ' The row is picked by the id of its bound factura, and First throws if the new invoice is
        ' not in the list.
        Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).First(Function(r) CType(r.DataBoundItem, factura).id = fac.id))
        Return frm
    End Function

    <Fact>
    Public Sub CambiarVencimientoDelPagoEnCuentaCorrienteLoGuarda()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        ' One payment covers the whole 242 of the sale (2 x 121), in one installment due today, so
        ' the new due date is a real change.
        venta.lst_Pago = New List(Of pago) From {New pago With {.forma_pago_id = 2, .importe = 242D, .PagoCtaCte = New pago_ctacte With {.cuotas = 1, .vencimiento = ClsMain.FechaHoy}}}
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        ' 45 days ahead is always different from the stored due date of today.
        Dim vto = ClsMain.FechaHoy.AddDays(45)
        Using frm = ListaDesdeElMenu(fac)
            Dim pagos = Control(Of DataGridView)(frm, "dgvPagos")
            ' The payment row is selected before the menu opens, because the item is enabled from
            ' the row under it.
            Elegir(pagos, pagos.Rows(0))
            ' El menú de la grilla de pagos: su ítem se habilita al abrirlo sobre un pago en cuenta corriente.
            pagos.ContextMenuStrip.Show(pagos, New Point(5, 5))
            Dim item = pagos.ContextMenuStrip.Items("CambiarVencimientoToolStripMenuItem")
            Assert.True(item.Enabled)
            ' The new date is typed in the current culture's short date format ("d").
            Using t = DialogosFacturas.Contestar(Function(f) FrmAdmFacturasVtaMenuTests.Ingresar(f, vto.ToString("d")))
                item.PerformClick()
            End Using
            ' The menu was opened with Show, not by a right click, so it is closed by hand.
            pagos.ContextMenuStrip.Close()
        End Using
        ' A new factura is filled from the database, so the assertion reads what was saved.
        Dim guardado As New factura
        guardado.Fill(fac.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(vto, guardado.lst_Pago.Single.PagoCtaCte.vencimiento)
        ' La deuda en el libro diario vence con el pago.
        Assert.Equal(vto, libro_diario.FillListByProceso(fac.proceso_id, ClsVariablesSesion.Instancia.getConn).Single(Function(l) l.cuota = 1).vencimiento)
    End Sub

    <Fact>
    Public Sub LaColumnaIvaMuestraElIvaDeLaLinea()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Using frm = ListaDesdeElMenu(fac)
            ' 242 gross / 1.21 = 200 net, and 242 - 200 gives 42 in the IVA cell of the first
            ' line.
            Dim lineas = Control(Of DataGridView)(frm, "dgvFacturaLineas")
            ' 2 x 121 con el 21 % incluido.
            Assert.Equal(42D, CDec(lineas.Rows(0).Cells("IVA").Value))
        End Using
    End Sub

    <Fact>
    Public Sub ActualizarElvafenDeUnaNotaDeCreditoSinPedidoWebLaMarca()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        ' NotaDeCredito issues a credit note against fac, and the list is then opened on the note,
        ' not on the invoice.
        Dim cls = ClsFacturaVtaTests.NotaDeCredito(fac)
        Dim avisos As List(Of String)
        Using frm = ListaDesdeElMenu(cls.Factura)
            Dim grilla = Control(Of DataGridView)(frm, "dgvFacturas")
            grilla.ContextMenuStrip.Show(grilla, New Point(5, 5))
            ' Responder runs the click and returns the messages it answered, and exactly one
            ' notice is expected.
            avisos = Respuestas.Responder(Sub() grilla.ContextMenuStrip.Items("btnActualizarElvafen").PerformClick())
            grilla.ContextMenuStrip.Close()
        End Using
        Assert.Single(avisos)
        Dim nota As New factura
        nota.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn)
        ' The note is read back so its vElvafenActualizadosAdic flag comes from the database.
        Assert.Equal(1, CInt(nota.vElvafenActualizadosAdic))
    End Sub

    <Fact>
    Public Sub CambiarNumeroEntrePuntosNoFiscalesNoGuardaLineaDeLote()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        ' An 8-digit random number after the 0002- prefix keeps reruns from landing on a number an
        ' earlier run already saved.
        Dim nro = "0002-" & New Random().Next(10000000, 99999999)
        Using frm = ListaDesdeElMenu(fac)
            Dim grilla = Control(Of DataGridView)(frm, "dgvFacturas")
            grilla.ContextMenuStrip.Show(grilla, New Point(5, 5))
            ' ToolStripMenuItem1 is the submenu that holds the modify items, such as
            ' btnModificarNro, btnModifFormaPago and the conversion items.
            Dim modificar = CType(grilla.ContextMenuStrip.Items("ToolStripMenuItem1"), ToolStripMenuItem)
            Using t = DialogosFacturas.Contestar(Function(f) FrmAdmFacturasVtaMenuTests.Ingresar(f, nro))
                modificar.DropDownItems("btnModificarNro").PerformClick()
            End Using
            grilla.ContextMenuStrip.Close()
        End Using
        Dim g As New factura
        g.Fill(fac.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(nro, g.nro_factura)
        ' After the number change, no fiscal_lote_linea may refer to the invoice.
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of fiscal_lote_linea)(Nothing, "factura_id", fac.id))
    End Sub

    <Fact>
    Public Sub LaNotaDeCreditoPorDevolucionGuardaLasLineasDevueltasYSuTipo()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        ' Vendida a una sucursal del cliente, como la guarda la pantalla de venta.
        Dim cs As New cliente_sucursal With {.cliente_id = venta.entidad_id, .nombre = "DEPOSITO", .direccion = "BELGRANO 50"}
        ' The branch belongs to the sale's own client, and its name and address come back joined
        ' in the credit note below.
        cs.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        venta.vIdClienteSucAdic = cs.id
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        ' vueltas counts how many times the product and quantity dialog is answered in the second
        ' pass.
        Dim vueltas = 0
        Using frm = ListaDesdeElMenu(fac)
            Dim grilla = Control(Of DataGridView)(frm, "dgvFacturas")
            grilla.ContextMenuStrip.Show(grilla, New Point(5, 5))
            ' Descartada una devolución, la factura de la lista conserva su pago.
            Dim descartada = False
            ' The first pass returns True for every FrmVentaAgilProdCant but cancels only the
            ' first one, and BeginInvoke posts the click so it runs once the dialog is handling
            ' messages.
            Using t = DialogosFacturas.Contestar(Function(f)
                                                     If TypeOf f IsNot FrmVentaAgilProdCant Then Return False
                                                     If Not descartada Then f.BeginInvoke(New Action(Sub() Control(Of Button)(f, "btnCancelar").PerformClick()))
                                                     descartada = True
                                                     Return True
                                                 End Function)
                grilla.ContextMenuStrip.Items("btnFacNotaCredDevol").PerformClick()
            End Using
            ' After the discarded return, the listed payments still add up to the full 242.
            Assert.Equal(242D, Control(Of DataGridView)(frm, "dgvPagos").Rows.Cast(Of DataGridViewRow).Sum(Function(r) CType(r.DataBoundItem, pago).importe))
            ' La devolución se guarda en el punto de venta 1, con los pagos que trae de la factura.
            Using t = DialogosFacturas.Contestar(Function(f)
                                                     ' FrmPagos is accepted as loaded, and if Aceptar
                                                     ' returns False the dialog is cancelled instead of
                                                     ' left waiting.
                                                     If TypeOf f Is modTesoreria.FrmPagos Then
                                                         If Not CType(f, modTesoreria.FrmPagos).Aceptar() Then f.DialogResult = DialogResult.Cancel
                                                         Return True
                                                     End If
                                                     If TypeOf f IsNot FrmVentaAgilProdCant Then Return False
                                                     vueltas += 1
                                                     ' Only the first pass picks sales point 1, so later
                                                     ' passes don't reset the choice.
                                                     If vueltas = 1 Then Control(Of ComboBox)(f, "cbxPtoVta").SelectedValue = 1
                                                     ' Once txtNro shows something other than the
                                                     ' ellipsis, the save is posted a single time, and
                                                     ' jumping to 100 keeps it from being posted again.
                                                     If vueltas > 1 AndAlso Control(Of TextBox)(f, "txtNro").Text <> "…" AndAlso vueltas < 100 Then
                                                         vueltas = 100
                                                         f.BeginInvoke(New Action(Sub() Control(Of Button)(f, "btnGuardarVenta").PerformClick()))
                                                     End If
                                                     ' Once vueltas passes 150 (50 calls after the posted
                                                     ' save), the dialog is cancelled, so the test cannot
                                                     ' loop forever.
                                                     If vueltas > 150 Then f.DialogResult = DialogResult.Cancel
                                                     Return True
                                                 End Function)
                grilla.ContextMenuStrip.Items("btnFacNotaCredDevol").PerformClick()
            End Using
        End Using
        ' Single needs exactly one credit note for the client, which proves the discarded first
        ' attempt saved nothing.
        Dim nc = TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", fac.entidad_id).Single(Function(f) f.tipo_factura = "NOTA DE CREDITO")
        Assert.True(nc.vEsDevolucion)
        Assert.Equal("PRUEBA VENTA", nc.lst_FacturaLinea.Single.descripcion)
        ' The note keeps the sale's client branch as "name - address", here "DEPOSITO - BELGRANO
        ' 50".
        Assert.Equal("DEPOSITO - BELGRANO 50", nc.vClienteSucNombDirecc)
    End Sub

    <Fact>
    Public Sub LasGrillasMuestranSoloSusColumnasDiseniadas()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        ' disenio is a new form that is never filled with data, and it serves as the reference for
        ' the designed column counts of each grid.
        Using frm = ListaDesdeElMenu(fac), disenio As New FrmAdmFacturasVta
            For Each grilla In {"dgvFacturas", "dgvFacturaLineas", "dgvFacturaImpuesto", "dgvPagos"}
                Assert.Equal(Control(Of DataGridView)(disenio, grilla).Columns.Count, Control(Of DataGridView)(frm, grilla).Columns.Count)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub LasColumnasMuestranSucursalDelClienteListaVendedorSucursalOrdenYNota()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The branch, price list, delivery order and credit note created below each feed one of
        ' the columns checked at the end.
        Dim cs As New cliente_sucursal With {.cliente_id = venta.entidad_id, .nombre = "CASA CENTRAL", .direccion = "SAN MARTIN 100"}
        cs.Insert(conn, Nothing)
        Dim lp As New lista_precio With {.nombre = "LISTA MAYORISTA"}
        lp.Insert(conn, Nothing)
        venta.cliente_sucursal_id = cs.id
        venta.lst_FacturaLinea(0).vAdicListaPrecioId = lp.id
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        ' The order number is built from fac.id, so it is unique to this invoice.
        Dim oe As New orden_entrega With {.nro_orden = "OE-" & fac.id, .entidad_id = fac.entidad_id}
        oe.Insert(conn, Nothing)
        Dim oel As New orden_entrega_linea With {.Orden_entrega_id = oe.id, .factura_linea_id = fac.lst_FacturaLinea(0).id, .producto_id = prod.id, .cantidad = 2D}
        oel.Insert(conn, Nothing)
        ' The credit note against fac is what colFacturaRelacionada shows, as its
        ' v_PrefijoTipoNro.
        Dim nc = ClsFacturaVtaTests.NotaDeCredito(fac).Factura
        Using frm = ListaDesdeElMenu(fac)
            ' CurrentRow is the row that ListaDesdeElMenu picked.
            Dim fila = Control(Of DataGridView)(frm, "dgvFacturas").CurrentRow
            Assert.Equal("CASA CENTRAL - SAN MARTIN 100", fila.Cells("colClienteSucursal").Value)
            Assert.Equal("LISTA MAYORISTA", fila.Cells("colListaPrecios").Value)
            Assert.Equal("ADMINISTRADOR", fila.Cells("UsuarioNombre").Value)
            Assert.Equal(ClsVariablesSesion.Instancia.Sucursal.nombre, fila.Cells("colFacSucursal").Value)
            Assert.Equal(oe.nro_orden, fila.Cells("colOE").Value)
            Assert.Equal(nc.v_PrefijoTipoNro, fila.Cells("colFacturaRelacionada").Value)
        End Using
    End Sub

    <Fact>
    Public Sub CambiarLasFormasDePagoConCuentaCorrienteGuardaSuVencimiento()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        ' Un día 15: leído como mes/día no es una fecha.
        Dim vto = New Date(ClsMain.FechaHoy.Year + 1, 1, 15)
        venta.lst_Pago = New List(Of pago) From {New pago With {.forma_pago_id = 2, .importe = 242D, .PagoCtaCte = New pago_ctacte With {.cuotas = 1, .vencimiento = vto}}}
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        Using frm = ListaDesdeElMenu(fac)
            Dim grilla = Control(Of DataGridView)(frm, "dgvFacturas")
            grilla.ContextMenuStrip.Show(grilla, New Point(5, 5))
            Using t = DialogosFacturas.Contestar(Function(f)
                                                     If TypeOf f IsNot modTesoreria.FrmPagos Then Return False
                                                     ' FrmPagos is accepted without changes, so the due
                                                     ' date has to survive the reload and save of the
                                                     ' payments.
                                                     If Not CType(f, modTesoreria.FrmPagos).Aceptar() Then f.DialogResult = DialogResult.Cancel
                                                     Return True
                                                 End Function)
                CType(grilla.ContextMenuStrip.Items("ToolStripMenuItem1"), ToolStripMenuItem).DropDownItems("btnModifFormaPago").PerformClick()
            End Using
            grilla.ContextMenuStrip.Close()
        End Using
        Dim g As New factura
        g.Fill(fac.id, ClsVariablesSesion.Instancia.getConn)
        ' Both the invoice's due date and its payment's due date must still be January 15 after
        ' the save.
        Assert.Equal(vto, g.vencimiento)
        Assert.Equal(vto, g.lst_Pago.Single.PagoCtaCte.vencimiento)
    End Sub

    ''' <summary>Convertir a electrónica sólo en la factura manual; Enviar a Fiscal sólo en la del controlador fiscal.</summary>
    <Theory>
    <InlineData("btnConvertirAFacturaElect", "MANUAL")>
    <InlineData("btnEnviarFiscal", "FISCAL")>
    Public Sub ElItemSoloSeOfreceEnLaFacturaDeSuPuntoDeVenta(item As String, ofrecidoEn As String)
        Dim prod As producto = Nothing
        ' Points 1 and 7000 plus one new MANUAL point and one new FISCAL point, with a nro drawn
        ' from 100 to 9998, since Next excludes its upper bound.
        Dim puntos As New List(Of Integer) From {1, 7000}
        For Each desc In {"MANUAL", "FISCAL"}
            Dim pv As New pto_vta With {.sucursal_id = 1, .nro = New Random().Next(100, 9999), .descripcion = desc, .conciliado = True, .fiscal = desc = "FISCAL"}
            pv.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
            puntos.Add(pv.id)
        Next
        ' Los puntos 1 y 7000 son electrónicos (el 7000 también fiscal): su factura ya está autorizada.
        For Each ptoVta In puntos
            Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
            venta.pto_vta_id = ptoVta
            Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
            Using frm = ListaDesdeElMenu(fac)
                Dim grilla = Control(Of DataGridView)(frm, "dgvFacturas")
                grilla.ContextMenuStrip.Show(grilla, New Point(5, 5))
                Dim modificar = CType(grilla.ContextMenuStrip.Items("ToolStripMenuItem1"), ToolStripMenuItem)
                ' The item is expected enabled only where the point's description matches
                ' ofrecidoEn, e.g. btnEnviarFiscal is True on the FISCAL point and False on the
                ' other three.
                Assert.Equal(fac.Pto_vta.descripcion = ofrecidoEn, modificar.DropDownItems(item).Enabled)
                grilla.ContextMenuStrip.Close()
            End Using
        Next
    End Sub

    <Fact>
    Public Sub FirmarFacturaGuardaSuPDFEnElPuntoQueLoGuarda()
        Dim prod As producto = Nothing
        ' vGuardaPDFAdic is set on this point only, so the PDF is stored for its invoice.
        Dim pv As New pto_vta With {.sucursal_id = 1, .nro = New Random().Next(100, 9999), .descripcion = "GUARDA PDF", .conciliado = True, .vGuardaPDFAdic = True}
        pv.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        venta.pto_vta_id = pv.id
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        Using frm = ListaDesdeElMenu(fac)
            Dim grilla = Control(Of DataGridView)(frm, "dgvFacturas")
            grilla.ContextMenuStrip.Show(grilla, New Point(5, 5))
            ' El cliente firma y acepta.
            Using t = DialogosFacturas.Contestar(Function(f)
                                                     ' Only the signature dialog is answered here, and
                                                     ' every other dialog is left to Contestar's default
                                                     ' handling.
                                                     If TypeOf f IsNot modImagenes.FrmFirmaDigital Then Return False
                                                     Pulsar(f, "btnAceptar")
                                                     Return True
                                                 End Function)
                grilla.ContextMenuStrip.Items("btnFirmarFactura").PerformClick()
            End Using
            grilla.ContextMenuStrip.Close()
        End Using
        Dim g As New factura
        g.Fill(fac.id, ClsVariablesSesion.Instancia.getConn)
        Dim pdf As New foto
        ' The invoice keeps the photo id as the "foto_id" adicional, Val turns that text into a
        ' number, and Fill must find the row.
        Assert.True(pdf.Fill(CInt(Val(g.getAdicional("foto_id"))), ClsVariablesSesion.Instancia.getConn))
        ' The stored bytes must begin with the "%PDF" signature of a PDF file.
        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(pdf.foto, 0, 4))
    End Sub

    ''' <summary>Elimina la factura con el menú contextual de la lista, contestando sus preguntas.</summary>
    Private Shared Sub EliminarDesdeLaLista(fac As factura)
        Using frm = ListaDesdeElMenu(fac)
            Dim grilla = Control(Of DataGridView)(frm, "dgvFacturas")
            grilla.ContextMenuStrip.Show(grilla, New Point(5, 5))
            Using t = DialogosFacturas.Contestar()
                ' Deleting goes through the list's own context menu item, with its questions
                ' answered by t.
                grilla.ContextMenuStrip.Items("btnEliminarFactura").PerformClick()
            End Using
            grilla.ContextMenuStrip.Close()
        End Using
    End Sub

    <Fact>
    Public Sub EliminarLaFacturaDevuelveElStock()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        ' Selling 2 units takes the product's stock from 10 to 8, and deleting the invoice must
        ' bring it back to 10.
        Assert.Equal(8D, ClsFacturaVtaTests.Existencia(prod.id))
        EliminarDesdeLaLista(fac)
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "id", fac.id))
        Assert.Equal(10D, ClsFacturaVtaTests.Existencia(prod.id))
    End Sub

    <Fact>
    Public Sub EliminarLaFacturaBorraSusDosOrdenesDeEntrega()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        ' fl is the invoice line that the two delivery orders point to, and after deletion no
        ' orden_entrega_linea may refer to it.
        Dim fl = ClsFacturaVtaTests.DosOrdenesDeEntrega(fac)
        EliminarDesdeLaLista(fac)
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "id", fac.id))
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of orden_entrega_linea)(Nothing, "factura_linea_id", fl.id))
    End Sub

    ''' <summary>La barra y el menú de la lista abren sus pantallas como diálogo dentro de la ventana principal.</summary>
    <Theory>
    <InlineData("btnNuevaFac", "FrmFacturaExistencia conciliada True real True")>
    <InlineData("btnFacturaPrueba", "FrmFacturaExistencia conciliada False real True")>
    <InlineData("btnFacturaAzul", "FrmFacturaExistencia conciliada True real False")>
    <InlineData("btnModifFormaPago", "FrmPagos")>
    Public Sub LosItemsAbrenSuPantalla(item As String, esperado As String)
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim abierta = ""
        Using frm = ListaDesdeElMenu(fac)
            Dim grilla = Control(Of DataGridView)(frm, "dgvFacturas")
            grilla.ContextMenuStrip.Show(grilla, New Point(5, 5))
            ' btnModifFormaPago is in the context submenu, and the other three items are in the
            ' tsdFactura dropdown of the tsFactura toolbar.
            Dim items = If(item = "btnModifFormaPago", CType(grilla.ContextMenuStrip.Items("ToolStripMenuItem1"), ToolStripMenuItem).DropDownItems,
                           CType(Control(Of ToolStrip)(frm, "tsFactura").Items("tsdFactura"), ToolStripDropDownButton).DropDownItems)
            Using t = DialogosFacturas.Contestar(Function(f)
                                                     If TypeOf f Is FrmFacturaExistencia Then
                                                         ' Campo reads the form's conciliadoDefecto and
                                                         ' regReal into the same text as the InlineData, e.g.
                                                         ' btnFacturaPrueba gives "conciliada False real
                                                         ' True".
                                                         abierta = $"FrmFacturaExistencia conciliada {Campo(f, "conciliadoDefecto")} real {Campo(f, "regReal")}"
                                                     ElseIf TypeOf f Is modTesoreria.FrmPagos Then
                                                         abierta = "FrmPagos"
                                                     Else
                                                         Return False
                                                     End If
                                                     ' Each screen that opens is cancelled, so nothing is
                                                     ' saved and the click returns.
                                                     f.DialogResult = DialogResult.Cancel
                                                     Return True
                                                 End Function)
                items(item).PerformClick()
            End Using
            grilla.ContextMenuStrip.Close()
        End Using
        ' abierta stays empty if none of the expected screens opened, and then the assertion
        ' fails.
        Assert.Equal(esperado, abierta)
    End Sub
End Class
