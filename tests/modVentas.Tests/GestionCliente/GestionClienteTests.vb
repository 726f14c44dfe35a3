Imports modEntities
Imports Xunit

''' <summary>La gestión del cliente: se abre desde la lista de tareas con las pestañas de sus comprobantes.</summary>
Public Class GestionClienteTests

    <Fact>
    Public Sub DesdeUnaTareaSeAbreLaGestionDeSuCliente()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' Six uppercase GUID characters make the name unique, so the window title and the lookups
        ' match only this client.
        Dim nombre = "GESTION " & Guid.NewGuid.ToString("N").Substring(0, 6).ToUpper
        Dim cli As New cliente With {.nombre = nombre, .ApeyNom = nombre, .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' The task is linked through cli.entidad_id, while the budget below uses cli.id.
        Dim t As New tarea With {.entidad_id = cli.entidad_id, .estado = "PENDIENTE", .descripcion = "LLAMAR"}
        t.Insert(conn, Nothing)
        Dim pres As New presupuesto With {.entidad_id = cli.id, .nro_presupuesto = "0002-" & nombre, .sucursal_id = 1, .usuario_id = 1, .fechahora = ClsMain.FechaHora}
        pres.Insert(conn, Nothing)

        Using tareas As New FrmAdmTareas
            tareas.Show()
            Dim grilla = CType(Ctl(tareas, "dgvTareas"), DataGridView)
            ' Setting CurrentCell makes the task's row the current row before the button acts.
            grilla.CurrentCell = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, tarea).id = t.id).Cells(0)
            ' Responder runs the click and returns the messages shown during it. None are expected
            ' when the client opens normally.
            Dim msjs = Respuestas.Responder(Sub() CType(Ctl(tareas, "btnGestionCliente"), Button).PerformClick())
            Assert.Empty(msjs)
            ' Pending window messages are processed before the opened form is looked up among
            ' Application.OpenForms.
            Application.DoEvents()
            ' Single requires exactly one management form to be open, and Using disposes it at the
            ' end.
            Using gestion = Application.OpenForms.OfType(Of FrmGestionCliente).Single
                Assert.Contains(nombre, gestion.Text)
                Dim pestanias = CType(Ctl(gestion, "tabGestion"), TabControl).TabPages.Cast(Of TabPage).Select(Function(p) p.Text).ToList
                ' On failure, the assert message lists the tab names that were found.
                Assert.True(pestanias.Count > 3, String.Join(",", pestanias))
                ' Se abre en la pestaña Facturas mostrando su panel, no el de recibos.
                Assert.Equal("Facturas", CType(Ctl(gestion, "tabGestion"), TabControl).SelectedTab.Text)
                Assert.False(CType(Ctl(gestion, "tabRecibos"), TabPage).Visible)
                ' Al elegir la pestaña Presupuestos se listan los del cliente, sin pulsar Buscar.
                Dim tab = CType(Ctl(gestion, "tabGestion"), TabControl)
                tab.SelectedTab = tab.TabPages.Cast(Of TabPage).Single(Function(p) p.Text = "Presupuestos")
                ' Find with True searches nested controls, so the grid is found inside the
                ' selected page.
                Dim presupuestos = CType(tab.SelectedTab.Controls.Find("dgvPresupuestos", True).Single, DataGridView)
                Assert.Contains(presupuestos.Rows.Cast(Of DataGridViewRow), Function(r) CType(r.DataBoundItem, presupuesto).id = pres.id)
            End Using
        End Using
    End Sub
    ''' <summary>El saldo en cuenta corriente de la gestión y del recibo: la factura en cuenta corriente menos lo cobrado.</summary>
    <Fact>
    Public Sub ElSaldoEsLaFacturaEnCuentaCorrienteMenosElRecibo()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        venta.lst_Pago(0).forma_pago_id = 2 ' CUENTA CORRIENTE
        ' A single installment due today puts the whole invoice on the current account.
        venta.lst_Pago(0).PagoCtaCte = New pago_ctacte With {.cuotas = 1, .vencimiento = ClsMain.FechaHoy}
        Dim cli As New cliente
        ' The client is loaded from the invoice's entidad_id, so the management form shows that
        ' invoice's balance.
        cli.Fill(ClsFacturaVtaTests.Facturar(venta).Factura.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Dim gestion = modPermisos.ClsPermisos.loadForm(New FrmGestionCliente(cli, "", True, Nothing), False)
        gestion.Show()
        Application.DoEvents()
        ' Selecting the receipts tab brings up the balance label and the new-receipt button used
        ' below.
        CType(Ctl(gestion, "tabGestion"), TabControl).SelectedTab = CType(Ctl(gestion, "tabRecibos"), TabPage)
        Dim saldo As Label = Ctl(gestion, "lblCtaCteValor")
        ' 242 is the balance left by the invoice NuevaVenta builds. StartsWith lets the label
        ' carry text after the amount, formatted as current-culture currency.
        Assert.StartsWith(242D.ToString("C2"), saldo.Text)
        Dim saldoRecibo = ""
        ' ConDialogos presses the button and hands each dialog that opens to the callback d.
        ConDialogos(Sub() Pulsar(gestion, "btnNuevoRecibo"),
                    Sub(d)
                        ' The saldo is read before the amount is typed, so it is the balance
                        ' before this payment.
                        saldoRecibo = Campo(d, "lblSaldo").Text
                        Campo(d, "txtImporte").Text = "100"
                        Campo(d, "btnGuardar").PerformClick()
                    End Sub)
        Assert.Equal(242D.ToString("C2"), saldoRecibo)
        ' The label refreshes after the receipt is saved: 242 − 100 = 142.
        Assert.StartsWith(142D.ToString("C2"), saldo.Text)
        ' The highest id picks the receipt just created among the client's receipts.
        Dim fila = CType(Ctl(gestion, "dgvRecibos"), DataGridView).Rows.Cast(Of DataGridViewRow).OrderBy(Function(r) CType(r.DataBoundItem, recibo).id).Last
        Assert.Equal({"ADMINISTRADOR", "CASA CENTRAL"}, {fila.Cells("colCobrador").FormattedValue, fila.Cells("DataGridViewTextBoxColumn19").FormattedValue})
        ' The form is not in a Using block here, so it is closed explicitly.
        gestion.Close()
    End Sub

    ''' <summary>Facturar en cuenta corriente un presupuesto desde la pestaña Presupuestos de la gestión suma la factura al saldo que muestra.</summary>
    <Fact>
    Public Sub FacturarUnPresupuestoDesdeLaGestionActualizaElSaldo()
        Dim pre = FrmAdmPresupuestosTests.PresupuestoGuardado(2) ' CUENTA CORRIENTE
        Dim cli As New cliente
        cli.Fill(pre.Presupuesto.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Using gestion = modPermisos.ClsPermisos.loadForm(New FrmGestionCliente(cli, "", True, Nothing), False)
            gestion.Show()
            Dim tab = CType(Ctl(gestion, "tabGestion"), TabControl)
            tab.SelectedTab = tab.TabPages.Cast(Of TabPage).Single(Function(p) p.Text = "Presupuestos")
            ' DelMenuContextual invoices the budget from the grid's context menu and returns the
            ' warnings shown, which are joined into the failure message.
            Dim avisos = FrmAdmPresupuestosTests.DelMenuContextual(tab.SelectedTab.Controls.Find("dgvPresupuestos", True).Single, pre.Presupuesto.id, "btnCargarFactura")
            ' Invoicing the budget on current account must give the same 242 balance as a direct
            ' invoice.
            Assert.True(CType(Ctl(gestion, "lblCtaCteValor"), Label).Text.StartsWith(242D.ToString("C2")), String.Join(" | ", avisos))
        End Using
    End Sub

    ''' <summary>El saldo de remitos suma sólo las líneas del remito que faltan facturar.</summary>
    <Fact>
    Public Sub ElSaldoDeRemitosNoSumaLasLineasYaFacturadas()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "REMITO", .ApeyNom = "CLIENTE REMITO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' The remito is linked through cli.entidad_id and belongs to the session's branch.
        Dim rto As New remito With {.entidad_id = cli.entidad_id, .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id, .fecha = ClsMain.FechaHoy}
        rto.Insert(conn, Nothing)
        ' Line factura_linea_id = 1 marks this 2 × 100 = 200 line as already invoiced, so it must
        ' not count.
        Call New remito_linea With {.remito_id = rto.id, .cantidad = 2D, .precio = 100D, .factura_linea_id = 1}.Insert(conn, Nothing)
        ' Only this unlinked 1 × 50 line is pending, giving the expected 50.
        Call New remito_linea With {.remito_id = rto.id, .cantidad = 1D, .precio = 50D}.Insert(conn, Nothing)
        ' Both parameters are changed in the database for this test, and Finally puts back the
        ' values written there whether or not the assert passes.
        FacturaExistenciaGuardarTests.CambiarParametro("USA REMITO CLIENTE DIRECTO", "1")
        FacturaExistenciaGuardarTests.CambiarParametro("TIPO PRECIO EN REMITO", "1")
        Try
            Using gestion As New FrmGestionCliente(cli, "", True, Nothing)
                gestion.Show()
                Assert.Equal(50D.ToString("C2"), CType(Ctl(gestion, "lblRemitoValor"), Label).Text)
            End Using
        Finally
            FacturaExistenciaGuardarTests.CambiarParametro("USA REMITO CLIENTE DIRECTO", "0")
            FacturaExistenciaGuardarTests.CambiarParametro("TIPO PRECIO EN REMITO", "")
        End Try
    End Sub

    ''' <summary>Modificar los datos del cliente desde su gestión: sin apellido no se guarda; con los datos, se guardan y la gestión sigue con el cliente guardado.</summary>
    <Fact>
    Public Sub ModificaLosDatosDelClienteDesdeSuGestion()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "EVA", .apellido = "PRUEBA", .ApeyNom = "PRUEBA, EVA", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim aviso = ""
        Using gestion As New FrmGestionCliente(cli, "", True, Nothing)
            gestion.Show()
            ' The callback drives the client dialog twice without closing it, because a refused
            ' Accept leaves the dialog open.
            ConDialogos(Sub() Clic(gestion, "btnModificarCliente_Click"),
                        Sub(d)
                            ' With an empty surname, Accept is refused and the reason is read from
                            ' lblMensaje.
                            Campo(Of TextBox)(d, "txtApellido").Text = ""
                            Campo(Of Button)(d, "btnAceptar").PerformClick()
                            aviso = Campo(Of Label)(d, "lblMensaje").Text
                            ' The surname is typed in lowercase and is stored as "GOMEZ", as the
                            ' assert after the reread shows.
                            Campo(Of TextBox)(d, "txtApellido").Text = "gomez"
                            Campo(Of TextBox)(d, "txtDomicilio").Text = "SAN MARTIN 100"
                            Campo(Of Button)(d, "btnAceptar").PerformClick()
                        End Sub)
            Assert.Equal("Ingrese el apellido o la razón social.", aviso)
            ' Campo reads the form's Cls member, so this checks the client held in memory by the
            ' management form, not only the database.
            Assert.Equal("SAN MARTIN 100", Campo(Of ClsGestionCliente)(gestion, "Cls").Cliente.domicilio)
        End Using
        ' Reloading from the database shows what was actually saved.
        cli.Fill(cli.id, conn)
        Assert.Equal("GOMEZ", cli.apellido)
        Assert.Equal("SAN MARTIN 100", cli.domicilio)
    End Sub

    ''' <summary>El diálogo de sucursales lista las sucursales menos las excluidas y devuelve la elegida con doble clic.</summary>
    <Fact>
    Public Sub ElDialogoDeSucursalesDevuelveLaElegidaYNoMuestraLasExcluidas()
        BaseDatos.AbrirSesion()
        Dim ses = ClsVariablesSesion.Instancia
        ' The excluded branch is a new object carrying only the id, so the list must drop it by
        ' id.
        Using excluidas As New DlgSucursal(ses, New List(Of sucursal) From {New sucursal With {.id = ses.Sucursal.id}})
            excluidas.Show()
            Assert.DoesNotContain(CType(Ctl(excluidas, "dgvSucursal"), DataGridView).Rows.Cast(Of DataGridViewRow), Function(r) CType(r.DataBoundItem, sucursal).id = ses.Sucursal.id)
        End Using
        Using dlg As New DlgSucursal(ses)
            dlg.Show()
            Dim grilla = CType(Ctl(dlg, "dgvSucursal"), DataGridView)
            ' Elegir selects the row, and the handler below reads the current row.
            Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, sucursal).id = ses.Sucursal.id))
            ' The double-click handler is invoked by reflection with cell args for column 0 of the
            ' current row.
            dlg.GetType.GetMethod("dgvSucursal_CellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, {grilla, New DataGridViewCellEventArgs(0, grilla.CurrentRow.Index)})
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            ' The chosen branch is returned in Tag.
            Assert.Equal(ses.Sucursal.id, CType(dlg.Tag, sucursal).id)
        End Using
    End Sub

    ''' <summary>La pestaña de recibos de la gestión: lista el recibo del cliente y lo anula; el recibo ya anulado no se anula otra vez.</summary>
    <Fact>
    Public Sub ListaElReciboDelClienteYLoAnulaUnaVez()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "RECIBO", .ApeyNom = "CLIENTE RECIBO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' The order of calls matters: the transaction is started, the receipt persisted with the
        ' account of payment form 2, then committed.
        Dim cobro As New modTesoreria.ClsCobranzas With {.Cliente = cli}
        cobro.Recibo = New recibo With {.cliente_id = cli.id, .sucursal_id = 1, .fechahora = ClsMain.FechaHoy, .conciliado = True, .usuario_id = 1}
        ' A single payment of 150 with payment form 1 makes up the receipt.
        cobro.Recibo.lst_Pago.Add(New pago With {.forma_pago_id = 1, .importe = 150D})
        cobro.IniciarTrn()
        cobro.PersistirRecibo(ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.id = 2).cuenta_id)
        cobro.gettrn.Commit()

        Using gestion As New FrmGestionCliente(cli, "", True, Nothing)
            gestion.Show()
            CType(Ctl(gestion, "tabGestion"), TabControl).SelectedTab = CType(Ctl(gestion, "tabRecibos"), TabPage)
            ' Searching loads the client's receipts into the grid before a row is chosen.
            Clic(gestion, "btnBuscarRecibo_Click")
            Dim grilla = CType(Ctl(gestion, "dgvRecibos"), DataGridView)
            Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, recibo).id = cobro.Recibo.id))
            ' The messages shown while annulling must include the confirmation text.
            Assert.Contains(Respuestas.Responder(Sub() Clic(gestion, "btnAnularRecibo_Click")), Function(m) m.Contains("Recibo Anulado"))
            Dim leido As New recibo
            leido.Fill(cobro.Recibo.id, conn)
            ' An annulled receipt is one whose anulado value is greater than zero.
            Assert.True(leido.anulado > 0)
            ' The row is looked up again by id before the second attempt.
            Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, recibo).id = cobro.Recibo.id))
            ' Anulado, el menú ya no ofrece anularlo.
            Assert.Empty(Respuestas.Responder(Sub() Clic(gestion, "btnAnularRecibo_Click")))
        End Using
    End Sub

    ''' <summary>Abierta para ubicar un recibo entre varios del mismo día, la gestión lo deja elegido: anular anula ése.</summary>
    <Fact>
    Public Sub UbicaElReciboEntreLosDelMismoDiaYAnulaEse()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "RECIBOS", .ApeyNom = "CLIENTE RECIBOS", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim recibos As New List(Of recibo)
        ' Two receipts of 100 and 200 on the same day, so only the preselection tells them apart.
        For Each importe In {100D, 200D}
            Dim cobro As New modTesoreria.ClsCobranzas With {.Cliente = cli}
            cobro.Recibo = New recibo With {.cliente_id = cli.id, .sucursal_id = 1, .fechahora = ClsMain.FechaHoy, .conciliado = True, .usuario_id = 1}
            cobro.Recibo.lst_Pago.Add(New pago With {.forma_pago_id = 1, .importe = importe})
            cobro.IniciarTrn()
            cobro.PersistirRecibo(ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.id = 2).cuenta_id)
            cobro.gettrn.Commit()
            recibos.Add(cobro.Recibo)
        Next

        ' The form is opened to locate the second receipt, and no row is chosen by hand before
        ' annulling.
        Using gestion As New FrmGestionCliente(cli, "RECIBOS", True, recibos(1))
            gestion.Show()
            ' Pending messages are processed so the form finishes loading before the annul click.
            Application.DoEvents()
            Assert.Contains(Respuestas.Responder(Sub() Clic(gestion, "btnAnularRecibo_Click")), Function(m) m.Contains("Recibo Anulado"))
        End Using
        ' Select is lazy, so each receipt is reread only when Assert.Equal enumerates, after the
        ' form is disposed.
        Dim anulados = recibos.Select(Function(r)
                                          Dim leido As New recibo
                                          leido.Fill(r.id, conn)
                                          Return leido.anulado > 0
                                      End Function)
        ' Only the located receipt, the second one, is annulled.
        Assert.Equal({False, True}, anulados)
    End Sub
