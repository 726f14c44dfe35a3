Imports System.Reflection
Imports modEntities
Imports modFunciones
Imports Xunit

''' <summary>Las líneas de la pantalla de venta: conceptos, trabajos, garantías, cantidades y precios, el equipo y su orden, y el cupón de tarjeta.</summary>
Public Class FacturaExistenciaLineasTests
    ''' <summary>
    ''' Binding flags for the reflection calls in this class: reading a dialog's msgbox_text field
    ''' and invoking the screen's non-public key handlers such as txtCodigoTrabajo_KeyPress.
    ''' </summary>
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>Hace clic como el usuario, contestando cada pedido de dato con las respuestas en orden (en una lista, el texto del elemento; Nothing cancela) y cada aviso con Sí; devuelve los textos que mostró.</summary>
    Private Shared Function Contestando(frm As Form, metodo As String, ParamArray respuestas() As String) As List(Of String)
        ' Strips the "_Click" suffix so a handler name becomes the control name that
        ' FacturaExistenciaTests.Clic looks for: "btnConcepto_Click" becomes "btnConcepto". A name
        ' without the suffix, such as "btnAceptar", passes through unchanged.
        Return Contestando(Sub() FacturaExistenciaTests.Clic(frm, metodo.Replace("_Click", "")), respuestas)
    End Function

    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread, so it keeps firing while the action is blocked
    ''' inside a modal dialog's message loop. Each tick handles the topmost modal form once. A
    ''' FrmIngresar prompt takes the next queued answer, and a Nothing answer or an empty queue
    ''' cancels it. Any other dialog is answered Yes. The texts are returned in the order the
    ''' dialogs appeared.
    ''' </summary>
    Private Shared Function Contestando(accion As Action, ParamArray respuestas() As String) As List(Of String)
        Dim avisos As New List(Of String)
        Dim cola As New Queue(Of String)(respuestas)
        ' Forms already answered. The tick fires again while a form is still open, for example
        ' before the deferred Aceptar click has run, and this set keeps that form from being
        ' answered or recorded twice.
        Dim vistos As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 150}
            AddHandler t.Tick, Sub()
                                   ' Sólo el diálogo de arriba: los de abajo no reciben clics.
                                   Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal)
                                   ' HashSet.Add returns False for a form already in the set, so
                                   ' only a newly opened dialog gets past this check.
                                   If f IsNot Nothing AndAlso vistos.Add(f) Then
                                       ' Only a prompt whose next queued answer is not Nothing
                                       ' gets filled in. A Nothing answer, or an empty queue, goes
                                       ' to the cancel branch instead.
                                       If TypeOf f Is FrmIngresar AndAlso cola.Count > 0 AndAlso cola.Peek IsNot Nothing Then
                                           avisos.Add(CType(Campo(f, "lblMensaje"), Label).Text)
                                           Dim cbx As ComboBox = Campo(f, "cbxDato")
                                           ' When the prompt shows its combo box, the item whose
                                           ' text matches exactly is selected. FindStringExact
                                           ' returns -1 when nothing matches, which leaves no item
                                           ' selected. Otherwise the answer is typed into txtDato.
                                           ' Either way, one answer is taken from the queue.
                                           If f.Controls.Contains(cbx) Then cbx.SelectedIndex = cbx.FindStringExact(cola.Dequeue) Else CType(Campo(f, "txtDato"), TextBox).Text = cola.Dequeue
                                           ' Después del tic, para que un aviso del diálogo no lo detenga.
                                           f.BeginInvoke(Sub() FacturaExistenciaTests.Clic(f, "btnAceptar"))
                                       Else
                                           ' A Nothing answer is consumed here so the next prompt
                                           ' gets the following answer. When the queue is already
                                           ' empty, nothing is dequeued and the prompt is still
                                           ' cancelled.
                                           If cola.Count > 0 AndAlso TypeOf f Is FrmIngresar Then cola.Dequeue()
                                           ' The null-conditional returns Nothing when the dialog
                                           ' type has no msgbox_text field, and the window caption
                                           ' is recorded instead.
                                           avisos.Add(If(f.GetType.GetField("msgbox_text", Flags)?.GetValue(f), f.Text))
                                           ' Setting DialogResult on a modal form closes it. A
                                           ' prompt is cancelled; every other dialog is answered
                                           ' Yes.
                                           f.DialogResult = If(TypeOf f Is FrmIngresar, DialogResult.Cancel, DialogResult.Yes)
                                       End If
                                   End If
                               End Sub
            ' The timer must run before the action starts, because the action does not return
            ' until its dialogs are closed.
            t.Start()
            accion()
        End Using
        Return avisos
    End Function

    ''' <summary>
    ''' Opens the sale screen for the given document type and client under the main window, letting
    ''' Mostrar answer whatever the screen asks for while opening.
    ''' </summary>
    Private Shared Function Abrir(comprobante As String, cli As cliente) As FrmFacturaExistencia
        Dim frm = FacturaExistenciaTests.BajoLaPrincipal(New FrmFacturaExistencia(comprobante, True, True, cli, True, Nothing, "", False))
        FacturaExistenciaTests.Mostrar(frm)
        Return frm
    End Function

    Private Shared Function NuevoServicio(descripcion As String, tipo As String, importe As Decimal) As servicio
        ' The code is set to the description so each run's service is unique. The account and the
        ' 21 VAT rate are fixed values shared by every service these tests create.
        Dim s As New servicio With {.codigo = descripcion, .descripcion = descripcion, .tipo = tipo, .aplicable = "CLIENTE", .cuenta_id = 4003, .importe = importe, .iva = 21}
        s.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' The cached service list is cleared so the new row is there when the list is next read;
        ' the tests read lstServicio.Last or filter it right after.
        ClsEnumerados.Instancia.lstServicio = Nothing
        Return s
    End Function

    ''' <summary>
    ''' DataGridView refuses an invisible cell as CurrentCell, so the first visible cell of the row
    ''' is used. The line buttons act on the current row.
    ''' </summary>
    Private Shared Sub Elegir(frm As FrmFacturaExistencia, fila As Integer)
        Dim dgv As DataGridView = Campo(frm, "dgvLineas")
        dgv.CurrentCell = dgv.Rows(fila).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
    End Sub

    <Fact>
    Public Sub ElConceptoSeAgregaYSeLeCambianCantidadYPrecio()
        BaseDatos.AbrirSesion()
        NuevoServicio("FLETE " & Now.Ticks, "FLETE", 50D)
        Dim desc = ClsEnumerados.Instancia.lstServicio.Last.descripcion
        Dim frm = Abrir("FACTURA", Nothing)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")

        ' The first answer picks the concept from the list and the second gives its amount of 50.
        Contestando(frm, "btnConcepto_Click", desc, "50")
        Dim fl = Assert.Single(cls.Factura.lst_FacturaLinea)
        Assert.Equal(desc, fl.descripcion)
        ' The quantity and amount buttons work on the selected line, so row 0 is selected first.
        Elegir(frm, 0)
        Contestando(frm, "btnModificarCantidad_Click", "3")
        Contestando(frm, "btnModificarImporte_Click", "40")
        ' A single line of quantity 3 at 40 gives a total of 3 × 40 = 120, so the original amount
        ' of 50 no longer counts.
        Assert.Equal(120D, cls.Factura.v_TotalFactura)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub ElRemitoElegidoTraeSusLineasPendientes()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "REMITO", .ApeyNom = "CLIENTE REMITO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' Twelve hex characters from a new GUID give a barcode that does not clash with earlier
        ' runs.
        Dim prod As New producto With {.descripcion = "PRODUCTO REMITIDO", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        Dim remitoCli As New remito With {.entidad_id = cli.id, .sucursal_id = 1, .fecha = ClsMain.FechaHoy}
        remitoCli.Insert(conn, Nothing)
        ' A pending remito line of 2 units at 100 in warehouse 1, which the invoice is expected to
        ' carry over.
        Call New remito_linea With {.remito_id = remitoCli.id, .producto_id = prod.id, .cantidad = 2D, .precio = 100D, .deposito_id = 1}.Insert(conn, Nothing)
        Dim frm = Abrir("FACTURA", cli)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")

        ' The remito is chosen by answering the prompt with its id as text.
        Contestando(frm, "btnRemito_Click", CStr(remitoCli.id))
        Dim fl = Assert.Single(cls.Factura.lst_FacturaLinea)
        ' The product, the quantity of 2 and the price of 100 must all come from the remito line.
        Assert.Equal({prod.id, 2D, 100D}, {CDec(fl.producto_id), fl.cantidad, fl.precio})
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub ElContratoElegidoDelClienteTraeSuAbono()
        ' ContratosTests.ContratoGuardado supplies a saved contract of 1000 and its client; the
        ' screen is opened for that client.
        Dim contrato = ContratosTests.ContratoGuardado(1000D)
        Dim frm = Abrir("FACTURA", contrato.Cliente)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")

        Contestando(frm, "btnContrato_Click", contrato.Contrato.numero)
        Assert.Equal("ABONO MENSUAL", Assert.Single(cls.Factura.lst_FacturaLinea).descripcion)
        ' The invoice total equals the 1000 the contract was saved with.
        Assert.Equal(1000D, cls.Factura.v_TotalFactura)
        frm.Dispose()
    End Sub

    ''' <summary>Modificar Descripción en la línea de un producto cuyo rubro no dice si se puede: la línea elegida con el ratón toma la nueva.</summary>
    <Fact>
    Public Sub LaDescripcionDeLaLineaDeProductoSeModifica()
        BaseDatos.AbrirSesion()
        Dim frm = Abrir("FACTURA", Nothing)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        ' Adds one unit of a new product at 150 through the existence search.
        FacturaExistenciaTests.AgregarDeLaExistencia(frm, 150D)

        ' The row is clicked as with the mouse instead of being set as the current cell.
        Pantalla.ClicEnFila(Campo(frm, "dgvLineas"), 0)
        Contestando(frm, "btnAgregarDesc_Click", "AGUA SIN GAS")
        Assert.Equal("AGUA SIN GAS", Assert.Single(cls.Factura.lst_FacturaLinea).descripcion)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub ElTrabajoSeBuscaPorSuCodigo()
        BaseDatos.AbrirSesion()
        ' El trabajo se da de alta en Ventas → Servicios, con su tipo TRABAJO.
        Dim desc = "ALINEADO " & Now.Ticks
        ' The work service is created through the services screen, as a user would, instead of
        ' being inserted directly.
        Using alta = modPermisos.ClsPermisos.loadForm(New FrmServicios, False)
            alta.Show()
            ContratosTests.Control(Of ToolStripButton)(alta, "btnNuevo").PerformClick()
            ContratosTests.Control(Of TextBox)(alta, "txtDescripcion").Text = desc
            Dim tipos = ContratosTests.Control(Of CheckedListBox)(alta, "clbTipo")
            ' The service type is chosen by checking TRABAJO in the list of types.
            tipos.SetItemChecked(tipos.Items.IndexOf("TRABAJO"), True)
            ContratosTests.Control(Of ComboBox)(alta, "cbxAplicable").Text = "CLIENTE"
            ContratosTests.Control(Of TextBox)(alta, "txtImporte").Text = "70"
            ' The save click runs inside ContratosTests.Aceptando.
            ContratosTests.Aceptando(Sub() ContratosTests.Control(Of ToolStripButton)(alta, "btnGuardar").PerformClick())
        End Using
        ' Exactly one service must carry the new description, which proves the screen saved it.
        Dim s = Assert.Single(ClsEnumerados.Instancia.lstServicio, Function(x) x.descripcion = desc)
        Dim frm = Abrir("PRESUPUESTO", Nothing)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Dim txt As TextBox = Campo(frm, "txtCodigoTrabajo")

        ' An unknown code must add no line and show a "No se encontraron servicios" notice.
        txt.Text = "NO EXISTE"
        ' No answers are queued, so any prompt is cancelled and every other dialog is answered
        ' Yes.
        Dim avisos = Contestando(frm, "btnTrabajo_Click")
        Assert.Empty(cls.Factura.lst_FacturaLinea)
        Assert.Contains(avisos, Function(a) a.Contains("No se encontraron servicios"))
        txt.Text = CStr(s.id)
        ' The service was saved at 70. Answering the price prompt with 75 makes the line's price
        ' 75.
        Contestando(frm, "btnTrabajo_Click", "75")
        Assert.Equal(75D, Assert.Single(cls.Factura.lst_FacturaLinea).precio)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub LaGarantiaSeAgregaAlProductoDeLaLinea()
        BaseDatos.AbrirSesion()
        ' A GARANTIA service of 25; the Finally block deletes it again.
        Dim gar = NuevoServicio("GARANTIA EXTENDIDA " & Now.Ticks, "GARANTIA", 25D)
        Try
            Dim frm = Abrir("PRESUPUESTO", Nothing)
            Dim cls As ClsFacturaVta = Campo(frm, "Cls")
            ' Sin una línea de producto elegida no hay a qué dar garantía.
            Contestando(frm, "btnAgregarGarantia_Click", gar.descripcion, "25")
            Assert.Empty(cls.Factura.lst_FacturaLinea)

            Dim p = FacturaExistenciaTests.AgregarDeLaExistencia(frm, 200D)
            Elegir(frm, 0)
            ' With the product line at 200 selected, the warranty answered at 30 brings the total
            ' to 200 + 30 = 230.
            Contestando(frm, "btnAgregarGarantia_Click", gar.descripcion, "30")
            ' The warranty line is found by its service id, and it must point to the product
            ' line's product through vAdicGarantiaProductoID.
            Dim fl = cls.Factura.lst_FacturaLinea.Single(Function(x) x.servicio_id = gar.id)
            Assert.Equal(p.id, fl.vAdicGarantiaProductoID)
            Assert.Equal(230D, cls.Factura.v_TotalFactura)
            frm.Dispose()
        Finally
            ' Con más de un servicio de garantía, la factura de un contrato pide elegir uno.
            gar.Delete(ClsVariablesSesion.Instancia.getConn, Nothing)
            ' After the delete, the cache is cleared so later tests do not see the removed
            ' service.
            ClsEnumerados.Instancia.lstServicio = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub ElCuponDeTarjetaSeAnulaConUnPagoNegativo()
        BaseDatos.AbrirSesion()
        Dim frm = Abrir("FACTURA", Nothing)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        ' A card payment of 150 (payment form 3) with coupon 4321 is added straight to the invoice
        ' model.
        Dim tarjeta As New pago With {.EstadoFila = "N", .Factura = cls.Factura, .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 3),
                                      .forma_pago_id = 3, .importe = 150D}
        tarjeta.PagoTarjeta.cupon = "4321"
        cls.Factura.lst_Pago.Add(tarjeta)
        ' Without resetting the binding the payments grid would not show the new payment, and
        ' Rows(0) would not exist.
        CType(Campo(frm, "bgsPagos"), BindingSource).ResetBindings(False)
        Dim dgv As DataGridView = Campo(frm, "dgvPago")
        ' The first visible cell is used because a hidden cell cannot be current.
        dgv.CurrentCell = dgv.Rows(0).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)

        ' The notice asking about the cancellation must name the coupon, and answering Yes creates
        ' the reversing payment.
        Dim avisos = Contestando(frm, "btnAnularCupon_Click")
        Assert.Contains(avisos, Function(a) a.Contains("4321"))
        ' The reversal is the one payment that is not the original card payment: −150 with the
        ' same coupon.
        Dim anula = cls.Factura.lst_Pago.Single(Function(x) x IsNot tarjeta)
        Assert.Equal(-150D, anula.importe)
        Assert.Equal("4321", anula.PagoTarjeta.cupon)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub ElPresupuestoConEquipoGeneraLaOrdenDeTrabajo()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "EQUIPO", .ApeyNom = "CLIENTE CON EQUIPO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim s = NuevoServicio("REPARACION " & Now.Ticks, "TRABAJO", 500D)
        ' The previous value is kept so the Finally block can restore the parameter for other
        ' tests.
        Dim antes = parametro.GetValor("USA EQUIPO", "0", "")
        ' The branch-0 USA EQUIPO parameter row must exist exactly once; Single throws otherwise.
        Dim usa = TablaDB.ClsEntidadAbstract.FillListBy(Of parametro)(conn, "nombre", "USA EQUIPO", "sucursal_id", 0).Single
        usa.valor = "1" : usa.Update(conn, Nothing)
        Try
            Dim frm = Abrir("PRESUPUESTO", cli)
            Dim cls As ClsFacturaVta = Campo(frm, "Cls")
            Dim txt As TextBox = Campo(frm, "txtCodigoTrabajo")
            txt.Text = CStr(s.id)
            ' The KeyPress handler is invoked through reflection with Enter, as if typed in the
            ' work code field. The price prompt is answered with 500.
            Contestando(Sub() frm.GetType.GetMethod("txtCodigoTrabajo_KeyPress", Flags).Invoke(frm, {txt, New KeyPressEventArgs(ChrW(Keys.Enter))}), "500")
            Assert.Single(cls.Factura.lst_FacturaLinea)

            ' Sin equipo, la orden no se genera ni se guarda nada.
            Dim avisos = Contestando(frm, "btnGenerarOrden_Click", {Nothing})
            Assert.Contains("Para generar la orden indique el equipo.", avisos)
            ' An id of 0 shows the presupuesto was not saved.
            Assert.Equal(0, cls.Presupuesto.id)

            Dim equipo As TextBox = Campo(frm, "txtEquipoVehiculo")
            ' F2 in the equipment field opens a prompt, which is answered with the equipment's
            ' description.
            Contestando(Sub() frm.GetType.GetMethod("txtEquipoVehiculo_KeyDown", Flags).Invoke(frm, {equipo, New KeyEventArgs(Keys.F2)}), "NOTEBOOK GRIS")
            Assert.Equal("NOTEBOOK GRIS", equipo.Text)
            Contestando(frm, "btnEstadoEquipo_Click", "NO ENCIENDE")
            ' No answers are queued, so any prompt from the images button is cancelled.
            Contestando(frm, "btnImagenesEquipoVehiculo_Click")
            avisos = Contestando(frm, "btnGenerarOrden_Click")
            ' On failure, the message lists the dialog texts collected while generating the order.
            Assert.True(cls.Presupuesto.id > 0, String.Join(" | ", avisos))
            Dim guardado As New presupuesto
            Assert.True(guardado.Fill(cls.Presupuesto.id, conn))
            ' The equipment state is saved as an additional value of the presupuesto under
            ' "estado_equipo".
            Assert.Equal("NO ENCIENDE", guardado.getAdicional("estado_equipo"))
            Dim orden = TablaDB.ClsEntidadAbstract.FillListBy(Of orden)(conn, "cliente_id", cli.id).Single
            ' The order found by client id must be unique, with a single line whose state is
            ' PENDIENTE.
            Assert.Equal("PENDIENTE", orden.lst_OrdenLinea.Single.estado)
            frm.Dispose()
        Finally
            ' Restored even if the test fails, so USA EQUIPO does not stay at 1 for other tests.
            usa.valor = antes : usa.Update(conn, Nothing)
        End Try
    End Sub

    ''' <summary>Con USA VEHICULO en 1, abre el presupuesto de un cliente nuevo con un trabajo de 900 cargado y lo pasa a la prueba.</summary>
    Private Shared Sub PresupuestoConVehiculo(nombreCliente As String, prueba As Action(Of FrmFacturaExistencia, ClsFacturaVta, cliente))
        ' Each call creates a new client and a new TRABAJO service at 900. USA VEHICULO is set to
        ' 1 and restored in Finally.
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "VEHICULO", .ApeyNom = nombreCliente, .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim s = NuevoServicio("SERVICE " & Now.Ticks, "TRABAJO", 900D)
        Dim antes = parametro.GetValor("USA VEHICULO", "0", "")
        Dim usa = TablaDB.ClsEntidadAbstract.FillListBy(Of parametro)(conn, "nombre", "USA VEHICULO", "sucursal_id", 0).Single
        usa.valor = "1" : usa.Update(conn, Nothing)
        Try
            Dim frm = Abrir("PRESUPUESTO", cli)
            CType(Campo(frm, "txtCodigoTrabajo"), TextBox).Text = CStr(s.id)
            ' The work is added by code, and its price prompt is answered with 900.
            Contestando(frm, "btnTrabajo_Click", "900")
            ' The test gets the screen, its Cls model and the client; the parameter is restored
            ' once it returns or throws.
            prueba(frm, Campo(frm, "Cls"), cli)
        Finally
            usa.valor = antes : usa.Update(conn, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ElPresupuestoConVehiculoGeneraLaOrdenAgilSupervisada()
        PresupuestoConVehiculo("CLIENTE CON VEHICULO",
            Sub(frm, cls, cli)
                Dim patente As TextBox = Campo(frm, "txtEquipoVehiculo")
                ' Enter in the plate field opens a prompt answered in lowercase. The saved plate
                ' is expected in uppercase, "AB123CD".
                Contestando(Sub() frm.GetType.GetMethod("txtEquipoVehiculo_KeyUp", Flags).Invoke(frm, {patente, New KeyEventArgs(Keys.Enter)}), "ab123cd")
                ' The agile order asks for one more value, answered with "SIN RAYONES".
                Dim avisos = Contestando(frm, "btnGenerarOrdenAgil_Click", "SIN RAYONES")
                Assert.True(cls.Presupuesto.id > 0, String.Join(" | ", avisos))
                Assert.Equal("AB123CD", cls.Presupuesto.Vehiculo.getAdicional("chapa"))
                Dim orden = TablaDB.ClsEntidadAbstract.FillListBy(Of orden)(ClsVariablesSesion.Instancia.getConn, "cliente_id", cli.id).Single
                Assert.True(orden.vehiculo_id > 0)
                ' Through this vehicle path the order line starts as SUPERVISADA, where the
                ' equipment path starts as PENDIENTE.
                Assert.Equal("SUPERVISADA", orden.lst_OrdenLinea.Single.estado)
                frm.Dispose()
            End Sub)
    End Sub

    <Fact>
    Public Sub ElPresupuestoConVehiculoSinTipoDeReporteSeGuardaYLaPantallaTermina()
        PresupuestoConVehiculo("CLIENTE SIN REPORTE",
            Sub(frm, cls, cli)
                ' El tipo de reporte no se elige: no se imprime, pero el guardado termina como siempre.
                Dim avisos = Contestando(frm, "btnAceptar")
                Assert.True(cls.Presupuesto.id > 0, String.Join(" | ", avisos))
                ' A DialogResult of OK shows the screen finished its save and closed normally.
                Assert.Equal(DialogResult.OK, frm.DialogResult)
            End Sub)
    End Sub
End Class
