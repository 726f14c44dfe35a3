Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>Las facturas de cliente del menú: por líneas y por cantidades, cobradas y guardadas.</summary>
Public Class FacturaClienteTests
    ''' <summary>
    ''' Instance members of both visibilities, so reflection can reach the form's non-public
    ''' ActualizarLineas.
    ''' </summary>
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    ''' <summary>
    ''' Shared source for the random suffixes on bar codes, invoice numbers and order numbers, so
    ''' the rows each test inserts carry codes that differ from one run to the next.
    ''' </summary>
    Private Shared ReadOnly _azar As New Random

    ''' <summary>
    ''' Takes a handler name such as "btnGuardar_Click" and passes it straight to Clic.
    ''' </summary>
    Private Shared Sub Llamar(frm As Form, metodo As String)
        Clic(frm, metodo)
    End Sub

    ''' <summary>Muestra la pantalla en el punto de venta 1: el primero de la lista puede ser el fiscal que dejó otra prueba.</summary>
    Private Shared Sub Mostrar(frm As Form)
        ' The point of sale is set only after Show, so the value chosen here replaces whatever the
        ' combo held once loading ended.
        FacturaExistenciaTests.Respondiendo(Sub() frm.Show())
        CType(Campo(frm, "cbxPtoVta"), ComboBox).SelectedValue = 1
    End Sub

    Private Shared Function Cliente() As cliente
        ' A final-consumer client with no cuil: the first test shows that saving is refused until
        ' a cuil is set on the invoice's client.
        Dim cli As New cliente With {.nombre = "FACTURA", .ApeyNom = "CLIENTE FACTURADO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Return cli
    End Function

    ''' <summary>
    ''' Each call inserts its own account, rubro and product, so tests never share a product. The
    ''' line has quantity 3, so a price of 25 gives a net line of 75.
    ''' </summary>
    Private Shared Sub AgregarLinea(fac As factura, precio As Decimal)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cuenta With {.descripcion = "VENTAS RUBRO", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO FACTURA", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        Dim p As New producto With {.cod_bar = "FC" & _azar.Next(1000000, 9999999), .descripcion = "PRODUCTO CLIENTE", .precio_vta = precio, .rubro_id = r.id}
        p.Insert(conn, Nothing)
        ' The line is added straight to the entity's list, bypassing the screen. Tests on
        ' FrmFacturaCliente then invoke ActualizarLineas so the form picks it up.
        fac.lst_FacturaLinea.Add(New factura_linea With {.EstadoFila = "N", .Factura = fac, .moneda_id = 1, .Producto = p, .producto_id = p.id, .descripcion = p.descripcion,
                                                         .cod_bar = p.cod_bar, .deposito_id = 1, .cantidad = 3, .precio = precio, .iva = 21})
    End Sub

    ''' <summary>
    ''' The amount is v_TotalFactura read at the moment of the call. Every line or tax must be in
    ''' place first, or the payment falls short of the total.
    ''' </summary>
    Private Shared Sub Pagar(fac As factura)
        ' Forma_pago is taken from the loaded ClsEnumerados list with the same id 1 as
        ' forma_pago_id, so the object and the key agree.
        fac.lst_Pago.Add(New pago With {.EstadoFila = "N", .Factura = fac, .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 1),
                                        .forma_pago_id = 1, .importe = fac.v_TotalFactura})
    End Sub

    <Fact>
    Public Sub FacturarAlClienteGuardaLaFacturaConSuNumero()
        BaseDatos.AbrirSesion()
        Dim cli = Cliente()
        Dim frm As New FrmFacturaCliente(cli, True)
        Mostrar(frm)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        AgregarLinea(cls.Factura, 25D)
        Pagar(cls.Factura)
        ' The line was added behind the form's back, so ActualizarLineas is called by reflection
        ' before any save.
        frm.GetType.GetMethod("ActualizarLineas", Flags).Invoke(frm, Nothing)

        ' Kept in a variable because the same save is attempted twice: once rejected, once
        ' accepted.
        Dim guardar = Sub() Clic(frm, "btnGuardar")
        FacturaExistenciaTests.Respondiendo(guardar)
        ' The first attempt must not insert anything: an id of 0 means the factura was never
        ' stored.
        Assert.Equal(0, cls.Factura.id)
        ' The rejection is reported through the ErrorProvider on chkConsumidorFinal, not as an
        ' exception, so the test reads the error text from it.
        Assert.StartsWith("Verifique que el cliente tenga cargado el CUIT", CType(Campo(frm, "erpError"), ErrorProvider).GetError(Campo(frm, "chkConsumidorFinal")))

        ' Only the cuil changes between the two attempts, which ties the rejection to the missing
        ' CUIT alone.
        cls.Factura.Cliente.cuil = "20-12345678-6"
        ' Guardada la factura, su descripción de compra se muestra en la vista previa de la impresora predeterminada.
        FacturaExistenciaTests.Respondiendo(guardar)
        ' A positive id shows that the second save inserted the row. The invoice is then read back
        ' with Fill rather than trusted from memory.
        Assert.True(cls.Factura.id > 0)
        Dim guardada As New factura
        Assert.True(guardada.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn))
        Assert.Equal(cli.id, guardada.entidad_id)
        ' The stored number must begin with the selected point of sale's text followed by "-".
        Assert.StartsWith(Campo(frm, "cbxPtoVta").Text & "-", guardada.nro_factura)
    End Sub

    ''' <summary>El cliente dado de alta con el diálogo de cliente no tiene cupo: en cuenta corriente se factura sólo con el que le da el README.</summary>
    <Theory>
    <InlineData(0, False)>
    <InlineData(1000, True)>
    Public Sub EnCuentaCorrienteAlClienteDelDialogoSeLeFacturaDentroDeSuCupo(cupo As Integer, guarda As Boolean)
        ' Case 0 must be refused and case 1000 saved. The same product and account-payment flow
        ' run in both cases; only the cupo changes.
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As cliente
        ' The client is created through the real client dialog, which hands the new entity back in
        ' its Tag after btnAceptar.
        Using alta As New modEntidad.FrmCliente
            alta.Show()
            CType(Campo(alta, "txtApellido"), TextBox).Text = "CLIENTE CUPO"
            CType(Campo(alta, "txtCuil"), TextBox).Text = "20-12345678-6"
            Clic(alta, "btnAceptar")
            cli = alta.Tag
        End Using
        ' A cupo of 0 leaves the dialog-created client untouched. Otherwise the cupo is written
        ' with a parameterized UPDATE, and Refresh reloads cli so the form sees the new value.
        If cupo > 0 Then
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE cliente SET cupo = @cupo WHERE id = @id", conn)
                cmd.Parameters.AddWithValue("@cupo", cupo)
                cmd.Parameters.AddWithValue("@id", cli.id)
                cmd.ExecuteNonQuery()
            End Using
            cli.Refresh()
        End If
        Dim frm As New FrmFacturaCliente(cli, True)
        Mostrar(frm)
        ' Un producto y su pago en CUENTA CORRIENTE.
        Dim responder = Sub(d As Form)
                            ' On the payment dialog, forma_pago id 2 is picked from the combo's
                            ' own DataSource before accepting. Every other dialog is just
                            ' accepted.
                            If TypeOf d Is modTesoreria.FrmPago Then
                                Dim fp = CType(Campo(d, "cbxFormaPago"), ComboBox)
                                fp.SelectedItem = CType(fp.DataSource, List(Of forma_pago)).Find(Function(f) f.id = 2)
                            End If
                            CType(d.AcceptButton, Button).PerformClick()
                        End Sub
        Pantalla.Control(Of TextBox)(frm, "txtCodigoProducto").Text = "7790000002000"
        ' Product 7790000002000 is one the database already has; no row is inserted for it here.
        Pantalla.ConDialogos(Sub() Pantalla.Control(Of Button)(frm, "btnBuscarProductoStk").PerformClick(), responder)
        Pantalla.ConDialogos(Sub() Clic(frm, "btnAgregarPago"), responder)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        ' Respondiendo returns the messages shown during the save; they are joined into the assert
        ' text so a failure explains itself.
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnGuardar"))
        ' Saving must match the expected outcome in both directions: saved when guarda is true,
        ' not saved when it is false.
        Assert.True(guarda = (cls.Factura.id > 0), String.Join(" | ", avisos))
        ' When refused, the reason must be the cuenta-corriente cupo message, not some other
        ' validation.
        If Not guarda Then Assert.Contains("El cupo del cliente para Cuenta Corriente no es suficiente.", avisos)
    End Sub

    <Fact>
    Public Sub FacturarPorCantidadesSoloConLaDiferenciaEnCero()
        BaseDatos.AbrirSesion()
        Dim cli = Cliente()
        ' The quantities form is built with "VENTA" and the session object.
        Dim frm As New FrmFacturaClienteCantidad(cli, "VENTA", True, ClsVariablesSesion.Instancia)
        Mostrar(frm)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        AgregarLinea(cls.Factura, 40D)

        ' The save handler is called by name through Llamar. With a line but no payment, the id
        ' must stay 0.
        FacturaExistenciaTests.Respondiendo(Sub() Llamar(frm, "btnGuardar_Click"))
        Assert.Equal(0, cls.Factura.id)

        ' Pagar runs after AgregarLinea, so the payment covers the whole total and the second save
        ' goes through.
        Pagar(cls.Factura)
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Llamar(frm, "btnGuardar_Click"))
        Assert.True(cls.Factura.id > 0)
        Dim guardada As New factura
        Assert.True(guardada.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
        Assert.Equal(cli.id, guardada.entidad_id)
        ' The stored invoice has one line, with the quantity of 3 set by AgregarLinea.
        Assert.Equal(3D, Assert.Single(guardada.lst_FacturaLinea).cantidad)
    End Sub

    <Fact>
    Public Sub ElAnticipoDelClienteSeDescuentaComoLineaNegativa()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli = Cliente()
        ' The deposit is written straight to the database as a separate VENTA invoice of the same
        ' client, marked conciliado, with a random number so repeated runs do not collide.
        Dim senia As New factura With {.tipo_factura = "VENTA", .tipo = "B", .conciliado = True, .pto_vta_id = 1, .sucursal_id = 1, .usuario_id = 1,
                                       .entidad_id = cli.id, .fecha = ClsMain.FechaHoy, .nro_factura = "0001-9" & _azar.Next(1000000, 9999999)}
        senia.Insert(conn, Nothing)
        ' The deposit has one line with servicio_id 11000 and price 100.
        Call New factura_linea With {.factura_id = senia.id, .servicio_id = 11000, .descripcion = "SENIA", .cantidad = 1, .precio = 100, .iva = 21, .moneda_id = 1}.Insert(conn, Nothing)
        Dim frm As New FrmFacturaCliente(cli, True)
        Mostrar(frm)

        ' btnAgregarAnticipo opens DlgAnticiposCliente modally and blocks the call. Every 200 ms
        ' this timer accepts any modal instance of that dialog. Disposing the timer when the Using
        ' ends stops the polling.
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   ' ToList takes a snapshot, because accepting closes the dialog
                                   ' and changes Application.OpenForms during the loop.
                                   For Each dlg In Application.OpenForms.OfType(Of DlgAnticiposCliente).Where(Function(x) x.Modal).ToList
                                       Llamar(dlg, "btnAceptar_Click")
                                   Next
                               End Sub
            t.Start()
            Llamar(frm, "btnAgregarAnticipo_Click")
        End Using
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        ' The deposit comes back as the invoice's only line, with the same servicio_id and its
        ' price negated: 100 becomes -100.
        Dim anticipo = Assert.Single(cls.Factura.lst_FacturaLinea)
        Assert.Equal(11000, anticipo.servicio_id)
        Assert.Equal(-100D, anticipo.precio)
    End Sub

    <Fact>
    Public Sub ElPagoConChequeGuardaElChequeConLaFactura()
        BaseDatos.AbrirSesion()
        Dim frm As New FrmFacturaCliente(Cliente(), True)
        Mostrar(frm)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        ' The client is a final consumer without a cuil, so one is set before saving to get past
        ' the CUIT check.
        cls.Factura.Cliente.cuil = "20-12345678-6"
        AgregarLinea(cls.Factura, 50D)
        ' As in the first test, the line added directly must be pushed to the form before the
        ' cheques dialog reads the total.
        frm.GetType.GetMethod("ActualizarLineas", Flags).Invoke(frm, Nothing)
        Dim nro = _azar.Next(100000, 999999)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each dlg In Application.OpenForms.OfType(Of modTesoreria.FrmPagos).Where(Function(x) x.Modal).ToList
                                       ' The cheque amount is the invoice total, read when the
                                       ' dialog appears, after the line was added.
                                       Dim ch As New cheque With {.nro_cheque = nro, .banco = "BANCO", .importe = cls.Factura.v_TotalFactura, .fecha_emision = Today, .vencimiento = Today}
                                       ' Instead of filling the dialog's controls, the payment
                                       ' with forma_pago 4 and its cheque movement is added to
                                       ' dlg.Pagos, and Aceptar closes the dialog.
                                       dlg.Pagos.Add(New pago With {.EstadoFila = "N", .Factura = cls.Factura, .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 4),
                                                                    .forma_pago_id = 4, .importe = ch.importe, .ChequeMovimiento = New cheque_movimiento With {.Cheque = ch}})
                                       dlg.Aceptar()
                                   Next
                               End Sub
            t.Start()
            Llamar(frm, "btnCheques_Click")
        End Using

        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnGuardar"))
        Dim guardada As New factura
        Assert.True(guardada.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
        ' After a reload there is exactly one payment, and its cheque number matches the random
        ' nro, so the cheque was stored with the factura.
        Assert.Equal(nro, Assert.Single(guardada.lst_Pago).ChequeMovimiento.Cheque.nro_cheque)
    End Sub

    <Fact>
    Public Sub ElImpuestoAgregadoALaFacturaPorCantidadesSeVeSeCobraYSeGuarda()
        BaseDatos.AbrirSesion()
        Dim frm As New FrmFacturaClienteCantidad(Cliente(), "VENTA", True, ClsVariablesSesion.Instancia)
        Mostrar(frm)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        AgregarLinea(cls.Factura, 40D)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   ' The value dialog opened by btnFacturaImpuesto is answered
                                   ' with 15.
                                   For Each dlg In Application.OpenForms.OfType(Of modFunciones.FrmIngresar).Where(Function(x) x.Modal).ToList
                                       CType(Campo(dlg, "txtDato"), TextBox).Text = "15"
                                       CType(Campo(dlg, "btnAceptar"), Button).PerformClick()
                                   Next
                               End Sub
            t.Start()
            Pantalla.Control(Of Button)(frm, "btnFacturaImpuesto").PerformClick()
        End Using
        ' La grilla de recargos y bonificaciones generales muestra el impuesto con su importe.
        Dim celda = Pantalla.Control(Of DataGridView)(frm, "dgvFacturaImpuesto").Rows(0).Cells("colImpuestoImporte")
        Assert.True(celda.Visible)
        ' The formatted cell must end with 15 written as currency in the current culture.
        Assert.EndsWith(15D.ToString("c"), CStr(celda.FormattedValue))
        ' Pagar comes only after the tax was added, since it fixes the payment amount from
        ' v_TotalFactura at this point.
        Pagar(cls.Factura)

        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Llamar(frm, "btnGuardar_Click"))
        Dim guardada As New factura
        Assert.True(guardada.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
        ' The reloaded invoice holds exactly one tax row, with impuesto_id 1001 and amount 15, the
        ' amount typed into the dialog.
        Dim fi = Assert.Single(guardada.lst_FacturaImpuesto)
        Assert.Equal(1001, fi.impuesto_id)
        Assert.Equal(15D, fi.importe)
    End Sub

    <Fact>
    Public Sub LaFacturaDeUnaOrdenDeTrabajoTraeSusProductosYSuPago()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli = Cliente()
        ' Rubro 1001 is assumed to exist in the database; no account or rubro is created here.
        Dim p As New producto With {.cod_bar = "OT" & _azar.Next(1000000, 9999999), .descripcion = "REPUESTO", .precio_vta = 80D, .rubro_id = 1001}
        p.Insert(conn, Nothing)
        Dim o As New orden With {.cliente_id = cli.id, .nro_orden = _azar.Next(100000, 999999), .sucursal_id = 1}
        o.Insert(conn, Nothing)
        ' The work order carries two units at an agreed price of 80. The invoice line must take
        ' its quantity from here.
        Call New orden_producto_stk With {.orden_id = o.id, .producto_id = p.id, .descripcion = p.descripcion, .cantidad = 2, .precio_pactado = 80D, .deposito_id = 1, .tipo = "TALLER"}.Insert(conn, Nothing)

        ' This constructor takes a list of orders instead of a client. The client and lines come
        ' from the orders themselves.
        Dim frm As New FrmFacturaCliente(New List(Of orden) From {o}, True)
        Mostrar(frm)
        Dim fac = CType(Campo(frm, "Cls"), ClsFacturaVta).Factura
        ' The invoice takes its client from the order's cliente_id.
        Assert.Equal(cli.id, fac.entidad_id)
        Dim fl = Assert.Single(fac.lst_FacturaLinea)
        Assert.Equal(o.id, fl.orden_id)
        Assert.Equal(2D, fl.cantidad)
        ' The form adds a single payment for the total rounded to two decimals, so the invoice
        ' opens already paid.
        Assert.Equal(Math.Round(fac.v_TotalFactura, 2), Assert.Single(fac.lst_Pago).importe)
        ' The order number is written into the invoice's observacion.
        Assert.Contains("O.T. Nro: " & o.nro_orden, fac.observacion)
    End Sub

    <Fact>
    Public Sub LaUnidadConSerieDeUnaOrdenTomaElIvaDeSuProducto()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli = Cliente()
        Dim p As New producto With {.cod_bar = "OT" & _azar.Next(1000000, 9999999), .descripcion = "UNIDAD CON SERIE", .precio_vta = 80D, .rubro_id = 1001, .es_producto_stk = True}
        p.Insert(conn, Nothing)
        ' The product's tax comes from a producto_calculo row of type 36000 with amount 10.5, not
        ' from a field on the product.
        Call New producto_calculo With {.producto_id = p.id, .tipo_producto_calculo_id = 36000, .importe = 10.5D, .moneda_id = 1, .empresa_id = ClsVariablesSesion.Instancia.Empresa.id}.Insert(conn, Nothing)
        Dim stk As New producto_stk With {.producto_id = p.id, .cod_bar = "SERIE" & _azar.Next(1000000, 9999999), .deposito_id = 1}
        stk.Insert(conn, Nothing)
        Dim o As New orden With {.cliente_id = cli.id, .nro_orden = _azar.Next(100000, 999999), .sucursal_id = 1}
        o.Insert(conn, Nothing)
        ' La línea de la orden lleva la unidad, sin el producto.
        Call New orden_producto_stk With {.orden_id = o.id, .producto_stk_id = stk.id, .descripcion = p.descripcion, .cantidad = 1, .precio_pactado = 80D, .deposito_id = 1, .tipo = "TALLER"}.Insert(conn, Nothing)

        Dim frm As New FrmFacturaCliente(New List(Of orden) From {o}, True)
        Mostrar(frm)
        ' The order line refers only to the serial-numbered unit, yet the invoice line must reach
        ' the product through it for the 10.5.
        Dim fl = Assert.Single(CType(Campo(frm, "Cls"), ClsFacturaVta).Factura.lst_FacturaLinea)
        Assert.Equal(stk.id, fl.producto_stk_id)
        Assert.Equal(10.5D, fl.iva)
    End Sub

    <Fact>
    Public Sub ElConceptoBuscadoSeAgregaConSuImporteYSeQuitaConCantidadCero()
        BaseDatos.AbrirSesion()
        Dim desc = "FLETE " & _azar.Next(1000000, 9999999)
        ' The service's own amount is 300; the test answers the amount dialog with a different
        ' value to show which one the line keeps.
        Dim serv As New servicio With {.descripcion = desc, .tipo_credeb = "DEBITO", .aplicable = "CLIENTE", .importe = 300D, .iva = 21D, .cuenta_id = 1003}
        serv.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim frm = CType(modPermisos.ClsPermisos.loadForm(New FrmFacturaCliente(Cliente(), True), False), FrmFacturaCliente)
        Mostrar(frm)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Dim dato = "250"
        ' The responder reads dato when a dialog appears, not when the lambda is built. Changing
        ' dato later makes the same responder answer "0".
        Dim responder = Sub(d As Form)
                            CType(Campo(d, "txtDato"), TextBox).Text = dato
                            CType(Campo(d, "btnAceptar"), Button).PerformClick()
                        End Sub
        CType(Campo(frm, "txtServicio"), TextBox).Text = desc
        Pantalla.ConDialogos(Sub() Pantalla.Control(Of Button)(frm, "btnBuscarServicio").PerformClick(), responder)
        Dim fl = Assert.Single(cls.Factura.lst_FacturaLinea)
        Assert.Equal(serv.id, fl.servicio_id)
        ' The line price is 250, the value typed, not the service's 300.
        Assert.Equal(250D, fl.precio)

        Dim dgv As DataGridView = Campo(frm, "dgvLineas")
        ' The row is selected first so the context-menu action acts on this line.
        dgv.Rows(0).Selected = True
        Dim cms As ContextMenuStrip = Campo(frm, "cmsLinea")
        ' Showing the menu over dgv and closing it right away gives it a SourceControl, as a real
        ' right-click would, before the item is clicked.
        cms.Show(dgv, New Drawing.Point(5, 30))
        cms.Close()
        dato = "0"
        Pantalla.ConDialogos(Sub() cms.Items("btnModificarCantidad").PerformClick(), responder)
        ' Setting the quantity to 0 removes the line instead of keeping a zero-quantity row.
        Assert.Empty(cls.Factura.lst_FacturaLinea)
    End Sub

    <Fact>
    Public Sub LaPromocionGeneralDescuentaDelTotal()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim desc = "PROMO CLIENTE " & _azar.Next(1000000, 9999999)
        Dim prom As New promocion With {.descripcion = desc, .fecha_inicio = Today.AddDays(-1)}
        prom.Insert(conn, Nothing)
        ' A promotion valid since yesterday, with a single 10 percent line.
        Call New promocion_linea With {.promocion_id = prom.id, .descripcion = desc, .tipo = "PORCENTAJE", .descuento = 10D}.Insert(conn, Nothing)
        Dim frm = CType(modPermisos.ClsPermisos.loadForm(New FrmFacturaCliente(Cliente(), True), False), FrmFacturaCliente)
        Mostrar(frm)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Pantalla.Control(Of TextBox)(frm, "txtCodigoProducto").Text = "7790000002000"
        Pantalla.ConDialogos(Sub() Pantalla.Control(Of Button)(frm, "btnBuscarProductoStk").PerformClick(), Sub(d) CType(d.AcceptButton, Button).PerformClick())
        ' Total and IVA are captured before the promotion so the drop can be measured against
        ' them.
        Dim total = cls.Factura.v_TotalFactura
        Dim iva = cls.Factura.v_TotalIva
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each dlg In Application.OpenForms.OfType(Of modStock.DlgPromocion).Where(Function(x) x.Modal).ToList
                                       CType(Campo(dlg, "txtBuscar"), TextBox).Text = desc
                                       CType(Campo(dlg, "btnAceptar"), Button).PerformClick()
                                   Next
                               End Sub
            t.Start()
            Pantalla.Control(Of Button)(frm, "btnPromocion").PerformClick()
        End Using
        ' A 10 percent general promotion must leave 90 percent of both total and IVA. For example,
        ' a total of 150 becomes 135. Both sides are rounded to cents.
        Assert.Equal(Math.Round(total * 0.9D, 2), Math.Round(cls.Factura.v_TotalFactura, 2))
        Assert.Equal(Math.Round(iva * 0.9D, 2), Math.Round(cls.Factura.v_TotalIva, 2))
    End Sub

    <Fact>
    Public Sub DesdeElMenuElClienteElegidoFacturaUnProductoYDosConceptosConDosPagosYVolverCierra()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' A responsable inscripto client with a cuil, chosen from the client dialog the menu item
        ' opens.
        Dim cli As New cliente With {.nombre = "SUR SA", .apellido = "FERRETERIA DEL", .ApeyNom = "FERRETERIA DEL SUR SA", .iva = "RESPONSABLE INSCRIPTO", .cuil = "30-71234567-1"}
        cli.Insert(conn, Nothing)
        Dim p As New producto With {.cod_bar = "MN" & _azar.Next(1000000, 9999999), .descripcion = "PRODUCTO MENU", .precio_vta = 50D, .rubro_id = 1001}
        p.Insert(conn, Nothing)
        ' Five units of stock are put into deposit 1 so the product can be sold from the menu
        ' flow.
        producto_cantidad.ActualizarStkCantidad(conn, Nothing, p.id, 5D, 1)
        Dim importePago = ""
        ' contestar runs an action and answers every dialog it opens. It hands cli back in the
        ' client dialog's Tag and closes it with OK. It accepts the value and payment dialogs,
        ' typing importePago into the payment first when it is not empty. Any other dialog is
        ' accepted through its AcceptButton.
        Dim contestar = Sub(accion As Action) Pantalla.ConDialogos(accion, Sub(d)
                                                                              If TypeOf d Is modEntidad.DlgCliente Then
                                                                                  d.Tag = cli : d.DialogResult = DialogResult.OK
                                                                              ElseIf TypeOf d Is modFunciones.FrmIngresar OrElse TypeOf d Is modTesoreria.FrmPago Then
                                                                                  If TypeOf d Is modTesoreria.FrmPago AndAlso importePago <> "" Then CType(Campo(d, "txtImporte"), TextBox).Text = importePago
                                                                                  CType(Campo(d, "btnAceptar"), Button).PerformClick()
                                                                              Else
                                                                                  CType(d.AcceptButton, Button).PerformClick()
                                                                              End If
                                                                          End Sub)
        Dim mdi As modVentas.FrmPrincipal = ClsVariablesSesion.Instancia.GetMDI
        Dim frm As FrmFacturaCliente = Nothing
        contestar(Sub()
                      ' The menu item opens the form, which asks for a client. frm is the newest
                      ' FrmFacturaCliente among the MDI children.
                      mdi.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Factura de cliente").PerformClick()
                      frm = mdi.MdiChildren.OfType(Of FrmFacturaCliente).Last
                      Dim hasta = Now.AddSeconds(10)
                      ' The form loads the client after it opens. For up to 10 seconds, messages
                      ' are pumped until the title shows the client's name.
                      Do Until frm.Text.Contains(cli.ApeyNom) OrElse Now > hasta
                          Application.DoEvents()
                      Loop
                  End Sub)
        Pantalla.Control(Of ComboBox)(frm, "cbxPtoVta").SelectedValue = 1
        Pantalla.Control(Of TextBox)(frm, "txtCodigoProducto").Text = p.cod_bar
        contestar(Sub() Pantalla.Control(Of Button)(frm, "btnBuscarProductoStk").PerformClick())
        ' The same concept is searched twice, and each search adds its own line, so the grid ends
        ' with three rows.
        For i = 1 To 2
            Pantalla.Control(Of TextBox)(frm, "txtServicio").Text = "SERVICIO TECNICO"
            contestar(Sub() Pantalla.Control(Of Button)(frm, "btnBuscarServicio").PerformClick())
        Next
        Assert.Equal(3, Pantalla.Control(Of DataGridView)(frm, "dgvLineas").Rows.Count)
        ' Dos pagos: uno por una parte y otro por lo que falta.
        importePago = "100"
        contestar(Sub() Clic(frm, "btnAgregarPago"))
        importePago = ""
        contestar(Sub() Clic(frm, "btnAgregarPago"))
        contestar(Sub() Clic(frm, "btnGuardar"))

        Dim guardada As New factura
        Assert.True(guardada.Fill(CType(Campo(frm, "Cls"), ClsFacturaVta).Factura.id, conn))
        Assert.Equal(cli.id, guardada.entidad_id)
        ' Sorted by servicio_id, the product line (servicio 0) comes first, and the two concept
        ' lines carry no product.
        Assert.Equal({p.id, 0, 0}, guardada.lst_FacturaLinea.OrderBy(Function(l) l.servicio_id).Select(Function(l) l.producto_id))
        Assert.Equal(2, guardada.lst_Pago.Count)
        ' Both concept lines are the service found as "SERVICIO TECNICO", id 13003, as in the
        ' quantities test.
        Assert.Equal(13003, guardada.lst_FacturaLinea.Max(Function(l) l.servicio_id))
        contestar(Sub() Clic(frm, "btnSalir"))
        ' Salir must close and dispose the form, not just hide it.
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub DesdeElMenuSinClienteElegidoLaPantallaSeCierra()
        BaseDatos.AbrirSesion()
        Dim mdi As modVentas.FrmPrincipal = ClsVariablesSesion.Instancia.GetMDI
        Dim frm As FrmFacturaCliente = Nothing
        Pantalla.ConDialogos(Sub()
                                 mdi.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Factura de cliente").PerformClick()
                                 frm = mdi.MdiChildren.OfType(Of FrmFacturaCliente).Last
                                 Dim hasta = Now.AddSeconds(10)
                                 ' Cancelling the client dialog must close the invoice form by
                                 ' itself. Messages are pumped for up to 10 seconds until it is
                                 ' disposed.
                                 Do Until frm.IsDisposed OrElse Now > hasta
                                     Application.DoEvents()
                                 Loop
                             End Sub, Sub(d) If TypeOf d Is modEntidad.DlgCliente Then Campo(Of Button)(d, "btnCancelar").PerformClick())
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub PorCantidadesLaLineaDelProductoMuestraSuIvaYSuDeposito()
        BaseDatos.AbrirSesion()
        Dim cli As New cliente With {.nombre = "SUR SA", .apellido = "FERRETERIA DEL", .ApeyNom = "FERRETERIA DEL SUR SA", .iva = "RESPONSABLE INSCRIPTO", .cuil = "30-71234567-1"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim mdi As modVentas.FrmPrincipal = ClsVariablesSesion.Instancia.GetMDI
        Dim elegir = Sub(d As Form)
                         ' The client dialog returns cli through Tag with OK; every other dialog
                         ' is accepted through its AcceptButton.
                         If TypeOf d Is modEntidad.DlgCliente Then d.Tag = cli : d.DialogResult = DialogResult.OK Else CType(d.AcceptButton, Button).PerformClick()
                     End Sub
        Pantalla.ConDialogos(Sub() mdi.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Factura de cliente por cantidades").PerformClick(), elegir)
        Dim frm = mdi.MdiChildren.OfType(Of FrmFacturaClienteCantidad).Last
        ' For a responsable inscripto client, the invoice type shown is "A".
        Assert.Equal("A", Pantalla.Control(Of Label)(frm, "lblTipoFactura").Text)
        Pantalla.Control(Of TextBox)(frm, "txtCodigoProducto").Text = "7790000002000"
        Pantalla.ConDialogos(Sub() Clic(frm, "btnBuscarProducto"), elegir)
        Dim fila = Pantalla.Control(Of DataGridView)(frm, "dgvLineas").Rows(0)
        ' The product line shows the 21 IVA and the deposit name in its own columns.
        Assert.Equal(21D, CDec(fila.Cells("IVA").Value))
        Assert.Equal("DEPOSITO CENTRAL", fila.Cells("colDeposito").Value)
    End Sub

    <Fact>
    Public Sub PorCantidadesElConceptoDeVentaSeAgregaConSuImporte()
        BaseDatos.AbrirSesion()
        ' This test calls Show directly instead of Mostrar, so the point of sale is left as the
        ' form chose it.
        Dim frm = CType(modPermisos.ClsPermisos.loadForm(New FrmFacturaClienteCantidad(Cliente(), "VENTA", True, ClsVariablesSesion.Instancia), False), FrmFacturaClienteCantidad)
        frm.Show()
        Pantalla.Control(Of TextBox)(frm, "txtDescripcion").Text = "SERVICIO TECNICO"
        Pantalla.ConDialogos(Sub() Clic(frm, "btnBuscarServicio"), Sub(d) CType(Campo(d, "btnAceptar"), Button).PerformClick())
        Dim fl = Assert.Single(CType(Campo(frm, "Cls"), ClsFacturaVta).Factura.lst_FacturaLinea)
        Assert.Equal(13003, fl.servicio_id)
        ' The concept line keeps the service's own price of 1000, since the dialog is only
        ' accepted without typing anything.
        Assert.Equal(1000D, fl.precio)
    End Sub

    <Fact>
    Public Sub ElPagoSeModificaYSeEliminaDesdeElMenuDePagos()
        BaseDatos.AbrirSesion()
        Dim frm = CType(modPermisos.ClsPermisos.loadForm(New FrmFacturaCliente(Cliente(), True), False), FrmFacturaCliente)
        Mostrar(frm)
        ' Dialogs without an AcceptButton are closed with their btnAceptar.
        Dim aceptar = Sub(d As Form) If d.AcceptButton IsNot Nothing Then CType(d.AcceptButton, Button).PerformClick() Else CType(Campo(d, "btnAceptar"), Button).PerformClick()
        Pantalla.Control(Of TextBox)(frm, "txtCodigoProducto").Text = "7790000002000"
        Pantalla.ConDialogos(Sub() Pantalla.Control(Of Button)(frm, "btnBuscarProductoStk").PerformClick(), aceptar)
        Dim cms As ContextMenuStrip = Campo(frm, "cmsPagos")
        Dim opcion = Sub(nombre As String)
                         ' The payments menu is shown over dgvPago and closed before each item is
                         ' clicked, the same way as the lines menu.
                         cms.Show(Pantalla.Control(Of DataGridView)(frm, "dgvPago"), New Drawing.Point(5, 30))
                         cms.Close()
                         Pantalla.ConDialogos(Sub() cms.Items(nombre).PerformClick(), aceptar)
                     End Sub
        ' The list is read once. The asserts below rely on the form adding, changing and removing
        ' payments in this same list.
        Dim pagos = CType(Campo(frm, "Cls"), ClsFacturaVta).Factura.lst_Pago
        opcion("btnAgregarPago")
        ' Adding a payment proposes the whole total of 150 for the product.
        Assert.Equal(150D, Assert.Single(pagos).importe)
        opcion("btnModificarPago")
        ' Modifying and just accepting leaves the amount at 150.
        Assert.Equal(150D, Assert.Single(pagos).importe)
        opcion("btnEliminarPago")
        Assert.Empty(pagos)
    End Sub

    <Fact>
    Public Sub PorCantidadesLaPromocionProporcionalALaFacturaSeGuarda()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim desc = "PROMO PROPORCION " & _azar.Next(1000000, 9999999)
        Dim prom As New promocion With {.descripcion = desc, .fecha_inicio = Today.AddDays(-1)}
        prom.Insert(conn, Nothing)
        Call New promocion_linea With {.promocion_id = prom.id, .descripcion = desc, .tipo = "PORCENTAJE", .descuento = 10D}.Insert(conn, Nothing)
        Dim frm = CType(modPermisos.ClsPermisos.loadForm(New FrmFacturaClienteCantidad(Cliente(), "VENTA", True, ClsVariablesSesion.Instancia), False), FrmFacturaClienteCantidad)
        Mostrar(frm)
        Dim responder = Sub(d As Form)
                            ' Only the promotion dialog gets the search text. Every dialog, that
                            ' one included, is then accepted.
                            If TypeOf d Is modStock.DlgPromocion Then CType(Campo(d, "txtBuscar"), TextBox).Text = desc
                            If d.AcceptButton IsNot Nothing Then CType(d.AcceptButton, Button).PerformClick() Else CType(Campo(d, "btnAceptar"), Button).PerformClick()
                        End Sub
        Pantalla.Control(Of TextBox)(frm, "txtCodigoProducto").Text = "7790000002000"
        Pantalla.ConDialogos(Sub() Clic(frm, "btnBuscarProducto"), responder)
        ' The proportional promotion is applied to the whole invoice.
        Pantalla.ConDialogos(Sub() Clic(frm, "btnTodoFacturaProporcion"), responder)
        ' The payment comes after the promotion, so it is made for the discounted total.
        Pantalla.ConDialogos(Sub() Clic(frm, "btnAgregarPago"), responder)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnGuardar"))
        Dim guardada As New factura
        Assert.True(guardada.Fill(cls.Factura.id, conn), String.Join(" | ", avisos))
        ' 150 less 10 percent is 135, and the 15 of the discount is stored as the bonificacion of
        ' the line that has no product.
        Assert.Equal(135D, guardada.v_TotalFactura)
        Assert.Equal(15D, guardada.lst_FacturaLinea.Single(Function(l) l.producto_id = 0).bonificacion)
        ' La promoción descuenta también el IVA: el de 135, no el de 150.
        Assert.Equal(23.43D, guardada.v_TotalIva)
        ' Y el asiento cuadra: el IVA de la bonificación va en centavos, como el de la línea.
        Dim asiento = TablaDB.ClsEntidadAbstract.FillListBy(Of libro_diario)(conn, "proceso_id", guardada.proceso_id)
        ' All libro_diario rows of the invoice's proceso_id must balance: the sum of debe equals
        ' the sum of haber.
        Assert.Equal(asiento.Sum(Function(l) l.haber), asiento.Sum(Function(l) l.debe))
    End Sub
End Class