End Class

''' <summary>
''' Each test inserts its own client with "ORDEN BENEFICIO" invoices and drives FrmOrdenesBeneficio
''' through its context menu, running cmsOrdenes_Opening by reflection before each action.
''' </summary>
Public Class OrdenesBeneficioTests

    <Fact>
    Public Sub LaOrdenDelClienteSeListaYCambiaSuObservacion()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "SOCIO", .ApeyNom = "SOCIO BENEFICIO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' The order is linked through cli.id, with the observation "ANTES" that the test tries to
        ' keep and then change.
        Dim orden As New factura With {.tipo_factura = "ORDEN BENEFICIO", .tipo = "X", .pto_vta_id = 1, .sucursal_id = 1, .usuario_id = 1,
                                       .entidad_id = cli.id, .nro_factura = "OB-1", .fecha = ClsMain.FechaHoy, .observacion = "ANTES"}
        orden.Insert(conn, Nothing)

        Using frm As New FrmOrdenesBeneficio(cli)
            ' Iniciar loads the orders without showing the form.
            frm.Iniciar()
            Dim grilla = CType(Ctl(frm, "dgvOrdenes"), DataGridView)
            ' A new client has only this order, and Assert.Single returns its row.
            Dim fila = Assert.Single(grilla.Rows.Cast(Of DataGridViewRow))
            Assert.Equal("OB-1", fila.Cells("colNro").Value)
            grilla.CurrentCell = fila.Cells(0)
            Dim menu = CType(Ctl(frm, "cmsOrdenes"), ContextMenuStrip)
            ' The Opening handler is invoked directly with a fresh CancelEventArgs, as if the menu
            ' opened on the current row.
            frm.GetType.GetMethod("cmsOrdenes_Opening", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {menu, New ComponentModel.CancelEventArgs})
            ' El mismo texto no cambia nada; uno nuevo se guarda y se avisa.
            Assert.Empty(Respuestas.Responder(Sub() Clic(frm, "btnModificarObservacion"), "ANTES"))
            ' A new text produces exactly one message, and the reread below confirms it was saved.
            Assert.Single(Respuestas.Responder(Sub() Clic(frm, "btnModificarObservacion"), "ENTREGADA"))
        End Using
        Dim leida As New factura
        leida.Fill(orden.id, conn)
        Assert.Equal("ENTREGADA", leida.observacion)
    End Sub

    ''' <summary>Renumerar una orden: un número de otra orden se rechaza y uno libre se guarda; después se elimina.</summary>
    <Fact>
    Public Sub LaOrdenSeRenumeraSinRepetirYSeElimina()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "SOCIO", .ApeyNom = "SOCIO RENUMERA", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' A random seven-digit base formatted as "00000008" style: base 1234567 gives
        ' "0001-01234567".
        Dim base = New Random().Next(1000000, 9000000)
        Dim ordenes = {base, base + 1}.Select(Function(n)
                                                  Dim f As New factura With {.tipo_factura = "ORDEN BENEFICIO", .tipo = "X", .pto_vta_id = 1, .sucursal_id = 1, .usuario_id = 1,
                                                                             .entidad_id = cli.id, .nro_factura = "0001-" & n.ToString("00000000"), .fecha = ClsMain.FechaHoy}
                                                  f.Insert(conn, Nothing)
                                                  Return f
                                              End Function).ToList
        Using frm As New FrmOrdenesBeneficio(cli)
            frm.Iniciar()
            Dim grilla = CType(Ctl(frm, "dgvOrdenes"), DataGridView)
            Dim menu = CType(Ctl(frm, "cmsOrdenes"), ContextMenuStrip)
            ' sobre reselects the first order, whose row carries the factura in Tag, reruns
            ' Opening, clicks the action with dato as the answer and returns the messages shown.
            Dim sobre = Function(accion As String, dato As String)
                            grilla.CurrentCell = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.Tag, factura).id = ordenes(0).id).Cells(0)
                            frm.GetType.GetMethod("cmsOrdenes_Opening", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {menu, New ComponentModel.CancelEventArgs})
                            Return Respuestas.Responder(Sub() Clic(frm, accion), dato)
                        End Function
            ' base+1 belongs to the second order, so renumbering to it yields a single message and
            ' is refused.
            Assert.Single(sobre("btnModificarNro", CStr(base + 1)))
            ' base+5 is free, and the accepted change yields two messages.
            Assert.Equal(2, sobre("btnModificarNro", CStr(base + 5)).Count)
            Dim leida As New factura
            leida.Fill(ordenes(0).id, conn)
            ' With base 1234567, the saved number is "0001-01234572".
            Assert.Equal("0001-" & (base + 5).ToString("00000000"), leida.nro_factura)
            ' Deleting answers the prompt with an empty text and shows two messages.
            Assert.Equal(2, sobre("btnEliminar", "").Count)
            Assert.DoesNotContain(grilla.Rows.Cast(Of DataGridViewRow), Function(r) CType(r.Tag, factura).id = ordenes(0).id)
        End Using
        ' The order is gone from the database, not only from the grid.
        Assert.Empty(factura.FillListWhere(Of factura)(conn, "id = @p0", ordenes(0).id))
    End Sub

    ''' <summary>Una orden de beneficio de un socio nuevo, en su pantalla con el menú abierto sobre ella.</summary>
    Private Shared Function OrdenElegida(ByRef orden As factura) As FrmOrdenesBeneficio
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "SOCIO", .ApeyNom = "SOCIO ORDEN", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' orden is ByRef so the caller gets the inserted order and can reread it.
        orden = New factura With {.tipo_factura = "ORDEN BENEFICIO", .tipo = "X", .pto_vta_id = 1, .sucursal_id = 1, .usuario_id = 1,
                                  .entidad_id = cli.id, .nro_factura = "OB-V", .fecha = ClsMain.FechaHoy}
        orden.Insert(conn, Nothing)
        ' The form is returned undisposed, and each caller owns it in a Using block.
        Dim frm As New FrmOrdenesBeneficio(cli)
        frm.Iniciar()
        Dim grilla = CType(Ctl(frm, "dgvOrdenes"), DataGridView)
        ' The new client's only order is the first row.
        grilla.CurrentCell = grilla.Rows(0).Cells(0)
        frm.GetType.GetMethod("cmsOrdenes_Opening", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {Ctl(frm, "cmsOrdenes"), New ComponentModel.CancelEventArgs})
        Return frm
    End Function

    ''' <summary>Cambiar el vendedor de la orden: se elige otro usuario de la sucursal y queda en la orden.</summary>
    <Fact>
    Public Sub ElVendedorDeLaOrdenSeCambia()
        Dim orden As factura = Nothing
        Using frm = OrdenElegida(orden)
            ConDialogos(Sub() Clic(frm, "btnModificarVendedor"),
                        Sub(d)
                            ' User id 2 is chosen, and the assert below reads the same id back
                            ' from the order.
                            Campo(Of ComboBox)(d, "cbxDato").SelectedValue = 2
                            Campo(Of Button)(d, "btnAceptar").PerformClick()
                        End Sub)
        End Using
        ' Fill reloads the same object from the database after the form is gone.
        orden.Fill(orden.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(2, orden.usuario_id)
    End Sub

    ''' <summary>Imprimir la orden: se abre el visor con el reporte de la orden.</summary>
    <Fact>
    Public Sub LaOrdenSeImprime()
        Dim orden As factura = Nothing
        Using frm = OrdenElegida(orden)
            ' The viewer stays open after the form is disposed and is found as the last one
            ' opened.
            Clic(frm, "btnImprimir")
        End Using
        Using visor = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
            Assert.StartsWith("ORDEN DE BENEFICIO", visor.ReportViewer1.Report.DocumentName)
            ' The Cliente parameter carries the ApeyNom "SOCIO ORDEN" set by OrdenElegida.
            Assert.Equal("SOCIO ORDEN", CType(visor.ReportViewer1.Report, Telerik.Reporting.Report).ReportParameters("Cliente").Value)
        End Using
    End Sub
