Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>
''' La lista de prefacturas pendientes, abierta desde el menú de la ventana principal, y lo que su menú contextual hace con
''' la elegida: modificarla, facturarla (también a otro cliente y con la garantía aparte), anularla e imprimirla.
''' </summary>
<Collection("BaseDatos")>
Public Class FrmAdmPrefacturasTests
    ''' <summary>
    ''' Includes both public and non-public instance members, so msgbox_text is found whatever its
    ''' visibility.
    ''' </summary>
    Private Const Flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance

    ''' <summary>Una prefactura de hoy de dos unidades a 121 para un cliente nuevo, pagada con la forma de pago dada.</summary>
    Private Shared Function PrefacturaGuardada(ByRef prod As producto, Optional forma_pago_id As Integer = 1) As ClsFacturaVta
        ' The sale is two units at 121, 242 in all, wrapped as the sale object of a new
        ' prefactura.
        Dim pre As New ClsFacturaVta With {.Factura = ClsFacturaVtaTests.NuevaVenta(prod)}
        pre.Factura.lst_Pago.Single.forma_pago_id = forma_pago_id
        ' With form of payment 2, the payment's current-account detail is given one installment.
        If forma_pago_id = 2 Then pre.Factura.lst_Pago.Single.PagoCtaCte.cuotas = 1
        ' El rubro del producto con la cuenta contable que pide la factura.
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' Each call creates a new account and category and moves the product to that category, so
        ' invoicing finds an account for it.
        Dim c As New cuenta With {.descripcion = "VENTAS PREFACTURA", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO PREFACTURA", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        prod.rubro_id = r.id
        prod.Update(conn, Nothing)
        With pre.Prefactura
            .entidad_id = pre.Factura.entidad_id
            .sucursal_id = 1
            .usuario_id = 1
            .usuario_registra_id = 1
            ' For example, if ReturnLastNro gives 42, the number is "0001-00000042".
            .nro_prefactura = "0001-" & pre.Prefactura.ReturnLastNro().ToString("00000000")
            .fecha = ClsMain.FechaHoy
            .tipo_factura = "VENTA"
        End With
        ' The transaction must be open before persisting and is committed after, so the prefactura
        ' is saved and visible to the list.
        pre.IniciarTrn()
        pre.PersistirPrefactura()
        pre.gettrn.Commit()
        Return pre
    End Function

    ''' <summary>
    ''' Contesta sólo el diálogo de arriba, desde la segunda vuelta en que lo ve (ya cargado): guarda la pantalla de venta
    ''' (una vez por vez, hasta que se cierra), autoriza como el administrador, elige el cliente o las existencias dados y
    ''' contesta Sí a lo demás; devuelve los avisos.
    ''' </summary>
    Friend Shared Function GuardandoLaVenta(accion As Action, Optional elegido As cliente = Nothing, Optional preparar As Action(Of FrmFacturaExistencia) = Nothing, Optional existencias As List(Of npProductoExistencia) = Nothing) As List(Of String)
        ' anterior is the top modal form from the previous tick. ocupado is set while a queued
        ' Aceptar on the sale screen is pending. vueltas counts handled ticks across all dialogs.
        Dim avisos As New List(Of String), anterior As Form = Nothing, ocupado = False, vueltas = 0
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   ' LastOrDefault takes the most recently opened modal form, the
                                   ' one on top.
                                   Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal)
                                   ' A newly seen form is only recorded; it is handled on the next
                                   ' tick, 100 ms later, once it has loaded.
                                   If f IsNot anterior Then anterior = f : Return
                                   ' Nothing is done while the sale screen's Aceptar is still
                                   ' queued, so the screen is not saved twice.
                                   If f Is Nothing OrElse (ocupado AndAlso TypeOf f Is FrmFacturaExistencia) Then Return
                                   vueltas += 1
                                   ' After 20 handled ticks, whatever is on top is cancelled so a
                                   ' dialog that keeps reappearing cannot hang the test.
                                   If vueltas > 20 Then
                                       f.DialogResult = DialogResult.Cancel
                                   ElseIf TypeOf f Is FrmFacturaExistencia Then
                                       ocupado = True
                                       preparar?.Invoke(f)
                                       ' BeginInvoke queues the click so this tick returns first.
                                       ' The dialogs the save opens are then answered by later
                                       ' ticks, and ocupado clears when the click returns.
                                       f.BeginInvoke(Sub()
                                                         Pantalla.Clic(f, "btnAceptar")
                                                         ocupado = False
                                                     End Sub)
                                   ElseIf f.GetType.Name = "FrmAutorizar" Then
                                       avisos.Add(f.Text)
                                       ' The first text box gets the user name and the last one
                                       ' the password, both "admin".
                                       f.Controls.OfType(Of TextBox).First.Text = "admin"
                                       f.Controls.OfType(Of TextBox).Last.Text = "admin"
                                       f.Controls.OfType(Of Button).First(Function(b) b.Text = "Aceptar").PerformClick()
                                   ElseIf f.GetType.Name = "DlgProductoExistencias" AndAlso existencias IsNot Nothing Then
                                       ' Tag carries the chosen stock entries back to the caller
                                       ' of the dialog.
                                       f.Tag = existencias
                                       f.DialogResult = DialogResult.OK
                                   ElseIf f.GetType.Name = "DlgCliente" Then
                                       ' Tag carries the chosen customer, which may be Nothing.
                                       f.Tag = elegido
                                       f.DialogResult = DialogResult.OK
                                   Else
                                       ' Uses the message field if the form has one, otherwise the
                                       ' caption, then answers Yes.
                                       avisos.Add(If(f.GetType.GetField("msgbox_text", Flags)?.GetValue(f), f.Text))
                                       f.DialogResult = DialogResult.Yes
                                   End If
                               End Sub
            t.Start()
            ' The action runs on the UI thread, and the timer ticks inside the modal loops it
            ' opens. End Using stops the timer once the action returns.
            accion()
        End Using
        Return avisos
    End Function

    Private Shared Function EnLaLista(pre As ClsFacturaVta, item As String, Optional llenar As Action(Of Form) = Nothing) As List(Of String)
        ' Opens the Prefacturas list from the main menu, runs the named context item on the
        ' prefactura's row and returns the messages seen. The list is disposed afterwards.
        Using frm = FrmAdmPresupuestosTests.DelMenu("Prefacturas")
            Return FrmAdmPresupuestosTests.DelMenuContextual(Pantalla.Control(Of DataGridView)(frm, "dgvPreFacturas"), pre.Prefactura.id, item, llenar)
        End Using
    End Function

    ''' <summary>Las facturas del cliente (una, o las dadas), hechas de la prefactura con su producto, cantidad y precio.</summary>
    Private Shared Function FacturasDeLaPrefactura(pre As ClsFacturaVta, prod As producto, entidad_id As Integer, avisos As List(Of String), Optional cuantas As Integer = 1) As List(Of factura)
        ' Every invoice of the entity, so an extra one for the customer makes the count check
        ' fail.
        Dim fac = TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "entidad_id", entidad_id)
        ' On failure the message lists the dialog messages, which explain why nothing was
        ' invoiced.
        Assert.True(fac.Count = cuantas, String.Join(" | ", avisos))
        For Each f In fac
            Dim l = f.lst_FacturaLinea.Single
            Assert.Equal({prod.id, pre.Prefactura.id}, {l.producto_id, f.prefactura_id})
            ' Each invoice keeps the prefactura's quantity of 2 and price of 121.
            Assert.Equal({2D, 121D}, {l.cantidad, l.precio})
        Next
        Dim facturada As New prefactura
        facturada.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
        ' The reloaded prefactura must point at one of these invoices.
        Assert.Contains(facturada.factura_id, fac.Select(Function(f) f.id))
        Return fac
    End Function

    <Fact>
    Public Sub LaListaDelMenuMuestraLaPrefacturaPendienteConSusLineas()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        Using frm = FrmAdmPresupuestosTests.DelMenu("Prefacturas")
            Dim lista = Pantalla.Control(Of DataGridView)(frm, "dgvPreFacturas")
            Pantalla.Elegir(lista, lista.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, prefactura).id = pre.Prefactura.id))
            Dim lineas = Pantalla.Control(Of DataGridView)(frm, "dgvPreFacturaLineas")
            ' 2 × 121 gives a subtotal of 242.
            Assert.Equal(242D, CDec(lineas.Rows.Cast(Of DataGridViewRow).Single.Cells("SubTotal").Value))
            ' El vendedor, quién la registró y su pago en efectivo.
            Dim fila = lista.CurrentRow
            ' The registration column is the user name followed by today's date in dd/MM/yyyy.
            Assert.Equal({"ADMINISTRADOR", "admin " & ClsMain.FechaHoy.ToString("dd/MM/yyyy")}, {fila.Cells("UsuarioNombre").Value, fila.Cells("colRegistro").Value})
            Dim pago = Pantalla.Control(Of DataGridView)(frm, "dgvPagos").Rows.Cast(Of DataGridViewRow).Single
            ' The cash payment is 242 both as the amount and in pesos.
            Assert.Equal({"EFECTIVO", 242D, 242D}, {pago.Cells("formapagoDataGridView").Value, CDec(pago.Cells("importeDataGridView").Value), CDec(pago.Cells("ImportePesos").Value)})
        End Using
    End Sub

    <Fact>
    Public Sub AnularLaPrefacturaDevuelveLaMercaderia()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        ' The second prefactura gets its own new product, so its stock does not mix with prod's.
        Dim otra = PrefacturaGuardada(New producto)
        Using frm = FrmAdmPresupuestosTests.DelMenu("Prefacturas")
            Dim lista = Pantalla.Control(Of DataGridView)(frm, "dgvPreFacturas")
            ' Returns the grid row index of a given prefactura, found by id.
            Dim fila = Function(p As ClsFacturaVta) lista.Rows.Cast(Of DataGridViewRow).Single(Function(r) CType(r.DataBoundItem, prefactura).id = p.Prefactura.id).Index
            Pantalla.ClicEnFila(lista, fila(pre))
            Dim avisos = FrmAdmPresupuestosTests.DelMenuContextual(lista, pre.Prefactura.id, "btnAnularPrefactura")
            Dim anulada As New prefactura
            anulada.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
            ' An annulment date later than 2 January 1900 counts as set.
            Assert.True(anulada.anulada > New Date(1900, 1, 2), String.Join(" | ", avisos))
            ' The two reserved units are back, and the stock returns to 10.
            Assert.Equal(10D, ClsFacturaVtaTests.Existencia(prod.id))
            ' Luego se elige con el ratón otra de las que quedan.
            Pantalla.ClicEnFila(lista, fila(otra))
            ' The ClsFV field follows the row chosen with the mouse, even after an annulment.
            Assert.Equal(otra.Prefactura.id, Pantalla.Campo(Of ClsFacturaVta)(frm, "ClsFV").Prefactura.id)
        End Using
    End Sub

    <Fact>
    Public Sub FacturarLaPrefacturaDePruebaGuardaLaFacturaYLaSacaDeLaLista()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        Dim avisos = EnLaLista(pre, "btnCargarFacturaPrueba")
        Dim fac = FacturasDeLaPrefactura(pre, prod, pre.Factura.entidad_id, avisos).Single
        ' False marks a test invoice rather than a fiscal one.
        Assert.False(fac.conciliado)
        ' Se imprime como comprobante de prueba.
        Using visor = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
            Assert.Equal("COMPROBANTE DE PRUEBA " & fac.v_PrefijoTipoNro, visor.ReportViewer1.Report.DocumentName)
        End Using
        Using frm = FrmAdmPresupuestosTests.DelMenu("Prefacturas")
            ' Reopening the list shows the prefactura is gone once it has been invoiced.
            Assert.DoesNotContain(Pantalla.Control(Of DataGridView)(frm, "dgvPreFacturas").Rows.Cast(Of DataGridViewRow), Function(r) CType(r.DataBoundItem, prefactura).id = pre.Prefactura.id)
        End Using
    End Sub

    <Fact>
    Public Sub FacturarLaPrefacturaEnCuentaCorrienteLlevaSusCuotas()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod, 2)
        Dim avisos = EnLaLista(pre, "btnCargarFacturaPrueba")
        Dim pago = FacturasDeLaPrefactura(pre, prod, pre.Factura.entidad_id, avisos).Single.lst_Pago.Single
        ' The invoice keeps form of payment 2 and its one installment.
        Assert.Equal({2, 1}, {pago.forma_pago_id, pago.PagoCtaCte.cuotas})
    End Sub

    <Fact>
    Public Sub FacturarLaPrefacturaFiscalLaAutorizaEnArca()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        Dim avisos = EnLaLista(pre, "btnCargarFactura")
        Dim fac = FacturasDeLaPrefactura(pre, prod, pre.Factura.entidad_id, avisos).Single
        ' A fiscal invoice is marked conciliado and carries an fe_cae value.
        Assert.True(fac.conciliado)
        Assert.NotEmpty(fac.getAdicional("fe_cae"))
    End Sub

    <Fact>
    Public Sub FacturarLaPrefacturaAOtroClienteLaFacturaAEse()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        ' The random surname lets the customer search return just this customer as its first row.
        Dim otro As New cliente With {.nombre = "CLIENTE", .apellido = "OTRO " & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper, .iva = "CONSUMIDOR FINAL"}
        otro.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim avisos = EnLaLista(pre, "btnFacturarPruebaAOtroCliente",
                               Sub(d)
                                   ' Only the customer dialog is filled. Its search selects the
                                   ' first match and accepts.
                                   If d.GetType.Name <> "DlgCliente" Then Exit Sub
                                   Pantalla.Campo(Of TextBox)(d, "txtBuscar").Text = otro.apellido
                                   Pantalla.Campo(Of Button)(d, "btnBuscar").PerformClick()
                                   Dim grilla = Pantalla.Campo(Of DataGridView)(d, "dgvClientes")
                                   Pantalla.Elegir(grilla, grilla.Rows(0))
                                   Pantalla.Campo(Of Button)(d, "btnAceptar").PerformClick()
                               End Sub)
        ' The invoices are looked up under the other customer's id.
        FacturasDeLaPrefactura(pre, prod, otro.id, avisos)
    End Sub

    <Theory>
    <InlineData("Fiscal", 1)>
    <InlineData("Prueba", 2)>
    Public Sub FacturarConGarantiaSeparadaGuardaLaFacturaDeProductos(comprobante As String, forma_pago_id As Integer)
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod, forma_pago_id)
        ' Finally turns the parameter off again even if a check fails.
        FacturaExistenciaGuardarTests.CambiarParametro("FACTURAR GARANTIA SEPARADA", "1")
        Try
            ' La de la pantalla de venta y la de sus productos (la fiscal, autorizada en ARCA); se apuntan una a la otra.
            Dim avisos = EnLaLista(pre, "btnFacturarConGarantiaSeparada/btnFacturarConGarantiaSeparada" & comprobante)
            ' Two invoices: facs(0) from the sale screen and facs(1) for the products.
            Dim facs = FacturasDeLaPrefactura(pre, prod, pre.Factura.entidad_id, avisos, 2)
            ' Each invoice's extra value holds the other invoice's id.
            Assert.Equal({facs(1).id, facs(0).id}, {facs(0).vIdFacturaGarantiaAdic, facs(1).vIdFacturaGarantiaAdic})
            ' For Fiscal the products invoice is conciliado and has a CAE; for Prueba it has
            ' neither.
            Assert.Equal({comprobante = "Fiscal", comprobante = "Fiscal"}, {facs(1).conciliado, Not String.IsNullOrEmpty(facs(1).getAdicional("fe_cae"))})
            ' La de productos se paga una sola vez, en cuenta corriente.
            Assert.Equal(facs(1).v_TotalFactura, Assert.Single(facs(1).lst_Pago).importe)
            ' Ese pago es ficticio: el cliente debe en cuenta corriente sólo lo que la venta dejó en ella.
            Dim cli As New cliente
            cli.Fill(pre.Factura.entidad_id, ClsVariablesSesion.Instancia.getConn)
            ' With form of payment 2 the 242 stays owed; when paid in cash the balance is 0.
            Assert.Equal(If(forma_pago_id = 2, 242D, 0D), cli.Saldo())
            ' Ni el débito del banco ni los punitorios la cobran: no está entre las deudas que buscan.
            Dim deudas = New ClConvenios().BuscarSociosConDeuda(ClsMain.FechaHoy.AddYears(1), "NBCH").Where(Function(s) s.Entidad.id = cli.id)
            ' The products invoice's process id must not be among the grouped ids of the debts
            ' found.
            Assert.DoesNotContain(CStr(facs(1).proceso_id), deudas.SelectMany(Function(s) s.LibroDiario.group_concat_id.Split(","c)))
        Finally
            FacturaExistenciaGuardarTests.CambiarParametro("FACTURAR GARANTIA SEPARADA", "0")
        End Try
    End Sub

    <Fact>
    Public Sub ModificarLaPrefacturaDeOtroVendedorPideAutorizacionYLaGuarda()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        ' El vendedor de la sesión no es quien la registró ni tiene el permiso: la autoriza el administrador.
        ClsVariablesSesion.Instancia.Iniciar(BaseDatos.CadenaConexion(), 2, 1)
        Try
            ' Sets the observation on the sale screen before the timer clicks Aceptar.
            Dim avisos = EnLaLista(pre, "btnModificar", Sub(f) If TypeOf f Is FrmFacturaExistencia Then f.Controls.Find("txtObservacion", True).First.Text = "MODIFICADA")
            ' The authorisation dialog's caption is recorded among the messages.
            Assert.Contains("Autorización", avisos)
            Dim guardada As New prefactura
            guardada.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
            Assert.True(guardada.observaciones = "MODIFICADA", String.Join(" | ", avisos))
            Assert.Equal(pre.Factura.entidad_id, guardada.entidad_id)
            Dim l = guardada.lst_PrefacturaLinea.Single
            Assert.Equal({2D, 121D}, {l.cantidad, l.precio})
            ' La reserva anterior se deshace antes de la nueva: las dos unidades siguen una sola vez en el depósito de reservados.
            Assert.Equal(8D, ClsFacturaVtaTests.Existencia(prod.id))
            ' Together with the check above, 10 − 2 = 8 in stock and 2 in deposit 1001, so the
            ' units were moved once.
            Assert.Equal(2D, TablaDB.ClsEntidadAbstract.FillListBy(Of producto_cantidad)(Nothing, "producto_id", prod.id, "deposito_id", 1001).Single.cantidad)
        Finally
            BaseDatos.AbrirSesion()
        End Try
    End Sub

    <Fact>
    Public Sub ImprimirLaPrefacturaYSuContratoAbreCadaReporte()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod, 2)
        ' A current-account prefactura plus this parameter offers a contract to print. Finally
        ' turns the parameter off again.
        FacturaExistenciaGuardarTests.CambiarParametro("USA CONTRATO CTA CTE", "1")
        Try
            For Each item In {"btnImprimir", "btnImprimirContrato"}
                ' Counts the open report viewers first, so a new viewer shows that the item
                ' printed.
                Dim antes = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Count
                ' Sin registrar garantes para el contrato.
                Dim avisos = EnLaLista(pre, item, Sub(d) If d.GetType.Name = "FrmAsociado" Then d.Close())
                Assert.True(Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Count > antes, item & ": " & String.Join(" | ", avisos))
            Next
        Finally
            FacturaExistenciaGuardarTests.CambiarParametro("USA CONTRATO CTA CTE", "0")
        End Try
    End Sub

    ''' <summary>El menú abierto sobre la lista vacía no deja imprimir; con una prefactura elegida después, imprimir vuelve a estar.</summary>
    <Fact>
    Public Sub ImprimirVuelveDespuesDeAbrirElMenuConLaListaVacia()
        Dim prod As producto = Nothing
        Dim pre = PrefacturaGuardada(prod)
        Using frm = FrmAdmPresupuestosTests.DelMenu("Prefacturas")
            Dim lista = Pantalla.Control(Of DataGridView)(frm, "dgvPreFacturas"), filtros = Pantalla.Control(Of CheckBox)(frm, "chkActivarFiltros")
            ' With filters on and both dates a year ahead, the search returns no rows.
            filtros.Checked = True
            Pantalla.Control(Of DateTimePicker)(frm, "dtpHasta").Value = ClsMain.FechaHoy.AddYears(1)
            Pantalla.Control(Of DateTimePicker)(frm, "dtpDesde").Value = ClsMain.FechaHoy.AddYears(1)
            Pantalla.Clic(frm, "btnBuscar")
            Assert.Equal(0, lista.Rows.Count)
            ' Opening and closing the context menu on an empty list is the state being tested.
            lista.ContextMenuStrip.Show(lista, New Drawing.Point(20, 20))
            lista.ContextMenuStrip.Close()
            ' Turning the filters off and searching again brings the prefactura back, so it can be
            ' chosen for printing.
            filtros.Checked = False
            Pantalla.Clic(frm, "btnBuscar")
            Dim antes = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Count
            FrmAdmPresupuestosTests.DelMenuContextual(lista, pre.Prefactura.id, "btnImprimir")
            ' A new report viewer proves printing was available again.
            Assert.True(Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Count > antes)
        End Using
    End Sub
End Class
