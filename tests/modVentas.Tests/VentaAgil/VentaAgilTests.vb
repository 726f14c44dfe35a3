Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>La venta rápida en FrmVentaAgilProdCant, abierta bajo la ventana principal: código, cantidad, pagos con cambio, guardar.</summary>
Public Class VentaAgilTests
    ''' <summary>
    ''' Shared by every test in the class to build barcodes, promotion descriptions and client names
    ''' that change from run to run, so rows left by earlier runs do not match lookups such as the
    ''' Single promotion found by its description.
    ''' </summary>
    Private Shared ReadOnly _azar As New Random

    ''' <summary>
    ''' Reaches members the form or its class do not expose, such as getUltimaFactura. It takes the
    ''' first instance method, public or not, whose name matches and whose parameter count equals
    ''' the number of arguments. Parameter types are not compared, so overloads with the same count
    ''' are told apart only by the order GetMethods returns them. For a Sub the result is Nothing.
    ''' </summary>
    Private Shared Function Llamar(obj As Object, metodo As String, ParamArray args() As Object) As Object
        Return obj.GetType.GetMethods(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).
            First(Function(m) m.Name = metodo AndAlso m.GetParameters.Length = args.Length).Invoke(obj, args)
    End Function

    ''' <summary>
    ''' Inserts a product with a random "VA" barcode of seven digits and the given sale price under
    ''' rubro 1001. It then inserts a stock row of the given quantity in deposito 1, the deposit the
    ''' stock assertions of the tests read back.
    ''' </summary>
    Private Shared Function ProductoConStock(precio As Decimal, stock As Decimal) As producto
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim p As New producto With {.cod_bar = "VA" & _azar.Next(1000000, 9999999), .descripcion = "PRODUCTO AGIL", .precio_vta = precio, .rubro_id = 1001}
        p.Insert(conn, Nothing)
        ' The stock row needs the product's id, so it is inserted only after p.Insert has filled
        ' p.id.
        Call New producto_cantidad With {.producto_id = p.id, .deposito_id = 1, .cantidad = stock}.Insert(conn, Nothing)
        Return p
    End Function

    ''' <summary>La pantalla abierta como la abre el menú, en el punto de venta 1 (el primero de la lista puede ser el fiscal que dejó otra prueba).</summary>
    Private Shared Function Pantalla(Optional venta As factura = Nothing) As FrmVentaAgilProdCant
        ' Builds either a fresh sale or one around the given factura. The 50 DoEvents passes let
        ' pending window messages be processed, so the form has finished showing before its
        ' point-of-sale combo is changed.
        Dim frm As FrmVentaAgilProdCant = modPermisos.ClsPermisos.loadForm(If(venta Is Nothing, New FrmVentaAgilProdCant, New FrmVentaAgilProdCant(venta)), False)
        frm.Show()
        For i = 1 To 50
            Application.DoEvents()
        Next
        ' Changing the point of sale starts the lookup of its next number, and txtNro shows "…"
        ' until it arrives. EsperarNumero waits for that before any test types a code.
        CType(Campo(frm, "cbxPtoVta"), ComboBox).SelectedValue = 1
        EsperarNumero(frm)
        Return frm
    End Function

    ''' <summary>Espera a que el número del comprobante deje de consultarse.</summary>
    Private Shared Sub EsperarNumero(frm As FrmVentaAgilProdCant)
        Dim nro As TextBox = Campo(frm, "txtNro")
        ' Polls up to 100 times with a 20 ms pause, about two seconds in all, pumping messages
        ' each time so the form can update the text. If the placeholder is still there it returns
        ' without failing and leaves the delay to show up in later assertions.
        For i = 1 To 100
            Application.DoEvents()
            If nro.Text <> "…" Then Exit For
            Threading.Thread.Sleep(20)
        Next
    End Sub

    ''' <summary>Escribe el código en la pantalla y da Enter.</summary>
    Private Shared Sub Tipear(frm As FrmVentaAgilProdCant, codigo As String)
        Dim txt As TextBox = Campo(frm, "txtCodigo")
        txt.Text = codigo
        ' OnKeyDown is protected on Control, so it is invoked by reflection on the base type. This
        ' raises the text box's KeyDown handlers with Enter as a keypress would, without focus or
        ' a real keyboard.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(txt, {New KeyEventArgs(Keys.Enter)})
    End Sub

    ''' <summary>
    ''' Contesta los diálogos de los pagos: en FrmPagos agrega uno por cada "forma=importe" dado (sin importe, lo que
    ''' falta; un cheque con banco y número; "forma=importe=código", con el código de la gift card) y acepta; los avisos con Sí.
    ''' </summary>
    Friend Shared Function Pagando(ParamArray pagos() As String) As Func(Of Form, DialogResult?)
        ' Closure state shared by every call of the returned function. agregados counts the
        ' Agregar clicks made so far. previos holds how many payments the FrmPagos already had
        ' when first seen, and stays -1 until then, so payments a credit note brings with it are
        ' not counted as added.
        Dim agregados = 0, previos = -1
        ' The function is called again and again with the open modal form, and its result is what
        ' Respondiendo uses as the answer. Example, Pagando("CHEQUE=150", "EFECTIVO=100") on an
        ' empty FrmPagos: previos becomes 0, the first pass clicks Agregar (agregados 1) and the
        ' FrmPago gets CHEQUE 150. When Pagos.Count is 1, Agregar is clicked again (agregados 2)
        ' and the FrmPago gets EFECTIVO 100. When the count is 2, Aceptar is clicked.
        Return Function(f)
                   If TypeOf f Is modTesoreria.FrmPago Then
                       ' The FrmPago being filled was opened by the Agregar click that raised
                       ' agregados, so its spec is pagos(agregados - 1): after the first click
                       ' that is pagos(0).
                       Dim pago = pagos(agregados - 1).Split("="c)
                       Dim cbx As ComboBox = Campo(f, "cbxFormaPago")
                       ' First throws if no forma_pago in the combo has exactly that nombre, so
                       ' each spec must name a form of payment the combo offers.
                       cbx.SelectedItem = cbx.Items.Cast(Of forma_pago).First(Function(x) x.nombre = pago(0))
                       ' Without an importe part, txtImporte keeps whatever amount the form put
                       ' there itself.
                       If pago.Length > 1 Then CType(Campo(f, "txtImporte"), TextBox).Text = pago(1)
                       ' Bank and cheque number are written whatever the form of payment, so a
                       ' "CHEQUE=…" spec needs nothing more.
                       CType(Campo(f, "txtBanco"), TextBox).Text = "BANCO PRUEBA"
                       CType(Campo(f, "txtNroCheque"), TextBox).Text = "1234"
                       If pago.Length > 2 Then CType(Campo(f, "txtCodigoGiftCard"), TextBox).Text = pago(2)
                       CType(Campo(f, "btnAceptar"), Button).PerformClick()
                       Return Nothing
                   End If
                   ' Any other modal form, such as a confirmation, is answered Yes.
                   If TypeOf f IsNot modTesoreria.FrmPagos Then Return DialogResult.Yes
                   Dim dlg = CType(f, modTesoreria.FrmPagos)
                   ' While a FrmPago is still open over the list, the list is left alone so that
                   ' Agregar or Aceptar is not pressed a second time.
                   If Application.OpenForms.OfType(Of modTesoreria.FrmPago).Any Then Return Nothing
                   If previos < 0 Then previos = dlg.Pagos.Count
                   ' A new Agregar is pressed only once the previous one has produced its payment,
                   ' that is, when the added count equals the clicks made.
                   If agregados < pagos.Length AndAlso dlg.Pagos.Count - previos = agregados Then
                       agregados += 1
                       ' BeginInvoke posts the click so this call returns first. A direct click
                       ' would open the modal FrmPago inside the callback and block it there.
                       dlg.BeginInvoke(New Action(Sub() CType(Campo(dlg, "btnAgregar"), Button).PerformClick()))
                   ElseIf agregados = pagos.Length AndAlso dlg.Pagos.Count - previos = agregados Then
                       ' Reached when every spec has been added and counted. With no specs, as in
                       ' Pagando(), this happens on the first pass and accepts the payments the
                       ' form already holds.
                       CType(Campo(dlg, "btnAceptar"), Button).PerformClick()
                   End If
                   Return Nothing
               End Function
    End Function

    ''' <summary>Hace clic en el botón contestando los pagos con Pagando. Devuelve los textos de los diálogos.</summary>
    Friend Shared Function ConPagos(boton As Button, ParamArray pagos() As String) As List(Of String)
        ' The dialog texts it returns are used by the tests as assertion messages, so a save that
        ' failed shows what the dialogs said.
        Return FacturaExistenciaTests.Respondiendo(Sub() boton.PerformClick(), Pagando(pagos))
    End Function

    ''' <summary>
    ''' Menu and Boton only fix the control type for Campo's lookup by name.
    ''' </summary>
    Private Shared Function Menu(frm As Form, nombre As String) As ToolStripMenuItem
        Return Campo(Of ToolStripMenuItem)(frm, nombre)
    End Function

    Private Shared Function Boton(frm As Form, nombre As String) As Button
        Return Campo(Of Button)(frm, nombre)
    End Function
    <Fact>
    Public Sub GuardarConDosPagosDaElCambioYDescuentaElStock()
        ' Each test opens the session first, because every helper reads its connection from
        ' ClsVariablesSesion afterwards.
        BaseDatos.AbrirSesion()
        ' Price 100 and stock 10: selling two units leaves 8.
        Dim prod = ProductoConStock(100D, 10D)
        ' La lista de precios por defecto (LISTA PRECIO DEFECTO = 1) existe: es la primera lista de la base.
        Call New lista_precio With {.nombre = "LISTA MAYORISTA"}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Using frm = Pantalla()
            Tipear(frm, prod.cod_bar)
            ' The second entry of the same barcode raises the quantity of the existing line
            ' instead of adding a line, which the Single with cantidad 2 below checks.
            Tipear(frm, prod.cod_bar)
            Dim venta = CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura
            ' With two units at 100 the line is 200, and the IVA contained in it is 200 − 200 /
            ' 1.21 = 34.71.
            Assert.Equal(2D, Assert.Single(venta.lst_FacturaLinea).cantidad)
            ' El IVA de la grilla es el que contiene el precio (200 con 21 %), el de la factura.
            Assert.Equal(34.71D, CDec(CType(Campo(frm, "dgvLineas"), DataGridView).Rows(0).Cells("colIva").Value))
            ' The payments add up to 150 + 100 = 250 against a total of 200, so the save has to
            ' record change.
            Dim avisos = ConPagos(Campo(frm, "btnGuardarVenta"), "CHEQUE=150", "EFECTIVO=100")

            Dim guardada As New factura
            ' The save is proved by reloading the factura with the id the screen's class gave it,
            ' and the dialog texts become the failure message.
            Assert.True(guardada.Fill(venta.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
            Assert.Equal({"CHEQUE", "EFECTIVO"}, guardada.lst_Pago.Where(Function(p) Not p.vuelto).Select(Function(p) p.Forma_pago.nombre).OrderBy(Function(n) n).ToArray)
            ' Change is kept as a payment flagged vuelto with a negative amount: 250 − 200 = 50 is
            ' stored as −50. The total is read from the saved factura rather than written out.
            Assert.Equal(-(250D - guardada.v_TotalFactura), guardada.lst_Pago.Single(Function(p) p.vuelto).importe)
            ' The same change, formatted as currency, must also appear in the description label
            ' after the save.
            Assert.Contains($"Cambio: {250D - guardada.v_TotalFactura:c}", Campo(Of Label)(frm, "lblFacturaLineaDesc").Text)
            ' El cambio sale de la caja.
            Assert.Equal(1001, TablaDB.ClsEntidadAbstract.FillListBy(Of libro_diario)(Nothing, "proceso_id", guardada.proceso_id).Single(Function(l) l.debe < 0).cuenta_id)
            ' 10 − 2 = 8 left in deposito 1. Of the sale's journal lines, the one with a negative
            ' debe is the one whose account the assertion above checks.
            Assert.Equal(8D, prod.v_ProductoCantidadSucursalDeposito(1).cantidad)
        End Using
    End Sub

    ''' <summary>La venta se paga con una gift card por su código: el pago la lleva y le descuenta el saldo.</summary>
    <Fact>
    Public Sub LaVentaSePagaConUnaGiftCard()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' Configurar has to succeed before a card is issued, and its first argument is the account
        ' the payment's journal line is later expected to carry.
        Assert.True(ClsGiftCard.Configurar(11000, False, "", conn, Nothing))
        ' Issues a card with a balance of 500; paying 100 with it must leave 400.
        Dim gc = gift_card.Emitir(500D, 0, 0, ClsVariablesSesion.Instancia.FechaHora, conn, Nothing)
        Dim prod = ProductoConStock(100D, 10D)
        Using frm = Pantalla()
            Tipear(frm, prod.cod_bar)
            Dim venta = CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura
            ' The "GIFT CARD=100=<code>" spec makes Pagando also write the card's code into
            ' txtCodigoGiftCard.
            Dim avisos = ConPagos(Campo(frm, "btnGuardarVenta"), "GIFT CARD=100=" & gc.codigo)

            Dim guardada As New factura
            Assert.True(guardada.Fill(venta.id, conn), String.Join(" | ", avisos))
            ' The card is reached through the payment whose form of payment has tipo "GIFT CARD",
            ' and that payment's PagoGiftCard must point at the issued card.
            Assert.Equal(gc.id, guardada.lst_Pago.Single(Function(p) p.Forma_pago.tipo = "GIFT CARD").PagoGiftCard.gift_card_id)
            ' gc still holds the balance it had when issued, so it is reloaded from the database
            ' before checking 500 − 100 = 400.
            gc.FillBygift_card(gc.id, conn)
            Assert.Equal(400D, gc.saldo)
            ' El pago debita la cuenta que acredita la emisión de la tarjeta.
            Assert.Equal(11000, TablaDB.ClsEntidadAbstract.FillListBy(Of libro_diario)(Nothing, "proceso_id", guardada.proceso_id).Single(Function(l) l.debe = 100D).cuenta_id)
        End Using
    End Sub

    <Fact>
    Public Sub LaPromocionAutomaticaHechaEnNuevaPromocionSeAplicaAlVender()
        BaseDatos.AbrirSesion()
        ' Price 200: the 10 % line brings it to 180 once it applies.
        Dim prod = ProductoConStock(200D, 5D)
        ' The random description names both the client category and the promotion, so the Single
        ' lookup further down finds only this run's promotion.
        Dim desc = "PROMO AGIL " & _azar.Next(1000000, 9999999)
        Dim cat As New cliente_categoria With {.categoria = desc}
        cat.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' The promotion is built through FrmPromocionNueva's own controls, the way a user would
        ' build it.
        Dim nueva As Form = modPermisos.ClsPermisos.loadForm(New FrmPromocionNueva, False)
        nueva.Show()
        ' The line dialog gets a 10 % value, applies to "FACTURA LINEA CLIENTE" and is marked
        ' automatic.
        ConDialogos(Sub() Clic(nueva, "btnNuevaPromocionLinea"),
                    Sub(d)
                        Campo(Of TextBox)(d, "txtDescripcion").Text = "10% EN TODO"
                        Campo(Of NumericUpDown)(d, "nudValor").Value = 10
                        Campo(Of TextBox)(d, "txtAplicable").Text = "FACTURA LINEA CLIENTE"
                        Campo(Of CheckBox)(d, "chkAutomatica").Checked = True
                        Campo(Of Button)(d, "btnAceptar").PerformClick()
                    End Sub)
        Control(Of TextBox)(nueva, "txtDescripcion").Text = desc
        Control(Of CheckBox)(nueva, "chkDescuento").Checked = True
        ' chkCatCliente with the new category restricts the promotion to clients in that category.
        Control(Of CheckBox)(nueva, "chkCatCliente").Checked = True
        Control(Of ComboBox)(nueva, "cbxCatCliente").SelectedValue = cat.id
        ' The account search dialog is accepted with whatever it offers.
        ConDialogos(Sub() Control(Of Button)(nueva, "btnBuscarCuenta").PerformClick(), Sub(d) Campo(Of Button)(d, "btnAceptar").PerformClick())
        Control(Of Button)(nueva, "btnGuardar").PerformClick()
        Dim prom = TablaDB.ClsEntidadAbstract.FillListBy(Of promocion)(ClsVariablesSesion.Instancia.getConn, "descripcion", desc).Single
        ' Built now but inserted only after the first screen, so the same sale is tried without
        ' the category and then with it.
        Dim cc As New cliente_cliente_cat With {.cliente_id = 2000, .entidad_id = 2000, .cliente_categoria_id = cat.id}
        ' The promotion and the category link are removed in Finally even when an assertion fails.
        Try
            ' Restringida a una categoría que el consumidor final no tiene, no se aplica; con la categoría, sí.
            Using frm = Pantalla()
                Tipear(frm, prod.cod_bar)
                ' A promocion_linea_id of 0 on the only line means no promotion line was applied.
                Assert.Equal(0, Assert.Single(CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura.lst_FacturaLinea).promocion_linea_id)
            End Using
            ' Links client 2000 to the new category before the second screen opens.
            cc.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
            Using frm = Pantalla()
                Tipear(frm, prod.cod_bar)
                Dim fl = Assert.Single(CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura.lst_FacturaLinea)
                Assert.Equal(prom.lstPromocionLinea.Single.id, fl.promocion_linea_id)
                ' 200 − 10 % = 180.
                Assert.Equal($"{180D:c}", CType(Campo(frm, "lblTotal"), Label).Text)
            End Using
        Finally
            ' La promoción automática alcanza a todo producto: no queda para las demás pruebas.
            cc.Delete(ClsVariablesSesion.Instancia.getConn, Nothing)
            ' The line is deleted before the promotion it belongs to.
            prom.lstPromocionLinea.Single.Delete(ClsVariablesSesion.Instancia.getConn, Nothing)
            prom.Delete(ClsVariablesSesion.Instancia.getConn, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub LaDevolucionDeLaUltimaVentaReingresaElStock()
        BaseDatos.AbrirSesion()
        Dim prod = ProductoConStock(50D, 5D)
        Using frm = Pantalla()
            ' Contestando answers the quantity prompt with 3, so the next barcode adds three
            ' units: 3 × 50 = 150, and stock goes from 5 to 2.
            Contestando("3", Sub() Boton(frm, "btnCantidad").PerformClick())
            Tipear(frm, prod.cod_bar)
            ' A cheque of 100 plus EFECTIVO with the amount the form fills in.
            ConPagos(Boton(frm, "btnGuardarVenta"), "CHEQUE=100", "EFECTIVO")
            Assert.Equal(2D, prod.v_ProductoCantidadSucursalDeposito(1).cantidad)
            ' Right after the save, getUltimaFactura returns the sale just made, which is kept to
            ' compare against the credit note.
            Dim venta As factura = Llamar(Campo(frm, "Cls"), "getUltimaFactura")
            ' La nota de crédito se abre con lo vendido y sus pagos: se guarda y se aceptan los pagos tal como vienen.
            Dim pagos = Pagando()
            ' With no specs, Pagando only accepts the payments the credit note brings.
            Dim vueltas = 0
            ' btnNCUltFac opens the credit note in another FrmVentaAgilProdCant, which this
            ' callback receives like any other dialog.
            Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnNCUltFac").PerformClick(),
                Function(f)
                    ' Everything other than the note screen goes to Pagando.
                    If TypeOf f IsNot FrmVentaAgilProdCant Then Return pagos(f)
                    ' Guardar is posted once, on the first pass in which the note's number has
                    ' been resolved.
                    If vueltas = 0 AndAlso CType(Campo(f, "txtNro"), TextBox).Text <> "…" Then
                        f.BeginInvoke(New Action(Sub() Boton(f, "btnGuardarVenta").PerformClick()))
                    End If
                    ' From that pass on, every pass is counted. After 25 the note screen is
                    ' answered Cancel, so the test does not wait on it indefinitely.
                    If vueltas > 0 OrElse CType(Campo(f, "txtNro"), TextBox).Text <> "…" Then vueltas += 1
                    Return If(vueltas > 25, DialogResult.Cancel, CType(Nothing, DialogResult?))
                End Function)
            ' After the note is saved, the last factura is the note itself.
            Dim devolucion As factura = Llamar(Campo(frm, "Cls"), "getUltimaFactura")
            Assert.True(devolucion.tipo_factura = "NOTA DE CREDITO", String.Join(" | ", avisos))
            Assert.Equal(3D, Assert.Single(devolucion.lst_FacturaLinea).cantidad)
            ' The note's total equals its payments: the payments copied from the sale cover the
            ' returned amount.
            Assert.Equal(devolucion.v_TotalFactura, devolucion.vTotalPagos)
            Assert.Equal($"Devolución de {venta.v_PrefijoTipoNro}.", devolucion.observacion)
            ' El cheque de la venta sale con la devolución.
            Dim cheque = Function(f As factura) f.lst_Pago.Single(Function(p) p.Forma_pago.nombre = "CHEQUE").ChequeMovimiento
            ' The cheque lambda finds the CHEQUE payment's movement in each factura. Both
            ' movements carry the same cheque_id.
            Assert.Equal(cheque(venta).cheque_id, cheque(devolucion).cheque_id)
            Assert.Equal("EGRESO", cheque(devolucion).Movimiento_estado.tipo)
        End Using
        ' Checked after the screen is closed: 2 + 3 = 5.
        Assert.Equal(5D, prod.v_ProductoCantidadSucursalDeposito(1).cantidad)
    End Sub

    <Fact>
    Public Sub LaDevolucionParcialSePagaConElImporteDevuelto()
        BaseDatos.AbrirSesion()
        Dim prod = ProductoConStock(50D, 5D)
        Using frm = Pantalla()
            ' Two units at 50: a sale of 100, with stock going from 5 to 3.
            Contestando("2", Sub() Boton(frm, "btnCantidad").PerformClick())
            Tipear(frm, prod.cod_bar)
            ConPagos(Boton(frm, "btnGuardarVenta"), "EFECTIVO")
            ' Se devuelve 1 de los 2 y el pago en efectivo que trae la nota se modifica a lo devuelto.
            Dim vueltas = 0, empezada = False, modificado = False
            ' vueltas caps the callback at 150 passes, empezada makes the note screen be driven
            ' only once, and modificado switches FrmPagos from Modificar to Aceptar.
            Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnNCUltFac").PerformClick(),
                Function(f)
                    vueltas += 1
                    If vueltas > 150 Then Return DialogResult.Cancel
                    ' The quantity prompt raised by btnModifCantLinea gets the new quantity of 1.
                    If TypeOf f Is modFunciones.FrmIngresar Then
                        CType(Campo(f, "txtDato"), TextBox).Text = "1"
                        CType(Campo(f, "btnAceptar"), Button).PerformClick()
                    ElseIf TypeOf f Is FrmVentaAgilProdCant Then
                        If empezada OrElse CType(Campo(f, "txtNro"), TextBox).Text = "…" Then Return Nothing
                        empezada = True
                        ' Posted so that the prompt and the payment dialogs opened by these clicks
                        ' do not block the callback that must answer them.
                        f.BeginInvoke(New Action(Sub()
                                                     CType(Campo(f, "dgvLineas"), DataGridView).Rows(0).Selected = True
                                                     Menu(f, "btnModifCantLinea").PerformClick()
                                                     Boton(f, "btnGuardarVenta").PerformClick()
                                                 End Sub))
                    ElseIf TypeOf f Is modTesoreria.FrmPago Then
                        ' The payment being modified is set to 50, the value of the one returned
                        ' unit.
                        CType(Campo(f, "txtImporte"), TextBox).Text = "50"
                        CType(Campo(f, "btnAceptar"), Button).PerformClick()
                    ElseIf TypeOf f Is modTesoreria.FrmPagos Then
                        If Application.OpenForms.OfType(Of modTesoreria.FrmPago).Any Then Return Nothing
                        ' The first pass over FrmPagos modifies the payment the note brought, and
                        ' any later pass accepts.
                        Dim boton = If(modificado, "btnAceptar", "btnModificar")
                        modificado = True
                        f.BeginInvoke(New Action(Sub() CType(Campo(f, boton), Button).PerformClick()))
                    Else
                        Return DialogResult.Yes
                    End If
                    Return Nothing
                End Function)
            Dim devolucion As factura = Llamar(Campo(frm, "Cls"), "getUltimaFactura")
            Assert.True(devolucion.tipo_factura = "NOTA DE CREDITO", String.Join(" | ", avisos))
            Assert.Equal(1D, Assert.Single(devolucion.lst_FacturaLinea).cantidad)
            ' −(1 × 50) = −50 for the note and for its single payment.
            Assert.Equal(-50D, devolucion.v_TotalFactura)
            Assert.Equal(-50D, Assert.Single(devolucion.lst_Pago).importe)
        End Using
        ' 5 − 2 + 1 = 4.
        Assert.Equal(4D, prod.v_ProductoCantidadSucursalDeposito(1).cantidad)
    End Sub

    <Fact>
    Public Sub AnularLaUltimaVentaLaMarcaAnuladaYReingresaElStock()
        BaseDatos.AbrirSesion()
        ' Price 40 and stock 6: the sale leaves 5, and the annulment brings it back to 6.
        Dim prod = ProductoConStock(40D, 6D)
        Using frm = Pantalla()
            Tipear(frm, prod.cod_bar)
            ' 100 in cash against 40 leaves change.
            ConPagos(Boton(frm, "btnGuardarVenta"), "EFECTIVO=100")
            ' El motivo se escribe; el depósito de devolución se elige de la lista, que muestra los nombres.
            Dim depositos As New List(Of String)
            Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnAnularUltFac").PerformClick(),
                Function(f)
                    ' Only FrmIngresar prompts are filled; any other modal form is answered Yes.
                    If TypeOf f IsNot modFunciones.FrmIngresar Then Return DialogResult.Yes
                    Dim cbx As ComboBox = Campo(f, "cbxDato")
                    ' A combo with a DataSource is the deposit prompt: its displayed text is
                    ' recorded and the preselected deposit is accepted. Otherwise the prompt asks
                    ' for the reason, which gets "PRUEBA".
                    If cbx.DataSource IsNot Nothing Then depositos.Add(cbx.Text) Else CType(Campo(f, "txtDato"), TextBox).Text = "PRUEBA"
                    CType(Campo(f, "btnAceptar"), Button).PerformClick()
                    Return Nothing
                End Function)
            Dim ultima As factura = Llamar(Campo(frm, "Cls"), "getUltimaFactura")
            ' anulado is positive once the last sale has been annulled.
            Assert.True(ultima.anulado > 0, String.Join(" | ", avisos))
            ' Exactly one deposit prompt must have appeared, and its displayed text must be the
            ' deposit's name.
            Assert.Equal({"DEPOSITO CENTRAL"}, depositos)
        End Using
        Assert.Equal(6D, prod.v_ProductoCantidadSucursalDeposito(1).cantidad)
    End Sub

    <Fact>
    Public Sub ElAccesoRapidoVendeElProductoDelRubroConSuCae()
        BaseDatos.AbrirSesion()
        Using frm = Pantalla()
            ' En el punto de venta 0003, que numera ARCA.
            CType(Campo(frm, "cbxPtoVta"), ComboBox).SelectedValue = 7000
            EsperarNumero(frm)
            ' The quick-access tiles carry either a rubro or a producto in their Tag.
            Dim flp As FlowLayoutPanel = Campo(frm, "flpProductos")
            ' Pulsar presses the rubro tile with id 2000, after which the panel must hold exactly
            ' one product tile.
            Pulsar(flp.Controls.Cast(Of Control).First(Function(c) TypeOf c.Tag Is rubro AndAlso CType(c.Tag, rubro).id = 2000))
            Pulsar(flp.Controls.Cast(Of Control).Single(Function(c) TypeOf c.Tag Is producto))
            Dim venta = CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura
            Dim fl = Assert.Single(venta.lst_FacturaLinea)
            Assert.Equal(2000, fl.producto_id)
            ' The line takes the product's price of 150.
            Assert.Equal(150D, fl.precio)
            ' El producto de los datos de db/ se vende: su rubro tiene cuenta contable.
            Dim avisos = ConPagos(Campo(frm, "btnGuardarVenta"), "EFECTIVO")
            Dim guardada As New factura
            Assert.True(guardada.Fill(venta.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
            ' A non-empty fe_cae additional field shows the sale got its authorization code.
            Assert.NotEmpty(guardada.getAdicional("fe_cae"))
            ' La venta siguiente muestra el número que sigue y se puede guardar.
            EsperarNumero(frm)
            Assert.StartsWith("0003-", guardada.nro_factura)
            ' Substring(5) skips "0003-". For example, "0003-00000041" gives 41, so the screen
            ' must show "00000042".
            Assert.Equal($"{CInt(guardada.nro_factura.Substring(5)) + 1:00000000}", Campo(Of TextBox)(frm, "txtNro").Text)
            ' After the save the screen is ready for another sale.
            Assert.True(Boton(frm, "btnGuardarVenta").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub LaPantallaMuestraElTotalLosAccesosYElBotonDePrueba()
        BaseDatos.AbrirSesion()
        Using frm = Pantalla()
            ' Sin los textos de muestra del diseño: el primer código se escribe en la caja vacía.
            Assert.Equal({"", ""}, {Campo(Of TextBox)(frm, "txtCodigo").Text, Campo(Of Label)(frm, "lblFacturaLineaDesc").Text})
            ' A product of 20 is entered, so the total label must read 20 in currency.
            Tipear(frm, ProductoConStock(20D, 5D).cod_bar)
            ' Lo que se ve: el botón de prueba es lo que hay bajo su centro, el total cabe en su columna con su letra
            ' y los accesos rápidos se pintan de su color sobre el panel.
            Dim prueba = Boton(frm, "btnGuardarVentaPrueba")
            ' GetChildAtPoint returns the child lying at the button's center, so any control
            ' covering the button there would be returned instead.
            Assert.Same(prueba, prueba.Parent.GetChildAtPoint(New Point(prueba.Left + prueba.Width \ 2, prueba.Top + prueba.Height \ 2)))
            Dim total As Label = Campo(frm, "lblTotal")
            Assert.Equal($"{20D:c}", total.Text)
            ' The label must lie inside its parent's client area and be at least as tall as its
            ' font needs. Its bounds are the failure message.
            Assert.True(total.Parent.ClientRectangle.Contains(total.Bounds) AndAlso total.Height >= total.PreferredHeight, total.Bounds.ToString)
            Dim flp As FlowLayoutPanel = Campo(frm, "flpProductos")
            Assert.NotEmpty(flp.Controls)
            ' Every tile must have a back color different from the panel's.
            Assert.All(flp.Controls.Cast(Of Control), Sub(c) Assert.NotEqual(flp.BackColor, c.BackColor))
        End Using
    End Sub

    <Fact>
    Public Sub LaVentaParaElLocalNumeraSuComandaYLaReimprime()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim prod = ProductoConStock(20D, 5D)
        ' Los botones LOCAL, ENVIO y RESERVA se muestran con el parámetro encendido; la prueba lo deja apagado.
        parametro.GetValor("USA TIPO DE COMANDA", "0", "")
        ' GetValor is called first with a default of "0". The row is then read with Single, which
        ' throws unless exactly one row exists for sucursal 0.
        Dim par = parametro.FillListWhere(Of parametro)(conn, "nombre = @p0 AND sucursal_id = 0", "USA TIPO DE COMANDA").Single
        par.valor = "1"
        par.Update(conn, Nothing)
        Try
            Using frm = Pantalla()
                Tipear(frm, prod.cod_bar)
                ' btnLocal marks the sale as a LOCAL comanda before it is saved.
                Boton(frm, "btnLocal").PerformClick()
                ConPagos(Boton(frm, "btnGuardarVenta"), "EFECTIVO")
                Dim ultima As factura = Llamar(Campo(frm, "Cls"), "getUltimaFactura")
                Assert.Equal("LOCAL", ultima.vTipoComandaAdic)
                ' The comanda number is "L " followed by eight digits.
                Assert.Matches("^L \d{8}$", ultima.ticket_proforma)

                ' Respondiendo is called without an answer function for the reprint.
                FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnReimprimirComanda").PerformClick())
                ' Last picks the most recently opened report viewer.
                Using vista = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
                    Assert.IsType(Of modReportes.rptComanda)(vista.ReportViewer1.Report)
                End Using
            End Using
        Finally
            ' Runs in Finally so the parameter goes back to "0" even when an assertion fails.
            par.valor = "0"
            par.Update(conn, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub LaVentaDesdeOtroDepositoDescuentaSuStock()
        BaseDatos.AbrirSesion()
        Dim prod = ProductoConStock(25D, 5D)
        ' Seven units in deposito 5001, besides the five in deposito 1.
        Call New producto_cantidad With {.producto_id = prod.id, .deposito_id = 5001, .cantidad = 7D}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Using frm = Pantalla()
            ' The deposit prompt offers deposito items, and the one with id 5001 is chosen.
            ConDialogos(Sub() Boton(frm, "btnDeposito").PerformClick(),
                        Sub(d)
                            Dim cbx = Campo(Of ComboBox)(d, "cbxDato")
                            cbx.SelectedItem = cbx.Items.Cast(Of deposito).Single(Function(x) x.id = 5001)
                            Campo(Of Button)(d, "btnAceptar").PerformClick()
                        End Sub)
            ' The screen names the chosen deposit in lblDeposito.
            Assert.Equal("SALON DE VENTAS", CType(Campo(frm, "lblDeposito"), Label).Text)
            Tipear(frm, prod.cod_bar)
            ConPagos(Boton(frm, "btnGuardarVenta"), "EFECTIVO")
        End Using
        ' 7 − 1 = 6 in the chosen deposit, while deposito 1 keeps its 5.
        Assert.Equal(6D, prod.v_ProductoCantidadSucursalDeposito(5001).cantidad)
        Assert.Equal(5D, prod.v_ProductoCantidadSucursalDeposito(1).cantidad)
    End Sub

    <Fact>
    Public Sub DescartarLaVentaLaRegistraYEmpiezaOtra()
        BaseDatos.AbrirSesion()
        Dim prod = ProductoConStock(10D, 5D)
        Using frm = Pantalla()
            Tipear(frm, prod.cod_bar)
            ' btnCancelar discards the sale, with its confirmations answered by Respondiendo.
            FacturaExistenciaTests.Respondiendo(Sub() Boton(frm, "btnCancelar").PerformClick())
            ' The new sale starts with no lines.
            Assert.Empty(CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura.lst_FacturaLinea)
            ' Reads the newest log row of category 'DESCARTAR FACTURA', which must record one
            ' product and a total of 10.00.
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("SELECT log FROM log WHERE Log_categoria = 'DESCARTAR FACTURA' ORDER BY id DESC LIMIT 1", ClsVariablesSesion.Instancia.getConn)
                Assert.EndsWith("Cant. Productos: 1 | Importe Total: 10.00", CStr(cmd.ExecuteScalar))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LasFacturasDelTurnoMuestranLaVentaGuardada()
        BaseDatos.AbrirSesion()
        Dim prod = ProductoConStock(10D, 5D)
        Using frm = Pantalla()
            Tipear(frm, prod.cod_bar)
            Dim venta = CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura
            ConPagos(Boton(frm, "btnGuardarVenta"), "EFECTIVO")
            ' btnVerFacturas opens FrmAdmFacturasVta without blocking, so the form is fetched from
            ' OpenForms afterwards.
            Menu(frm, "btnVerFacturas").PerformClick()
            Using lista = Application.OpenForms.OfType(Of FrmAdmFacturasVta).Last
                Dim dgv As DataGridView = Campo(lista, "dgvFacturas")
                Assert.Contains(dgv.Rows.Cast(Of DataGridViewRow), Function(r) CType(r.DataBoundItem, factura).id = venta.id)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LaPromocionElegidaBonificaLaVentaYSeQuita()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim prod = ProductoConStock(100D, 5D)
        Dim desc = "PROMO AGIL " & _azar.Next(1000000, 9999999)
        ' The promotion starts yesterday, so it is already in force today.
        Dim prom As New promocion With {.descripcion = desc, .fecha_inicio = Today.AddDays(-1)}
        prom.Insert(conn, Nothing)
        ' An IMPORTE line with a discount of 15.
        Dim lin As New promocion_linea With {.promocion_id = prom.id, .descripcion = desc, .tipo = "IMPORTE", .descuento = 15D}
        lin.Insert(conn, Nothing)
        Using frm = Pantalla()
            Tipear(frm, prod.cod_bar)
            ' The promotion dialog is searched by the unique description and accepted.
            ConDialogos(Sub() Boton(frm, "btnAgregarPromocion").PerformClick(),
                        Sub(dlg)
                            CType(Campo(dlg, "txtBuscar"), TextBox).Text = desc
                            CType(Campo(dlg, "btnAceptar"), Button).PerformClick()
                        End Sub)
            Dim cls As ClsVentaAgilProdCant = Campo(frm, "Cls")
            ' The bonus line is the one carrying lin.id, and it bonifies 15: 100 − 15 = 85.
            Assert.Equal(15D, cls.Factura.lst_FacturaLinea.Single(Function(l) l.promocion_linea_id = lin.id).bonificacion)
            Assert.Equal($"{85D:c}", CType(Campo(frm, "lblTotal"), Label).Text)

            Dim dgv As DataGridView = Campo(frm, "dgvLineas")
            ' The grid row is found through its bound LineaVenta, so the bonus line is the one
            ' selected.
            dgv.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, FrmVentaAgilProdCant.LineaVenta).Linea.promocion_linea_id = lin.id).Selected = True
            Menu(frm, "btnQuitarBonificacion").PerformClick()
            ' Removing the bonus brings the total back to 100.
            Assert.Equal($"{100D:c}", CType(Campo(frm, "lblTotal"), Label).Text)
        End Using
    End Sub

    ''' <summary>Corre la acción contestando los diálogos: la cantidad pedida con el valor dado, los demás con Sí.</summary>
    Private Shared Sub Contestando(valor As String, accion As Action)
        ' A Windows Forms timer raises Tick on the UI thread, and the modal loop of a dialog
        ' opened by accion keeps pumping messages, so ticks can answer that dialog every 200 ms.
        ' Disposing the timer at the end of Using stops the ticks.
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   ' ToList takes a snapshot, because answering a form closes it
                                   ' and changes OpenForms while the loop runs.
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       If TypeOf f Is modFunciones.FrmIngresar Then
                                           CType(Campo(f, "txtDato"), TextBox).Text = valor
                                           CType(Campo(f, "btnAceptar"), Button).PerformClick()
                                       Else
                                           ' Setting DialogResult on a modal form closes it with
                                           ' that result.
                                           f.DialogResult = DialogResult.Yes
                                       End If
                                   Next
                               End Sub
            t.Start()
            accion()
        End Using
    End Sub

    <Fact>
    Public Sub CambiarLaCantidadYQuitarParteDeLaLinea()
        BaseDatos.AbrirSesion()
        Dim prod = ProductoConStock(10D, 20D)
        Using frm = Pantalla()
            Tipear(frm, prod.cod_bar)
            Dim fl = Assert.Single(CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura.lst_FacturaLinea)
            Dim dgv As DataGridView = Campo(frm, "dgvLineas")
            dgv.Rows(0).Selected = True
            ' The quantity goes from 1 to 5.
            Contestando("5", Sub() Menu(frm, "btnModifCantLinea").PerformClick())
            Assert.Equal(5D, fl.cantidad)
            dgv.Rows(0).Selected = True
            ' Removing 2 of the 5 leaves 3, for a total of 3 × 10 = 30.
            Contestando("2", Sub() Menu(frm, "btnQuitarLinea").PerformClick())
            Assert.Equal(3D, fl.cantidad)
            Assert.Equal($"{30D:c}", CType(Campo(frm, "lblTotal"), Label).Text)
        End Using
    End Sub
    <Fact>
    Public Sub ElClienteBuscadoPorNombreQuedaEnLaVentaYSeModifica()
        BaseDatos.AbrirSesion()
        Dim nombre = "CLIENTE AGIL " & _azar.Next(1000000, 9999999)
        Dim cli As New cliente With {.nombre = nombre, .ApeyNom = nombre, .iva = "CONSUMIDOR FINAL"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Using frm = Pantalla()
            CType(Campo(frm, "txtCliente"), TextBox).Text = nombre
            ' The client is looked up by the exact random name, and the sale takes that client's
            ' id as entidad_id.
            CType(Campo(frm, "btnBuscarCliente"), Button).PerformClick()
            Assert.Equal(cli.id, CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura.entidad_id)
            Assert.Equal(nombre, CType(Campo(frm, "lblCliente"), Label).Text)

            ' El cliente se modifica desde la venta y la pantalla muestra el cambio.
            ConDialogos(Sub() Boton(frm, "btnModificarCliente").PerformClick(),
                        Sub(d)
                            ' Only the surname is set in the client dialog.
                            Campo(Of TextBox)(d, "txtApellido").Text = "MODIFICADO"
                            Campo(Of Button)(d, "btnAceptar").PerformClick()
                        End Sub)
            ' The label then shows the surname followed by the name.
            Assert.Equal("MODIFICADO " & nombre, CType(Campo(frm, "lblCliente"), Label).Text)
        End Using
    End Sub

    <Fact>
    Public Sub LaVentaDePruebaSeHaceOficialEnElPuntoDeVenta1()
        BaseDatos.AbrirSesion()
        Dim prod = ProductoConStock(30D, 4D)
        Using frm = Pantalla()
            Dim cls As ClsVentaAgilProdCant = Campo(frm, "Cls")
            Tipear(frm, prod.cod_bar)
            Dim venta = cls.Factura
            ' btnGuardarVentaPrueba saves a sale that is neither conciliated nor on a conciliated
            ' point of sale. Stock still goes from 4 to 3.
            ConPagos(Boton(frm, "btnGuardarVentaPrueba"), "EFECTIVO")
            Dim prueba As New factura
            Assert.True(prueba.Fill(venta.id, ClsVariablesSesion.Instancia.getConn))
            Assert.False(prueba.conciliado)
            Assert.False(prueba.Pto_vta.conciliado)
            Assert.Equal(3D, prod.v_ProductoCantidadSucursalDeposito(1).cantidad)

            Dim elegido = False
            Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Menu(frm, "btnImprimirUltFac").PerformClick(),
                Function(f)
                    ' Only FrmConciliarPrueba is driven; every other dialog is answered Yes.
                    If TypeOf f IsNot FrmConciliarPrueba Then Return DialogResult.Yes
                    ' elegido makes the point be chosen and accepted only once.
                    If elegido Then Return Nothing
                    elegido = True
                    ' Posted so the callback returns before Aceptar runs. If Aceptar does not
                    ' leave the dialog with OK, it is closed with Cancel.
                    f.BeginInvoke(New Action(Sub()
                                                 CType(Campo(f, "cbxPtoVta"), ComboBox).SelectedValue = 1
                                                 Boton(f, "btnAceptar").PerformClick()
                                                 If f.DialogResult <> DialogResult.OK Then f.DialogResult = DialogResult.Cancel
                                             End Sub))
                    Return Nothing
                End Function)
            Dim oficial As New factura
            ' The sale is reloaded by its id: the same factura must now be conciliated and
            ' numbered on point of sale 1.
            oficial.Fill(venta.id, ClsVariablesSesion.Instancia.getConn)
            Assert.True(oficial.conciliado, String.Join(" | ", avisos))
            Assert.StartsWith("0001-", oficial.nro_factura)
        End Using
    End Sub
    ''' <summary>Corre la acción y, mientras dura, contesta cada diálogo modal con la respuesta dada (que devuelve True si lo contestó) o, si no, con Sí.</summary>
    Private Shared Function Atendiendo(respuesta As Func(Of Form, Boolean), accion As Action) As List(Of String)
        Dim avisos As New List(Of String)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       ' When the form has no msgbox_text field, ?. yields Nothing
                                       ' and If falls back to the window's Text.
                                       avisos.Add(f.GetType.Name & ": " & If(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f), f.Text))
                                       ' The answer function returns True when it handled the form
                                       ' itself; any form it declines is closed with Yes.
                                       If Not respuesta(f) Then f.DialogResult = DialogResult.Yes
                                   Next
                               End Sub
            t.Start()
            accion()
        End Using
        Return avisos
    End Function

    Private Shared Function Ajustes() As Configuration.SettingsBase
        ' The settings class of the assembly holding the screen is reached by reflection through
        ' its Default property. Its indexer reads or writes a setting by name.
        Return GetType(FrmVentaAgilProdCant).Assembly.GetType("modVentas.My.MySettings").GetProperty("Default").GetValue(Nothing)
    End Function

    <Fact>
    Public Sub LaImpresoraDeComandasEsLaQueSeEligeEnElDialogo()
        BaseDatos.AbrirSesion()
        ' La elección se guarda en la configuración del usuario (user.config): la prueba la deja como estaba.
        Dim raiz = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        ' Lists every user.config under the folders of LocalApplicationData, leaving out NuGet's
        ' folder.
        Dim configs = Function() IO.Directory.GetDirectories(raiz).Where(Function(d) IO.Path.GetFileName(d) <> "NuGet").
                                     SelectMany(Function(d) IO.Directory.GetFiles(d, "user.config", IO.SearchOption.AllDirectories)).ToList
        ' Keeps the bytes of each existing file, so they can be written back unchanged.
        Dim antes = configs().ToDictionary(Function(f) f, Function(f) IO.File.ReadAllBytes(f))
        Dim previa = Ajustes()("ImpresoraComanda")
        ' A known value is set, so the Cancel case can be checked against it.
        Ajustes()("ImpresoraComanda") = "COMANDAS"
        Try
            ElegirImpresora()
        Finally
            Ajustes()("ImpresoraComanda") = previa
            ' Existing files get their old bytes back, and files that appeared during the test are
            ' deleted.
            For Each f In configs()
                If antes.ContainsKey(f) Then IO.File.WriteAllBytes(f, antes(f)) Else IO.File.Delete(f)
            Next
        End Try
    End Sub

    Private Shared Sub ElegirImpresora()
        Using frm = Pantalla()
            Dim configurar = Sub() Menu(frm, "btnConfigurarImpresoraComanda").PerformClick()
            Dim boton = Function(f As Form, texto As String) As Boolean
                            ' The printer dialog is recognized by its type name "DialogForm", and
                            ' the button with the given text is clicked on it.
                            If f.GetType.Name <> "DialogForm" Then Return False
                            f.Controls.OfType(Of Button).First(Function(b) b.Text = texto).PerformClick()
                            Return True
                        End Function
            ' Cancelling the dialog must keep "COMANDAS".
            Atendiendo(Function(f) boton(f, "Cancel"), configurar)
            Assert.Equal("COMANDAS", Ajustes()("ImpresoraComanda"))

            Dim elegida As String = Nothing
            Atendiendo(Function(f)
                           ' Before OK is pressed, the text of the first combo inside the dialog's
                           ' first child is read as the printer that will be chosen.
                           If f.GetType.Name = "DialogForm" Then elegida = f.Controls(0).Controls.OfType(Of ComboBox).First.Text
                           Return boton(f, "OK")
                       End Function, configurar)
            Assert.NotNull(elegida)
            ' The saved setting must equal the printer that was shown when OK was pressed.
            Assert.Equal(elegida, Ajustes()("ImpresoraComanda"))
        End Using
    End Sub

    <Fact>
    Public Sub ElConceptoDeVentaSeAgregaYLaVentaSeGuarda()
        BaseDatos.AbrirSesion()
        Using frm = Pantalla()
            Dim intentos = 0
            Dim avisos = Atendiendo(Function(f)
                                        If TypeOf f IsNot FrmServicios Then Return False
                                        intentos += 1
                                        ' After five passes over FrmServicios it is cancelled, so
                                        ' a search that finds nothing cannot keep the test
                                        ' waiting.
                                        If intentos > 5 Then f.DialogResult = DialogResult.Cancel : Return True
                                        CType(Campo(f, "txtBuscar"), ToolStripTextBox).Text = "SERVICIO TECNICO"
                                        ' Searches for "SERVICIO TECNICO" and accepts the
                                        ' selection.
                                        Clic(f, "btnBuscar")
                                        Clic(f, "btnAceptar")
                                        Return True
                                    End Function, Sub() Clic(frm, "btnAgregarConcepto"))
            Dim venta = CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura
            ' The concept line carries servicio 13003 at a price of 1000, and after saving it is
            ' the only line.
            Assert.Equal(1000D, Assert.Single(venta.lst_FacturaLinea, Function(l) l.servicio_id = 13003).precio)
            avisos.AddRange(ConPagos(Campo(frm, "btnGuardarVenta"), "EFECTIVO"))

            Dim guardada As New factura
            Assert.True(guardada.Fill(venta.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
            Assert.Equal(13003, Assert.Single(guardada.lst_FacturaLinea).servicio_id)
        End Using
    End Sub

    <Fact>
    Public Sub CambiarElPrecioDeLaLinea()
        BaseDatos.AbrirSesion()
        Dim prod = ProductoConStock(100D, 5D)
        Using frm = Pantalla()
            Tipear(frm, prod.cod_bar)
            CType(Campo(frm, "dgvLineas"), DataGridView).Rows(0).Selected = True
            ' The price prompt gets 80, which becomes both the line price and the total.
            Contestando("80", Sub() Menu(frm, "btnModificarImporte").PerformClick())
            Assert.Equal(80D, Assert.Single(CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura.lst_FacturaLinea).precio)
            Assert.Equal($"{80D:c}", CType(Campo(frm, "lblTotal"), Label).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ElCodigoDeBalanzaAgregaElPesoConEnter()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The barcode-scale parameter is switched on before the screen opens.
        parametro.GetValor("USA CODIGO BALANZA", "0", "")
        Dim par = parametro.FillListWhere(Of parametro)(conn, "nombre = @p0 AND sucursal_id = 0", "USA CODIGO BALANZA").Single
        par.valor = "1"
        par.Update(conn, Nothing)
        Dim prod = ProductoConStock(1000D, 10D)
        ' The product gets a five-digit random barcode, which fits the scale code.
        prod.cod_bar = CStr(_azar.Next(10000, 99999))
        prod.Update(conn, Nothing)
        ' "20" + five digits + "01250" + "0" makes 13 characters. Substring(0, 12) drops the last
        ' one, and GenerarValidacionCodigo, computed on the whole string, supplies the check
        ' digit.
        Dim codigo = "20" & prod.cod_bar & "01250" & "0"
        codigo = codigo.Substring(0, 12) & ClsVentaAgilProdCant.GenerarValidacionCodigo(codigo)
        Using frm = Pantalla()
            Dim txt As TextBox = Campo(frm, "txtCodigo")
            txt.Text = codigo
            Dim tecla = Sub(k As Keys) GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(txt, {New KeyEventArgs(k)})
            tecla(Keys.Enter)
            Dim fl = Assert.Single(CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura.lst_FacturaLinea)
            Assert.Equal(prod.id, fl.producto_id)
            ' The "01250" part is read as a quantity of 1.25.
            Assert.Equal(1.25D, fl.cantidad)
            ' The code box is cleared after the line is added.
            Assert.Equal("", txt.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ElNumeroSoloAceptaDigitos()
        BaseDatos.AbrirSesion()
        Using frm = Pantalla()
            Dim txt As TextBox = Campo(frm, "txtNro")
            ' Raises KeyPress by reflection and returns Handled: True means the character was
            ' rejected.
            Dim tecla = Function(c As Char)
                            Dim e As New KeyPressEventArgs(c)
                            GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(txt, {e})
                            Return e.Handled
                        End Function
            Assert.True(tecla("A"c))
            Assert.False(tecla("7"c))
            ' ChrW(8), backspace, must still be let through.
            Assert.False(tecla(ChrW(8)))
        End Using
    End Sub

    ''' <summary>Un plan de una cuota de la cuenta corriente (forma de pago 2) con 10 % de interés y su cuenta de intereses.</summary>
    Friend Shared Function PlanCtaCteConIntereses(conn As MySql.Data.MySqlClient.MySqlConnection) As planes_financiacion
        Dim cta As New cuenta With {.descripcion = "INTERESES PLANES", .moneda_id = 1}
        cta.Insert(conn, Nothing)
        ' One instalment on forma de pago 2 at 10 %, with interest going to the new account.
        Dim plan As New planes_financiacion With {.empresa_id = 1, .cuota = 1, .forma_pago_id = 2, .interes = 10, .cuenta_interes_id = cta.id}
        plan.Insert(conn, Nothing)
        ' Set to Nothing here and again after the plan is deleted, so the shared plan list is not
        ' left as it was before either change.
        ClsEnumerados.Instancia.lst_PlanesFinanciacion = Nothing
        Return plan
    End Function

    ''' <summary>En cuenta corriente con un plan del 10 %: el cliente debe el precio más el recargo, que la línea lleva como interés, y no hay cambio.</summary>
    <Fact>
    Public Sub LaVentaEnCuentaCorrienteConPlanNoDaElRecargoDeCambio()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim prod = ProductoConStock(150D, 5D)
        Dim plan = PlanCtaCteConIntereses(conn)
        Dim nombre = "CLIENTE CUENTA " & _azar.Next(1000000, 9999999)
        ' A credit limit of 1000 covers the 165 owed.
        Dim cli As New cliente With {.nombre = nombre, .ApeyNom = nombre, .iva = "CONSUMIDOR FINAL", .cupo = 1000D}
        cli.Insert(conn, Nothing)
        Try
            Using frm = Pantalla()
                CType(Campo(frm, "txtCliente"), TextBox).Text = nombre
                Boton(frm, "btnBuscarCliente").PerformClick()
                Tipear(frm, prod.cod_bar)
                Dim venta = CType(Campo(frm, "Cls"), ClsVentaAgilProdCant).Factura
                Dim avisos = ConPagos(Boton(frm, "btnGuardarVenta"), "CUENTA CORRIENTE (CTA CTE)")
                Dim guardada As New factura
                Assert.True(guardada.Fill(venta.id, conn), String.Join(" | ", avisos))
                ' 150 × 10 % = 15 of interest on the line.
                Assert.Equal(15D, guardada.lst_FacturaLinea.Single.interes)
                ' The payment and the total are both 150 + 15 = 165, so no change is recorded.
                Assert.Equal({165D, 165D}, {Assert.Single(guardada.lst_Pago).v_total, guardada.v_TotalFactura})
            End Using
        Finally
            plan.Delete(conn, Nothing)
            ClsEnumerados.Instancia.lst_PlanesFinanciacion = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub LaVentaFiscalEsperaUnLoteAbiertoYSeImprimeEnLaFiscal()
        ' Set before the session opens, pointing at a new folder under the temp path for each run.
        Environment.SetEnvironmentVariable("FISCALPRINTERLIB_DIR", IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N")))
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim pv As New pto_vta With {.sucursal_id = 1, .nro = _azar.Next(100, 9999), .descripcion = "FISCAL AGIL", .conciliado = True, .fiscal = True, .orden = 99}
        pv.Insert(conn, Nothing)
        Dim fis As New fiscal With {.marca = "HASAR", .pto_vta_id = pv.id, .nombre = "HASAR P-330"}
        fis.Insert(conn, Nothing)
        ' Cleared after the insert, because the combo in Pantalla must offer pv for SelectedValue
        ' to pick it.
        ClsEnumerados.Instancia.lstPtoVtaSucursal = Nothing
        Dim prod = ProductoConStock(60D, 5D)
        Using frm = Pantalla()
            Dim nro As TextBox = Campo(frm, "txtNro")
            Dim cbx As ComboBox = Campo(frm, "cbxPtoVta")
            cbx.SelectedValue = pv.id
            ' Waits up to 200 passes, about four seconds, for the fiscal point's number.
            For i = 1 To 200
                Application.DoEvents()
                If nro.Text <> "…" Then Exit For
                Threading.Thread.Sleep(20)
            Next
            Tipear(frm, prod.cod_bar)
            Dim cls As ClsVentaAgilProdCant = Campo(frm, "Cls")
            Dim guardar = Function() ConPagos(Boton(frm, "btnGuardarVenta"), "EFECTIVO=100")
            ' Without an open lot the save is refused with that message, and the stock stays at 5.
            Assert.Contains(guardar(), Function(a) a.Contains("Los lotes fiscales estan deshabilitados"))
            Assert.Equal(5D, prod.v_ProductoCantidadSucursalDeposito(1).cantidad)

            ' El lote se abre como lo abre la factura de cliente: se guarda y se suma a los abiertos de la fiscal.
            Dim lote As New fiscal_lote With {.fiscal_id = fis.id, .nro_lote = 1, .usuario_id = 1, .fecha_apertura = ClsMain.FechaHora}
            lote.Insert(conn, Nothing)
            ' The lot is added to the open lots held in memory by the selected point's fiscal
            ' object as well as being saved to the database.
            CType(cbx.SelectedItem, pto_vta).PtoVtaFiscal.LotesAbiertos.Add(lote)
            Dim avisos = guardar()
            Dim venta As factura = Llamar(cls, "getUltimaFactura")
            Assert.True(venta.pto_vta_id = pv.id, String.Join(" | ", avisos))
            ' The first sale on the new point gets number 00000001, as the fiscal class also
            ' reports.
            Assert.Equal(pv.vNro & "-00000001", venta.nro_factura)
            Assert.Equal(1, New modFiscal.ClsFiscal().getUltimoNroFactura(venta))
            Assert.Equal(lote.id, venta.FiscalLoteLinea.fiscal_lote_id)
            Assert.Single(venta.lst_FacturaLinea)
            ' The fiscal sale does take the unit from stock: 5 − 1 = 4.
            Assert.Equal(4D, prod.v_ProductoCantidadSucursalDeposito(1).cantidad)
        End Using
    End Sub

    <Fact>
    Public Sub ElNumeroDeArcaQueLlegaTardeNoPisaElDelPuntoElegidoDespues()
        BaseDatos.AbrirSesion()
        ' A new non-fiscal point whose number does not come from ARCA.
        Dim pv As New pto_vta With {.sucursal_id = 1, .nro = _azar.Next(100, 9999), .descripcion = "SIN ARCA", .conciliado = True, .orden = 98}
        pv.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ClsEnumerados.Instancia.lstPtoVtaSucursal = Nothing
        Using frm = Pantalla()
            Dim cbx As ComboBox = Campo(frm, "cbxPtoVta")
            Dim nro As TextBox = Campo(frm, "txtNro")
            ' Una venta en el 0003, que numera ARCA, para que su número no sea el primero como el del punto nuevo.
            cbx.SelectedValue = 7000
            EsperarNumero(frm)
            Tipear(frm, ProductoConStock(20D, 5D).cod_bar)
            ' A sale on 0003 first, so that point's next number is not the first one like the new
            ' point's.
            ConPagos(Boton(frm, "btnGuardarVenta"), "EFECTIVO")
            cbx.SelectedValue = pv.id
            ' The new point's number is read right after switching to it, for comparison later.
            Dim nroPv = nro.Text
            ' Se elige el 0003 y, sin esperar a ARCA, otra vez el punto nuevo.
            cbx.SelectedValue = 7000
            ' Switching back without waiting leaves the 0003 lookup running in the background.
            cbx.SelectedValue = pv.id
            ' Pumps messages for about three seconds, long enough for a late 0003 result to
            ' arrive.
            For i = 1 To 150
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Next
            ' The new point must still show its own number.
            Assert.Equal(nroPv, nro.Text)
        End Using
    End Sub
End Class