End Class


''' <summary>Las listas que ClsVarios carga para los combos: los usuarios de una sucursal y los tipos de gasto por su descripción o la de su cuenta.</summary>
Public Class ClsVariosTests

    <Fact>
    Public Sub LlenaLosUsuariosDeLaSucursalYBuscaTiposDeGasto()
        BaseDatos.AbrirSesion()
        Dim cls As New ClsVarios
        Using cbx As New ComboBox
            ' The combo is bound to a List(Of usuario) for the session branch.
            cls.FillcbxbyUsuario(cbx, ClsVariablesSesion.Instancia.Sucursal)
            Dim usuarios = CType(cbx.DataSource, List(Of usuario)).Select(Function(u) u.usuario).ToList
            Assert.Contains("admin", usuarios)
            ' The count must equal the branch's user-branch links, one user per link.
            Assert.Equal(usuarios.Count, ClsVariablesSesion.Instancia.Sucursal.lst_UsuarioSucursal.Count)
        End Using
        ' Both searches, one partial text each, must find gasto type 16000.
        cls.Find_Gasto_tipo("vencida")
        Assert.Contains(cls.lstGastoTipo, Function(g) g.id = 16000)
        cls.Find_Gasto_tipo("perdida por")
        Assert.Contains(cls.lstGastoTipo, Function(g) g.id = 16000)
        ' Each search replaces lstGastoTipo, so a text with no match leaves it empty.
        cls.Find_Gasto_tipo("NO EXISTE")
        Assert.Empty(cls.lstGastoTipo)
    End Sub
End Class
