Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La lista de facturas de un cliente: la búsqueda y el detalle de la factura elegida.</summary>
<Collection("BaseDatos")>
Public Class FrmAdmFacturasVtaTests
    ''' <summary>
    ''' Invoices a new sale and opens that customer's invoice list. The invoice grid must show
    ''' exactly that invoice, and the detail grid one line.
    ''' </summary>
    <Fact>
    Public Sub LaListaDelClienteMuestraSuFacturaYSusLineas()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim cli As New cliente
        ' Loading the customer through the invoice's entity id makes the list open on the same
        ' customer the sale was invoiced to.
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Using frm As New FrmAdmFacturasVta(cli)
            frm.Show()
            ' Passing True to Find searches nested containers too; First throws if no grid has
            ' that name, which fails the test early.
            Dim facturas = CType(frm.Controls.Find("dgvFacturas", True).First, DataGridView)
            Dim lineas = CType(frm.Controls.Find("dgvFacturaLineas", True).First, DataGridView)
            ' Single throws unless the list has exactly one row, so this also checks that nothing
            ' else is listed for this customer.
            Assert.Equal(fac.id, CType(facturas.Rows.Cast(Of DataGridViewRow).Single.DataBoundItem, factura).id)
            Assert.Equal(1, lineas.Rows.Count)
        End Using
    End Sub
End Class

''' <summary>Anular desde la lista: el usuario confirma y escribe el motivo; la factura queda anulada y el stock vuelve.</summary>
<Collection("BaseDatos")>
Public Class FrmAdmFacturasVtaAnularTests
    <Fact>
    Public Sub AnularLaFacturaElegidaReponeElStock()
        ' NuevaVenta receives prod and returns it filled, since prod.id is read afterwards to
        ' check the stock.
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        ' The answering timer must already be running when the click happens, because the
        ' confirmation and reason dialogs are modal and block Clic until answered. Both are
        ' disposed at End Using.
        Using frm As New FrmAdmFacturasVta(cli), responder = DialogosFacturas.ResponderTodo()
            frm.Show()
            ' The first click asks for confirmation and a reason. ResponderTodo answers Yes, types
            ' "PRUEBA" and accepts.
            Clic(frm, "btnAnularFactura")
            ' Anulada, el menú ya no ofrece anularla: el stock no vuelve dos veces.
            Clic(frm, "btnAnularFactura")
        End Using
        ' The invoice is reloaded from the database so the check sees what was saved, not the
        ' object the sale returned.
        Dim anulada As New factura
        anulada.FillByfactura(fac.id, ClsVariablesSesion.Instancia.getConn)
        ' A positive anulado marks the invoice as annulled.
        Assert.True(anulada.anulado > 0)
        ' A stock of 10 means the sold units went back exactly once; a second return would leave
        ' more than 10.
        Assert.Equal(10D, ClsFacturaVtaTests.Existencia(prod.id))
    End Sub
End Class

''' <summary>Los ítems del menú de la lista: imprimir, enviar por mail, enviar a la fiscal y modificar la factura elegida.</summary>
<Collection("BaseDatos")>
Public Class FrmAdmFacturasVtaMenuTests
    ''' <summary>
    ''' Opens and shows the list for the invoice's customer. The caller owns the form and disposes
    ''' it with Using.
    ''' </summary>
    Private Shared Function ListaDe(fac As factura) As FrmAdmFacturasVta
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Dim frm As New FrmAdmFacturasVta(cli)
        frm.Show()
        Return frm
    End Function

    ''' <summary>
    ''' Reads a fresh copy of the invoice by id, so assertions see the saved values after each menu
    ''' action.
    ''' </summary>
    Private Shared Function Guardada(fac As factura) As factura
        Dim g As New factura
        g.Fill(fac.id, ClsVariablesSesion.Instancia.getConn)
        Return g
    End Function

    ''' <summary>
    ''' Each row gives a click handler, a title the printed report must contain, and a value it must
    ''' contain. 242.00 is the sale total of two units at 121. The remito row checks the product
    ''' description instead, because that report prints no prices.
    ''' </summary>
    <Theory>
    <InlineData("btnImprimirFactura_Click", "REIMPRESIÓN", "242.00")>
    <InlineData("btnFacImprimirCopia_Click", "COPIA", "242.00")>
    <InlineData("btnImprimirSinGarantia_Click", "COMPROBANTE DE PRUEBA", "242.00")>
    <InlineData("btnComanda_Click", "COMANDA DE PRUEBA", "242.00")>
    <InlineData("btnImprimirSinPrecios_Click", "REMITO", "PRUEBA VENTA")>
    Public Sub ImprimirMuestraElComprobanteDeLaFactura(handler As String, titulo As String, dato As String)
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Using frm = ListaDe(fac)
            Clic(frm, handler)
        End Using
        ' The print handler leaves a report viewer open. Last takes the newest one, and Using
        ' closes it so a later Last does not find it again.
        Using rep = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
            ' Renders the report to PDF bytes, reads every page's text with PdfPig and joins the
            ' pages with line feeds, so each Contains check covers the whole document.
            Dim texto = String.Join(vbLf, UglyToad.PdfPig.PdfDocument.Open(modReportes.ClsReportes.DocumentoToPDFBytes(rep.ReportViewer1.Report, "", False)).GetPages().Select(Function(p) p.Text))
            Assert.Contains(titulo, texto)
            Assert.Contains(fac.nro_factura, texto)
            Assert.Contains(dato, texto)
            ' Only the priceless remito must not show the 242.00 total.
            If handler = "btnImprimirSinPrecios_Click" Then Assert.DoesNotContain("242.00", texto)
        End Using
    End Sub

    <Fact>
    Public Sub EnviarPorMailDejaElMailConElComprobanteParaElCliente()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        ' A random address means the filter over the shared pickup folder matches only the mails
        ' written by this run.
        Dim dir = Guid.NewGuid.ToString("N").Substring(0, 10) & "@cliente.local"
        Dim m As New mail With {.entidad_id = fac.entidad_id, .mail = dir}
        ' Saving the address as the customer's mail lets the send dialog propose it.
        m.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim carpeta = parametro.GetValor("MAIL CARPETA RECOGIDA", "", "")
        ' CreateDirectory does nothing if the folder exists, and it keeps GetFiles from throwing
        ' when it does not.
        IO.Directory.CreateDirectory(carpeta)
        ' A lambda, so each call re-reads the folder and counts the mails sent up to that point.
        Dim mails = Function() IO.Directory.GetFiles(carpeta).Select(Function(x) IO.File.ReadAllText(x)).Where(Function(x) x.Contains(dir)).ToList
        ' Sin destino no se envía nada; con el mail del cliente que propone, sí.
        For Each destino In {"", Nothing}
            ' The responder fills the first form that has a text box and is not an FrmIngresar. An
            ' empty string clears the proposed address, while Nothing keeps it, and then OK is
            ' set. Every other dialog returns False and so gets Yes from Contestar.
            Using frm = ListaDe(fac), t = DialogosFacturas.Contestar(Function(f)
                                                                         Dim txt = f.Controls.OfType(Of TextBox).FirstOrDefault
                                                                         If txt Is Nothing OrElse TypeOf f Is modFunciones.FrmIngresar Then Return False
                                                                         If destino IsNot Nothing Then txt.Text = destino
                                                                         f.DialogResult = DialogResult.OK
                                                                         Return True
                                                                     End Function)
                Clic(frm, "btnEnviarMailFactura_Click")
            End Using
            ' With "" no mail is written (0). With Nothing the proposed address is used (1).
            Assert.Equal(If(destino Is Nothing, 1, 0), mails().Count)
        Next
        ' Single also proves the blank pass wrote nothing later. The one mail carries a PDF part.
        Assert.Contains("application/pdf", mails().Single)
    End Sub

    <Fact>
    Public Sub EnviarALaFiscalPideUnLoteAbiertoEImprimeLaFacturaEnLaImpresora()
        ' Points FISCALPRINTERLIB_DIR at a new, unique path under the temp folder, so this run
        ' does not share that directory with another.
        Environment.SetEnvironmentVariable("FISCALPRINTERLIB_DIR", IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N")))
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        ' The number is random in 100..9998, because Next excludes its upper bound, so the point
        ' of sale is unlikely to clash with an earlier run's. It is marked fiscal.
        Dim pv As New pto_vta With {.sucursal_id = 1, .nro = New Random().Next(100, 9999), .descripcion = "FISCAL HASAR", .conciliado = True, .fiscal = True}
        pv.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' A fiscal device is tied to the new point of sale, and the sale is assigned to that point
        ' before it is invoiced.
        Dim fis As New fiscal With {.marca = "HASAR", .pto_vta_id = pv.id, .nombre = "HASAR P-330"}
        fis.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        venta.pto_vta_id = pv.id
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        ' Sin lote abierto no se envía: avisa y no deja la transacción abierta.
        Dim avisos As New List(Of String)
        Using frm = ListaDe(fac), t = DialogosFacturas.Contestar(Function(f)
                                                                     ' Records each dialog's message from its instance
                                                                     ' field msgbox_text through reflection; the
                                                                     ' null-conditional gives Nothing on forms without
                                                                     ' it. Returning False lets Contestar answer Yes.
                                                                     avisos.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)))
                                                                     Return False
                                                                 End Function)
            Clic(frm, "btnEnviarFiscal_Click")
        End Using
        Assert.Contains("Los lotes fiscales estan deshabilitados", avisos)
        ' No active transaction may remain after the refused send.
        Assert.Null(ClsVariablesSesion.Instancia.getTrnActiva)
        ' Zero means the device printed no invoice number while no lot was open.
        Assert.Equal(0, New modFiscal.ClsFiscal().getUltimoNroFactura(Guardada(fac)))
        ' El lote abierto que sigue al último cierre Z: la factura se asocia a él.
        Dim lote As New fiscal_lote With {.fiscal_id = fis.id, .nro_lote = 1, .usuario_id = 1, .fecha_apertura = ClsMain.FechaHora}
        lote.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' With no responder, Contestar answers every modal dialog with Yes.
        Using frm = ListaDe(fac), t = DialogosFacturas.Contestar()
            Clic(frm, "btnEnviarFiscal_Click")
        End Using
        ' After the lot is opened the same click prints, and the device's last number goes from 0
        ' to 1.
        Assert.Equal(1, New modFiscal.ClsFiscal().getUltimoNroFactura(Guardada(fac)))
        ' The invoice's lot line now points at the lot just opened.
        Assert.Equal(lote.id, Guardada(fac).FiscalLoteLinea.fiscal_lote_id)
        ' La línea de lote que la factura ya tenía al guardarse se cambia por la nueva: no queda una segunda.
        Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of fiscal_lote_linea)(Nothing, "factura_id", fac.id))
    End Sub

    ''' <summary>
    ''' Creates two invoices. It first enters the other invoice's number, which must be refused and
    ''' leave the number unchanged. It then enters a random free one, "0001-" plus eight digits from
    ''' 10000000..99999999, which must be saved.
    ''' </summary>
    <Fact>
    Public Sub ModificarNroRechazaUnoUsadoYGuardaUnoLibre()
        Dim prod As producto = Nothing
        Dim otra = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim libre = "0001-" & New Random().Next(10000000, 99999999)
        For Each nro In {otra.nro_factura, libre}
            ' Ingresar types the number into the input dialog; any other dialog, such as a
            ' warning, gets Yes.
            Using frm = ListaDe(fac), t = DialogosFacturas.Contestar(Function(f) Ingresar(f, nro))
                Clic(frm, "btnModificarNro_Click")
            End Using
            ' For example, when the used number is entered the saved number stays fac.nro_factura.
            ' When the free one is entered it becomes that number.
            Assert.Equal(If(nro = libre, libre, fac.nro_factura), Guardada(fac).nro_factura)
        Next
    End Sub

    <Fact>
    Public Sub ModificarObservacionVencimientoVendedorYLegajoLosGuarda()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        ' La factura es del último vendedor; el cambio elige el primero de la lista. Sin vencimiento, como la guarda la venta ágil.
        Dim vendedores = ClsEnumerados.Instancia.lstVendedor
        ' Parameterised SQL changes the saved row directly, setting the seller to the last one in
        ' the list and clearing the due date.
        Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE factura SET usuario_id = @v, vencimiento = NULL WHERE id = @id", ClsVariablesSesion.Instancia.getConn)
            cmd.Parameters.AddWithValue("@v", vendedores.Last.id)
            cmd.Parameters.AddWithValue("@id", fac.id)
            cmd.ExecuteNonQuery()
        End Using
        ' Thirty days from today. It is passed as a short-date string, and Ingresar turns it back
        ' into a date with IsDate/CDate under the same culture.
        Dim vto = ClsMain.FechaHoy.AddDays(30)
        ' Una observación larga, que se pide imprimir (Sí): el registro del cambio la lleva entera.
        Dim obs = "NO SE ENTREGA: " & String.Join(" ", Enumerable.Repeat("RETIRA EN EL DEPOSITO.", 12))
        ' Modificar Legajo está en el menú "Dist. Curuzú", que sólo ve el proyecto DIST_BELVITIX.
        FacturaExistenciaGuardarTests.CambiarParametro("PROYECTO", "DIST_BELVITIX")
        ' Each entry is "handler|value", split at the bar. The seller entry has an empty value, so
        ' Ingresar blanks the text and selects index 0 of the list, which is vendedores(0).
        For Each p In {"btnModificarObservacion_Click|" & obs, "btnModificarVencimiento_Click|" & vto.ToString("d"),
                       "btnFacModificarVendedor_Click|", "btnCzModificarLegajo_Click|L-77"}
            Dim h = p.Split("|"c)
            Using frm = ListaDe(fac), t = DialogosFacturas.Contestar(Function(f) Ingresar(f, h(1)))
                Clic(frm, h(0))
            End Using
        Next
        ' Restores the project parameter before the checks, so later tests see the standard menus.
        FacturaExistenciaGuardarTests.CambiarParametro("PROYECTO", "ESTANDAR")
        Dim g = Guardada(fac)
        Assert.Equal(obs, g.observacion)
        ' The print question is not an FrmIngresar, so Contestar answers it with Yes, and that
        ' answer sets this flag.
        Assert.True(g.vAdicImprimirObservaciones)
        Assert.Equal(vto, g.vencimiento)
        ' Guards the seller check: if the first and last sellers were the same, an unchanged
        ' seller would also pass.
        Assert.NotEqual(vendedores.Last.id, vendedores(0).id)
        Assert.Equal(vendedores(0).id, g.usuario_id)
        ' The file number entered as L-77 is stored in ticket_proforma.
        Assert.Equal("L-77", g.ticket_proforma)
    End Sub

    <Fact>
    Public Sub ModificarFormaDePagoAbreLosPagosDeLaFactura()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        ' -1 remains if the payments form never opens, so the final check fails in that case too.
        Dim filas = -1
        Using frm = ListaDe(fac), t = DialogosFacturas.Contestar(Function(f)
                                                                     If TypeOf f IsNot modTesoreria.FrmPagos Then Return False
                                                                     ' Counts the rows of the form's first grid, then
                                                                     ' cancels so nothing is changed.
                                                                     filas = f.Controls.OfType(Of DataGridView).First.Rows.Count
                                                                     f.DialogResult = DialogResult.Cancel
                                                                     Return True
                                                                 End Function)
            Clic(frm, "btnModifFormaPago_Click")
        End Using
        ' One row: the sale's single payment.
        Assert.Equal(1, filas)
    End Sub

    ''' <summary>
    ''' Each handler must open a modal screen of the named type for the invoice's customer.
    ''' </summary>
    <Theory>
    <InlineData("btnPreNotaDeCreditoPorDevolucion_Click", "FrmPreNotaCD")>
    <InlineData("btnFacNotaDebito_Click", "FrmNotaCD")>
    <InlineData("btnDevolverChequeRechazado_Click", "FrmNotaCD")>
    Public Sub LosComprobantesNuevosAbrenSuPantallaParaElCliente(handler As String, pantalla As String)
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim abierta = ""
        Using frm = ListaDe(fac), t = DialogosFacturas.Contestar(Function(f)
                                                                     ' Records the type name and caption of the first
                                                                     ' modal form seen, then cancels it.
                                                                     abierta = f.GetType.Name & " " & f.Text
                                                                     f.DialogResult = DialogResult.Cancel
                                                                     Return True
                                                                 End Function)
            Clic(frm, handler)
        End Using
        ' Appending a space makes the type name match whole; for example, "FrmNotaCD " does not
        ' match "FrmPreNotaCD …".
        Assert.StartsWith(pantalla & " ", abierta)
        ' The caption must carry the customer's name.
        If pantalla <> "FrmFacturaExistencia" Then Assert.Contains("CLIENTE PRUEBA", abierta)
    End Sub

    <Fact>
    Public Sub VerVencimientosMuestraLosLotesDeLosProductos()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        ' A lot of 5 units in deposit 1, expiring two months from today, for the product just
        ' sold.
        Dim lote As New producto_lote With {.producto_id = prod.id, .deposito_id = 1, .nro_lote = 7, .cantidad = 5D, .vencimiento = ClsMain.FechaHoy.AddMonths(2)}
        lote.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim filas = -1
        Using frm = ListaDe(fac), t = DialogosFacturas.Contestar(Function(f)
                                                                     If TypeOf f IsNot modFunciones.FrmGrillaConBuscador Then Return False
                                                                     ' Controles is needed because the grid sits inside a
                                                                     ' nested container, and f.Controls lists only direct
                                                                     ' children.
                                                                     filas = Controles(f).OfType(Of DataGridView).First.Rows.Count
                                                                     f.DialogResult = DialogResult.Cancel
                                                                     Return True
                                                                 End Function)
            Clic(frm, "btnVerVencimientos_Click")
        End Using
        ' One row: the single lot created above.
        Assert.Equal(1, filas)
    End Sub

    <Fact>
    Public Sub ConvertirAFacturaElectronicaLaNumeraEnElPuntoElectronico()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        ' A new non-fiscal point of sale with a random number in 100..9998, so the invoice starts
        ' outside electronic invoicing.
        Dim pv As New pto_vta With {.sucursal_id = 1, .nro = New Random().Next(100, 9999), .descripcion = "MANUAL", .conciliado = True}
        pv.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        venta.pto_vta_id = pv.id
        ' The invoice number is the point's vNro followed by "-00000001".
        venta.nro_factura = pv.vNro & "-00000001"
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        ' Ingresar with "" leaves any text empty and picks the first item of each list before
        ' accepting.
        Using frm = ListaDe(fac), t = DialogosFacturas.Contestar(Function(f) Ingresar(f, ""))
            Clic(frm, "btnConvertirAFacturaElect_Click")
        End Using
        Dim g = Guardada(fac)
        ' After conversion the invoice belongs to an electronic point of sale, carries that
        ' point's prefix and has an fe_cae extra value.
        Assert.True(g.Pto_vta.v_FEWebService)
        Assert.StartsWith(g.Pto_vta.vNro & "-", g.nro_factura)
        Assert.NotEmpty(g.getAdicional("fe_cae"))
    End Sub

    ''' <summary>Ante un producto con precio actual cero, la "Opción 1" sigue con la línea siguiente, que toma su precio actual.</summary>
    <Fact>
    Public Sub ActualizarPreciosSigueConLaLineaSiguienteTrasUnPrecioCero()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        ' This product's current price of 150 differs from the 100 it is invoiced at, so an
        ' updated price can be told apart from the original.
        Dim otro As New producto With {.descripcion = "PRUEBA PRECIO NUEVO", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12), .precio_vta = 150D}
        otro.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' Puts 10 units of the new product in deposit 1, the deposit its invoice line uses.
        producto_cantidad.ActualizarStkCantidad(ClsVariablesSesion.Instancia.getConn, Nothing, otro.id, 10D, 1)
        ' Una factura de prueba, sin IVA, en cuenta corriente.
        venta.conciliado = False
        venta.lst_FacturaLinea(0).iva = 0D
        venta.lst_FacturaLinea.Add(New factura_linea With {.producto_id = otro.id, .descripcion = otro.descripcion, .cantidad = 1D, .precio = 100D, .deposito_id = 1})
        venta.lst_Pago(0).forma_pago_id = 3000
        ' 342 is the first line's 242 plus the second line's 1 × 100.
        venta.lst_Pago(0).importe = 342D
        venta.lst_Pago(0).PagoCtaCte = New pago_ctacte With {.cuotas = 1, .vencimiento = ClsMain.FechaHoy}
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        Using frm = ListaDe(fac), t = DialogosFacturas.Contestar()
            Clic(frm, "btnActualizarPrecios_Click")
        End Using
        ' The second line now has 150, the product's current price.
        Assert.Equal(150D, Guardada(fac).lst_FacturaLinea.Single(Function(l) l.producto_id = otro.id).precio)
    End Sub

    ''' <summary>
    ''' Flattens the tree depth-first: each child is followed by all of its descendants, found by
    ''' recursion.
    ''' </summary>
    Private Shared Function Controles(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Controles(x)))
    End Function

    ''' <summary>Completa el dato de FrmIngresar (texto, fecha o el primer elemento de la lista) y acepta.</summary>
    Friend Shared Function Ingresar(f As Form, dato As String) As Boolean
        ' Only FrmIngresar is filled; returning False leaves any other dialog to the caller's
        ' default answer.
        If TypeOf f IsNot modFunciones.FrmIngresar Then Return False
        For Each c As Control In f.Controls
            If TypeOf c Is TextBox Then c.Text = dato
            ' The date picker is set only when the value parses as a date; an empty value leaves
            ' it unchanged.
            If TypeOf c Is DateTimePicker AndAlso IsDate(dato) Then CType(c, DateTimePicker).Value = CDate(dato)
            If TypeOf c Is ComboBox AndAlso CType(c, ComboBox).Items.Count > 0 Then CType(c, ComboBox).SelectedIndex = 0
        Next
        ' First throws if the dialog has no "Aceptar" button. The click accepts and closes the
        ' dialog.
        f.Controls.OfType(Of Button).First(Function(b) b.Text = "Aceptar").PerformClick()
        Return True
    End Function
End Class

''' <summary>
''' The timers here tick on the UI thread while a modal dialog's message loop runs, which lets a
''' test answer dialogs that would otherwise block its click. Setting DialogResult on a modal form
''' closes it.
''' </summary>
Friend Module DialogosFacturas
    ''' <summary>El diálogo que responder devuelve True queda contestado por él; los demás, con Sí.</summary>
    Function Contestar(Optional responder As Func(Of Form, Boolean) = Nothing) As Timer
        ' A 200 ms interval. The timer is returned so the caller disposes it with Using, which
        ' stops the answering.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               ' ToList takes a snapshot first, because closing forms changes
                               ' OpenForms while it is being enumerated.
                               For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                   ' With no responder, every modal dialog is answered with Yes.
                                   If responder Is Nothing OrElse Not responder(f) Then f.DialogResult = DialogResult.Yes
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>Contesta cada diálogo como lo haría el usuario: sí a la pregunta, un texto, el primer elemento de la lista y Aceptar.</summary>
    Function ResponderTodo() As Timer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                   Dim aceptar = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Aceptar")
                                   ' A form without an "Aceptar" button is treated as a question
                                   ' and answered with Yes; Continue For skips the filling.
                                   If aceptar Is Nothing Then f.DialogResult = DialogResult.Yes : Continue For
                                   ' Every text box gets "PRUEBA" and every non-empty list its
                                   ' first item before Aceptar is clicked.
                                   For Each x In f.Controls.OfType(Of TextBox) : x.Text = "PRUEBA" : Next
                                   For Each c In f.Controls.OfType(Of ComboBox).Where(Function(x) x.Items.Count > 0) : c.SelectedIndex = 0 : Next
                                   aceptar.PerformClick()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function
End Module
