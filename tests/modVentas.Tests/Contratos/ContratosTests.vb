Imports System.Windows.Forms
Imports modEntities
Imports modVentas
Imports Xunit

''' <summary>Los trabajos de contratos como los unen FrmContrato, FrmFacturarContratos y FrmServicios.</summary>
<Collection("BaseDatos")>
Public Class ContratosTests

    ''' <summary>
    ''' Id of the service put on every contract built here; the selection test expects its catalogue
    ''' price to be 1000.
    ''' </summary>
    Private Const ServicioAbono As Integer = 4000

    ''' <summary>Un contrato vigente del cliente nuevo con el abono, guardado como lo guarda FrmContratoServicio.</summary>
    Friend Shared Function ContratoGuardado(Optional importe As Decimal = 1000D, Optional desdeDias As Integer = 0, Optional cantidad As Decimal = 1, Optional conciliado As Boolean = True, Optional iva As Decimal = 21) As ClsContrato
        ' The session is opened before anything reads ClsVariablesSesion.Instancia.
        BaseDatos.AbrirSesion()
        ' La instalación permite modificar contratos y usa PayPertic: sin esos parámetros el menú de la lista no los ofrece.
        FacturaExistenciaGuardarTests.CambiarParametro("USA MODIFICAR CONTRATO", "1")
        FacturaExistenciaGuardarTests.CambiarParametro("USA_PAYPERTIC", "1")
        ' A new client on each call, so each test owns its contract and searches by client id find
        ' only that one.
        Dim cli As New cliente With {.nombre = "CONTRATO", .ApeyNom = "CLIENTE CONTRATO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' The same cliente is set on the wrapper and, below, on its contrato.
        Dim cls As New ClsContrato With {.Cliente = cli}
        With cls.Contrato
            .Cliente = cli
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .pto_vta_id = 1
            ' conciliado changes the IVA posting when invoicing: the installment test expects 105
            ' of IVA when True and 0 when False.
            .conciliado = conciliado
            ' desdeDias shifts the start: 0 starts today and already owes an installment, 1 starts
            ' tomorrow and owes none, which the list filter and finishing tests rely on.
            .fecha_inicio = ClsMain.FechaHoy.AddDays(desdeDias)
            ' fecha_baja is left at the column default for Date; contracts built this way show up
            ' among the active ones.
            .fecha_baja = dbCOLUMNS.getDefaultValue(GetType(Date))
            ' Payment form 2 appears in the grids as CUENTA CORRIENTE (CTA CTE).
            .forma_de_pago_id = 2
            ' The time to hundredths of a second after the 0001- prefix gives each contract its
            ' own number; the duplicate-number test reuses both halves of it.
            .numero = "0001-" & Now.ToString("HHmmssff")
            ' One line of ServicioAbono with the given quantity, price and IVA; price times
            ' quantity is its subtotal, for example 1000 × 2 = 2000.
            .lstContratoServicio.Add(New contrato_servicio With {.servicio_id = ServicioAbono, .descripcion = "ABONO MENSUAL", .cantidad = cantidad, .importe = importe, .iva = iva})
        End With
        ' PersistirContrato has to report success, so a failed save stops the test here rather
        ' than at a later assertion.
        Assert.True(cls.PersistirContrato())
        Return cls
    End Function

    ''' <summary>El control de la pantalla (los diseñadores no siempre le dan Name).</summary>
    Friend Shared Function Control(Of T)(frm As Form, nombre As String) As T
        ' GetProperty searches public and non-public instance properties because Visual Basic
        ' exposes WithEvents controls as properties; a wrong name yields Nothing and GetValue then
        ' throws, and a control of another type fails the DirectCast.
        Return DirectCast(frm.GetType.GetProperty(nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(frm), T)
    End Function

    ''' <summary>Finalizar, desde la lista del menú, un contrato sin cuotas impagas: queda de baja hoy y sale de los vigentes.</summary>
    <Fact>
    Public Sub FinalizarElContratoDesdeLaListaLoPasaANoVigentes()
        ' Starts tomorrow, so no unpaid installment stands in the way of finishing it.
        Dim cls = ContratoGuardado(1000D, 1)
        Dim frm = ContratoTrabajosTests.Pantalla(cls)
        ConDialogos(Sub() Pantalla.Clic(frm, "btnFinalizarContrato"), Nothing)
        ' The row is gone from the grid right after finishing, without reopening the form.
        Assert.DoesNotContain(Control(Of DataGridView)(frm, "dgvContratos").Rows.Cast(Of DataGridViewRow), Function(r) DirectCast(r.DataBoundItem, contrato).id = cls.Contrato.id)
        frm.Close()
        Dim leido As New contrato
        leido.Fill(cls.Contrato.id, ClsVariablesSesion.Instancia.getConn)
        ' Reloaded from the database: the baja date is today.
        Assert.Equal(ClsMain.FechaHoy, leido.fecha_baja.Date)
    End Sub

    ''' <summary>Nuevo en la lista del menú, para el cliente elegido, con el ratón: tres servicios agregados y el último quitado;
    ''' la grilla y el total quedan con los dos primeros. Quitados todos, Guardar se niega y se puede volver a agregar o cancelar.</summary>
    <Fact>
    Public Sub ElTotalDelContratoNuevoSumaSusServicios()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' A random suffix in the surname lets the client dialog's search find this client alone.
        Dim cli As New cliente With {.nombre = "CLIENTE", .apellido = "TOTAL " & Guid.NewGuid.ToString("N").Substring(0, 8).ToUpper, .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' Two contract services priced 3500 and 900, both with IVA 21 on account 4003.
        Dim mantenimiento As New servicio With {.codigo = "MANT", .descripcion = "MANTENIMIENTO", .tipo = "CONTRATO", .aplicable = "CLIENTE", .importe = 3500D, .iva = 21, .cuenta_id = 4003}
        mantenimiento.Insert(conn, Nothing)
        Dim soporte As New servicio With {.codigo = "SOP", .descripcion = "SOPORTE", .tipo = "CONTRATO", .aplicable = "CLIENTE", .importe = 900D, .iva = 21, .cuenta_id = 4003}
        soporte.Insert(conn, Nothing)
        ' The cached service list is cleared so the screen gets one that includes the two services
        ' just inserted.
        ClsEnumerados.Instancia.lstServicio = Nothing
        Dim frm = modPermisos.ClsPermisos.loadForm(New FrmContrato, False)
        frm.Show()
        Dim total = ""
        ConDialogos(Sub() Control(Of Button)(frm, "btnNuevoContrato").PerformClick(),
                    Sub(d)
                        ' Tag still Nothing means no client has been returned yet, so the search,
                        ' the first-row click and Aceptar happen once.
                        If TypeOf d Is modEntidad.DlgCliente AndAlso d.Tag Is Nothing Then
                            Campo(Of TextBox)(d, "txtBuscar").Text = cli.apellido
                            Campo(Of Button)(d, "btnBuscar").PerformClick()
                            Pantalla.ClicEnFila(Campo(Of DataGridView)(d, "dgvClientes"), 0)
                            Campo(Of Button)(d, "btnAceptar").PerformClick()
                        ElseIf TypeOf d Is FrmContratoServicio AndAlso total = "" Then
                            Dim servicios = Control(Of ComboBox)(d, "cbxTipoServicio")
                            ' Added in order abono, mantenimiento, soporte, which puts soporte in
                            ' row 2.
                            For Each id In {ServicioAbono, mantenimiento.id, soporte.id}
                                servicios.SelectedItem = servicios.Items.Cast(Of servicio).First(Function(x) x.id = id)
                                ClicConRaton(Control(Of Button)(d, "btnAgregarServicio"))
                            Next
                            Dim grilla = Control(Of DataGridView)(d, "dgvServicios")
                            ' Row 2 is soporte; removing it leaves abono 1000 and mantenimiento
                            ' 3500, a total of 4500.
                            Pantalla.ClicEnFila(grilla, 2)
                            Clic(d, "btnQuitarServicio")
                            total = grilla.Rows.Count & " " & Control(Of Label)(d, "lblTotal").Text
                            ' Con el foco en la grilla se quitan los otros dos: Guardar se niega, el servicio se vuelve a agregar y Cancelar cierra.
                            ClicConRaton(grilla)
                            ' Rows are removed from the bottom up, 1 then 0, so each index still
                            ' names an existing row after the previous removal.
                            For Each fila In {1, 0}
                                Pantalla.ClicEnFila(grilla, fila)
                                Clic(d, "btnQuitarServicio")
                            Next
                            Dim agregar = Control(Of Button)(d, "btnAgregarServicio")
                            ' With the grid empty, Guardar refuses and puts its message on the add
                            ' button through ErrorProvider1.
                            ClicConRaton(Control(Of Button)(d, "btnGuardar"))
                            total &= " " & Control(Of ErrorProvider)(d, "ErrorProvider1").GetError(agregar)
                            ' The combo still holds soporte, the last service chosen, so adding
                            ' again leaves exactly one row.
                            ClicConRaton(agregar)
                            ClicConRaton(Control(Of Button)(d, "btnCancelar"))
                            ' Cancelar hides the screen, so Visible reads False.
                            total &= " " & grilla.Rows.Count & " " & d.Visible
                            ' Setting DialogResult closes the modal screen without returning a
                            ' contract.
                            d.DialogResult = DialogResult.Cancel
                        End If
                    End Sub)
        frm.Close()
        ' The expected text, piece by piece: 2 rows with 1000 + 3500 = 4500 after the first
        ' removal, the refusal message, then 1 row and a hidden screen.
        Assert.Equal(String.Format("2 Total: {0:c} Agregue al menos un servicio 1 False", 4500D), total)
    End Sub

    ''' <summary>Los filtros de la lista del menú, con la última fila elegida con el ratón: Cuotas impagas deja el contrato que debe
    ''' y quita el que empieza mañana, que tampoco está próximo a vencer; destildar vuelve a buscar. Sin Vigentes ni No vigentes
    ''' no queda contrato ni servicio.</summary>
    <Fact>
    Public Sub LosFiltrosDeLaListaDejanSoloLosContratosQueLosCumplen()
        ' debe starts today and owes an installment; alDia starts tomorrow and owes none.
        Dim debe = ContratoGuardado(1000D, 0)
        Dim alDia = ContratoGuardado(1000D, 1)
        Dim frm = modPermisos.ClsPermisos.loadForm(New FrmContrato, False)
        frm.Show()
        Dim grilla = Control(Of DataGridView)(frm, "dgvContratos")
        ' Reads the bound ids afresh on each call, since every filter change can change the rows.
        Dim listados = Function() grilla.Rows.Cast(Of DataGridViewRow).Select(Function(r) DirectCast(r.DataBoundItem, contrato).id).ToList
        For Each filtro In {"chkCuotasImpagas", "chkProximosVencer"}
            ' alDia's row is selected before each filter, so the filter must also drop the
            ' contract that is selected.
            Pantalla.ClicEnFila(grilla, listados().IndexOf(alDia.Contrato.id))
            Control(Of CheckBox)(frm, filtro).Checked = True
            Assert.DoesNotContain(alDia.Contrato.id, listados())
            ' Cuotas impagas keeps debe while Próximos a vencer drops it as well, so the expected
            ' Boolean is whether the current filter is the first one.
            Assert.Equal(filtro = "chkCuotasImpagas", listados().Contains(debe.Contrato.id))
            ' Los servicios de abajo son los de un contrato listado: ninguno si no queda contrato.
            Assert.Equal(listados().Any, Control(Of DataGridView)(frm, "dgvContratoServicios").Rows.Count > 0)
            ' Unchecking searches again before the next filter is tried.
            Control(Of CheckBox)(frm, filtro).Checked = False
        Next
        Pantalla.ClicEnFila(grilla, listados().IndexOf(alDia.Contrato.id))
        ' After the link the test expects no contract in the list and no service below it, even
        ' with a row selected beforehand.
        ClicConRaton(Control(Of LinkLabel)(frm, "lklVigentes"))
        Assert.Equal({0, 0}, {grilla.Rows.Count, Control(Of DataGridView)(frm, "dgvContratoServicios").Rows.Count})
        frm.Close()
    End Sub

    ''' <summary>La lista de contratos del menú y la pantalla que abre Modificar muestran en sus grillas el cliente, su teléfono,
    ''' la forma de pago, las cuotas a hoy, el precio y el subtotal de cada servicio y el total.</summary>
    <Fact>
    Public Sub LasGrillasDelContratoMuestranSusDatosYSubtotales()
        ' Quantity 2 at 1000, starting today.
        Dim cls = ContratoGuardado(1000D, 0, 2)
        ' The phone is inserted directly so the list has one to show in colTelefono.
        Call New telefono With {.cliente_id = cls.Cliente.id, .entidad_id = cls.Cliente.id, .numero = "362-4000000"}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim frm = modPermisos.ClsPermisos.loadForm(New FrmContrato, False)
        frm.Show()
        Dim grilla = Control(Of DataGridView)(frm, "dgvContratos")
        Dim fila = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, contrato).id = cls.Contrato.id)
        ' The name from ContratoGuardado, the phone just inserted, payment form 2, and one unpaid
        ' installment for a contract starting today.
        Assert.Equal({"CLIENTE CONTRATO", "362-4000000", "CUENTA CORRIENTE (CTA CTE)", "1"},
                     {"colClienteApeyNom", "colTelefono", "colFormaPago", "colCuotasImpagas"}.Select(Function(c) CStr(fila.Cells(c).FormattedValue)))
        Pantalla.Elegir(grilla, fila)
        ' Subtotal 2 × 1000 = 2000.
        Assert.Equal(2000D, CDec(Control(Of DataGridView)(frm, "dgvContratoServicios").Rows(0).Cells("dgvColSubtotal").Value))
        Dim precio, subtotal As Object, total = ""
        ConDialogos(Sub() Pantalla.Clic(frm, "btnModificar"),
                    Sub(d)
                        Dim servicio = Control(Of DataGridView)(d, "dgvServicios").Rows(0)
                        ' costo holds the unit price, 1000, and colLinSubtotal the 2000 line
                        ' total.
                        precio = servicio.Cells("costo").Value
                        subtotal = servicio.Cells("colLinSubtotal").Value
                        total = Control(Of Label)(d, "lblTotal").Text
                        ' Cancel leaves the stored contract unchanged.
                        d.DialogResult = DialogResult.Cancel
                    End Sub)
        frm.Close()
        Assert.Equal({1000D, 2000D}, {CDec(precio), CDec(subtotal)})
        Assert.Equal(String.Format("Total: {0:c}", 2000D), total)
    End Sub

    ''' <summary>Facturar contratos, abierta desde el menú: una factura por contrato con sus servicios y su IVA, autorizada con CAE
    ''' en el punto de venta electrónico, y el contrato facturado no se vuelve a proponer en el período.</summary>
    <Fact>
    Public Sub FacturarContratosAutorizaUnaFacturaPorContratoYNoLaVuelveAProponer()
        ' 1210 with the default IVA 21 is 1000 net plus 210 of IVA, the figures checked against
        ' the authorization below.
        Dim cls = ContratoGuardado(1210D)
        Dim frm = modPermisos.ClsPermisos.loadForm(New FrmFacturarContratos, False)
        frm.Show()
        ' Point of sale 1, the same one the fiscal query below uses.
        Control(Of ComboBox)(frm, "cbxPtoVta").SelectedValue = 1
        Dim buscar = Function()
                         Control(Of Button)(frm, "btnBuscar").PerformClick()
                         ' Proposed invoices carry their contract's id in ticket_proforma; FindAll
                         ' keeps this contract's after each search.
                         Return DirectCast(Control(Of DataGridView)(frm, "dgvFacturas").DataSource, List(Of factura)).FindAll(Function(x) x.ticket_proforma = cls.Contrato.id)
                     End Function
        Dim f = Assert.Single(buscar())
        Dim fila = Control(Of DataGridView)(frm, "dgvFacturas").Rows.Cast(Of DataGridViewRow).Single(Function(r) r.DataBoundItem Is f)
        ' One unit, the abono description and payment form 2, as the grid formats them.
        Assert.Equal({"1.00", "ABONO MENSUAL", "CUENTA CORRIENTE (CTA CTE)"}, {"colCantidad", "colDetalle", "colFormaPago"}.Select(Function(c) CStr(fila.Cells(c).FormattedValue)))
        ConDialogos(Sub() Control(Of Button)(frm, "btnConfirmar").PerformClick(), Nothing)
        ' El número que propone después es uno que ninguna factura guardada tiene.
        Assert.Empty(factura.FillListWhere(Of factura)(Nothing, "nro_factura = @p0 AND tipo = 'B' AND pto_vta_id = 1", "0001-" & Control(Of TextBox)(frm, "txtNroFact").Text))
        ' Searching again after confirming proposes nothing for this contract.
        Assert.Empty(buscar())
        frm.Close()

        Dim guardada = Assert.Single(factura.FillListWhere(Of factura)(Nothing, "entidad_id = @p0", cls.Cliente.id))
        Dim linea = Assert.Single(guardada.lst_FacturaLinea)
        ' One line at 1210 with IVA 21.
        Assert.Equal({1210D, 21D}, {linea.precio, linea.iva})
        ' The part of the invoice number after the dash is the one queried on point of sale 1.
        Dim autorizada = New modFiscal.ClsFiscalElectronica().Consultar(1, 6, CLng(guardada.nro_factura.Split("-"c).Last))
        ' The authorization code stored with the invoice matches the one the fiscal service
        ' returns for that number.
        Assert.Equal(autorizada.CodAutorizacion, guardada.getAdicional("fe_cae"))
        ' Total 1210 = net 1000 + IVA 210.
        Assert.Equal({1210D, 1000D, 210D}, {autorizada.ImpTotal, autorizada.ImpNeto, autorizada.ImpIVA})
    End Sub

    <Fact>
    Public Sub ElVendedorDelClienteEsElUsuarioConElRolVendedor()
        Dim cus As New cliente_usuario_sucursal
        ' A new object has no roles; after setting two, VENDEDOR is found and COBRADOR reads back
        ' as 1.
        Assert.False(cus.get_vTienePermisoRol("VENDEDOR"))
        cus.setPermisoRol("COBRADOR")
        cus.setPermisoRol("VENDEDOR")
        Assert.True(cus.get_vTienePermisoRol("VENDEDOR"))
        Assert.Equal(1, cus.getPermisoRol("COBRADOR"))
    End Sub

    ''' <summary>Acepta (Sí) cada diálogo que la acción abre, como lo haría el usuario.</summary>
    Friend Shared Sub Aceptando(accion As Action)
        ' A WinForms Timer runs on the UI thread, so it can answer modal dialogs while accion
        ' waits on them.
        Using aceptar As New Timer With {.Interval = 300}
            AddHandler aceptar.Tick, Sub()
                                         ' Every modal form open on a tick gets DialogResult Yes,
                                         ' which closes it; the timer keeps running until the
                                         ' Using block ends after accion returns.
                                         For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                             f.DialogResult = DialogResult.Yes
                                         Next
                                     End Sub
            aceptar.Start()
            accion()
        End Using
    End Sub

    <Fact>
    Public Sub ElContratoNuevoDeLaPantallaQuedaVigenteYUnNumeroRepetidoNoSeGuarda()
        ' A saved contract whose number is reused below.
        Dim previo = ContratoGuardado()
        Dim cli As New cliente With {.nombre = "NUEVO", .ApeyNom = "CLIENTE CONTRATO NUEVO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Using frm As New FrmContratoServicio(cli, ClsVariablesSesion.Instancia)
            frm.Show()
            Dim servicios = Control(Of ComboBox)(frm, "cbxTipoServicio")
            servicios.SelectedItem = servicios.Items.Cast(Of servicio).First(Function(x) x.id = ServicioAbono)
            Control(Of Button)(frm, "btnAgregarServicio").PerformClick()
            Dim nro = Control(Of TextBox)(frm, "txtNroComprobante")
            ' Same number and point of sale as previo, so this save must be refused.
            nro.Text = previo.Contrato.numero.Split("-"c).Last
            Control(Of ComboBox)(frm, "cbxPtoVta").Text = previo.Contrato.numero.Split("-"c).First
            Aceptando(Sub() Control(Of Button)(frm, "btnGuardar").PerformClick())
            ' Tag stays Nothing when nothing was saved.
            Assert.Null(frm.Tag)

            ' A fresh number, 7 plus the time, lets the second save go through.
            nro.Text = "7" & Now.ToString("HHmmss")
            Aceptando(Sub() Control(Of Button)(frm, "btnGuardar").PerformClick())
            ' The saved contract comes back in Tag.
            Dim nuevo = DirectCast(frm.Tag, contrato)
            Assert.Equal(ClsMain.FechaHoy, nuevo.fecha_inicio.Date)
            Assert.Contains(contrato.FillListByActivos(ClsVariablesSesion.Instancia.getConn), Function(x) x.id = nuevo.id)
            ' The line keeps ServicioAbono's catalogue price, 1000.
            Assert.Equal(1000D, Assert.Single(contrato_servicio.FillListByServicio(ServicioAbono, ClsVariablesSesion.Instancia.getConn), Function(x) x.contrato_id = nuevo.id).importe)
        End Using
    End Sub

    <Fact>
    Public Sub ElServicioNuevoSeGuardaYSuCambioDePrecioQuedaEnElHistorialYEnLosContratos()
        Dim cls = ContratoGuardado(500D)
        Dim descripcion = "SERVICIO " & Now.ToString("HHmmssfff")
        Using frm = modPermisos.ClsPermisos.loadForm(New FrmServicios, False)
            frm.Show()
            Clic(frm, "btnNuevo")
            Control(Of TextBox)(frm, "txtDescripcion").Text = descripcion
            Dim tipos = Control(Of CheckedListBox)(frm, "clbTipo")
            ' CONTRATO is checked through its index in the list, making the new service of that
            ' type.
            tipos.SetItemChecked(tipos.Items.IndexOf("CONTRATO"), True)
            Control(Of ComboBox)(frm, "cbxAplicable").Text = "CLIENTE"
            Control(Of TextBox)(frm, "txtImporte").Text = "500"
            Dim cuenta As New cuenta
            ' Account 4003 is loaded here and handed back by the account dialog through Tag with
            ' OK.
            cuenta.Fill(4003, ClsVariablesSesion.Instancia.getConn)
            ConDialogos(Sub() Control(Of Button)(frm, "btnBuscarCuenta").PerformClick(), Sub(d)
                                                                                             d.Tag = cuenta
                                                                                             d.DialogResult = DialogResult.OK
                                                                                         End Sub)
            ' Aceptando answers Yes to each question the save asks.
            Aceptando(Sub() Clic(frm, "btnGuardar"))
            ' The reloaded list holds exactly one service with this description, priced 500 and of
            ' type CONTRATO.
            Dim s = Assert.Single(ClsEnumerados.Instancia.lstServicio, Function(x) x.descripcion = descripcion)
            Assert.Equal(500D, s.importe)
            Assert.True(s.vEsTipo("CONTRATO"))
            Dim cs = Assert.Single(cls.Contrato.lstContratoServicio)
            cs.servicio_id = s.id
            ' The contract line is pointed at the new service so the price change can reach it.
            cs.Update(ClsVariablesSesion.Instancia.getConn, Nothing)

            Control(Of ToolStripTextBox)(frm, "txtBuscar").Text = descripcion
            ' Searching by the unique description leaves the new service to be modified.
            Clic(frm, "btnBuscar")
            Clic(frm, "btnModificar")
            Control(Of TextBox)(frm, "txtImporte").Text = "650"
            ' Yes here also answers the question about taking the price to vigente contracts.
            Aceptando(Sub() Clic(frm, "btnGuardar"))
            Assert.Equal(650D, ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = s.id).importe)
            ' The history keeps one row with the old 500 price.
            Assert.Equal(500D, Assert.Single(servicio_precio_historico.FillListWhere(Of servicio_precio_historico)(Nothing, "servicio_id = @p0", s.id)).importe)
            ' A la pregunta de llevar el precio a los contratos vigentes se contestó que sí.
            Assert.Equal(650D, Assert.Single(contrato_servicio.FillListByServicio(s.id, ClsVariablesSesion.Instancia.getConn)).importe)
        End Using
    End Sub

    <Fact>
    Public Sub ElegirUnServicioDevuelveSuCopiaConElImporteIngresado()
        BaseDatos.AbrirSesion()
        Using frm As New FrmServicios("ABONO", True, "CONTRATO", "CLIENTE")
            frm.Show()
            Dim grilla = Control(Of DataGridView)(frm, "dgvServicios")
            ' CurrentCell is set to the first visible cell, since a hidden cell cannot become the
            ' current cell.
            grilla.CurrentCell = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, servicio).id = ServicioAbono).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
            Dim importe = Control(Of TextBox)(frm, "txtImporte")
            importe.Text = "0"
            ' With 0 the dialog stays open and shows the error on the amount box.
            Control(Of Button)(frm, "btnAceptar").PerformClick()
            Assert.Equal("El importe debe ser mayor a cero", Control(Of ErrorProvider)(frm, "ErrorProvider1").GetError(importe))
            importe.Text = "1200"
            Control(Of Button)(frm, "btnAceptar").PerformClick()
            Assert.Equal(DialogResult.OK, frm.DialogResult)
            Dim elegido = DirectCast(frm.Tag, servicio)
            Assert.Equal(ServicioAbono, elegido.id)
            ' The returned service carries the typed 1200 while the catalogue entry below stays at
            ' 1000, so what comes back is a copy.
            Assert.Equal(1200D, elegido.importe)
            Assert.Equal(1000D, ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = ServicioAbono).importe)
        End Using
    End Sub

    ''' <summary>Ventas → Servicios: el servicio de gift cards, elegido con el ratón, muestra marcado su tipo GIFT CARD.</summary>
    <Fact>
    Public Sub ElServicioElegidoMuestraMarcadoSuTipo()
        BaseDatos.AbrirSesion()
        ' Ticks keep the description unique, so the search returns this service alone.
        Dim desc = "GIFT CARD " & Now.Ticks
        Call New servicio With {.codigo = desc, .descripcion = desc, .tipo = "GIFT CARD", .aplicable = "CLIENTE", .cuenta_id = 4003, .iva = 21}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' Cleared so the screen lists the service just inserted.
        ClsEnumerados.Instancia.lstServicio = Nothing
        Using frm = FrmAdmPresupuestosTests.DelMenu("Servicios")
            Control(Of ToolStripTextBox)(frm, "txtBuscar").Text = desc
            Clic(frm, "btnBuscar")
            ' The first row after the search is the new service.
            Pantalla.ClicEnFila(Control(Of DataGridView)(frm, "dgvServicios"), 0)
            ' GIFT CARD is the only checked type.
            Assert.Equal({"GIFT CARD"}, Control(Of CheckedListBox)(frm, "clbTipo").CheckedItems.Cast(Of String))
        End Using
    End Sub

    ''' <summary>Ventas → Servicios: un servicio de IVA 10.5, elegido con el ratón, Modificar y Guardar; queda con su IVA.</summary>
    <Fact>
    Public Sub ModificarYGuardarElServicioConservaSuIva()
        BaseDatos.AbrirSesion()
        ' IVA 10.5, the value checked after saving.
        Dim s As New servicio With {.codigo = "IVA", .descripcion = "IVA REDUCIDO " & Now.Ticks, .tipo = "SERVICIO", .aplicable = "CLIENTE", .cuenta_id = 4003, .iva = 10.5D}
        s.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ClsEnumerados.Instancia.lstServicio = Nothing
        Using frm = FrmAdmPresupuestosTests.DelMenu("Servicios")
            Control(Of ToolStripTextBox)(frm, "txtBuscar").Text = s.descripcion
            Clic(frm, "btnBuscar")
            Pantalla.ClicEnFila(Control(Of DataGridView)(frm, "dgvServicios"), 0)
            Clic(frm, "btnModificar")
            ' Saved with no changes made; the IVA must still be 10.5 afterwards.
            Aceptando(Sub() Clic(frm, "btnGuardar"))
        End Using
        Dim guardado As New servicio
        guardado.Fill(s.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(10.5D, guardado.iva)
    End Sub

    ''' <summary>Ventas → Servicios: elegido un servicio de precio fijo y después uno porcentual, Modificar y Guardar; el porcentual
    ''' guarda su propio importe, no el del servicio elegido antes.</summary>
    <Fact>
    Public Sub ElServicioPorcentualGuardaSuImporte()
        BaseDatos.AbrirSesion()
        Dim desc = "PORCENTUAL " & Now.Ticks
        Dim fijo As New servicio With {.codigo = "FIJO", .descripcion = desc & " A", .tipo = "SERVICIO", .aplicable = "CLIENTE", .cuenta_id = 4003, .iva = 21, .importe = 700D}
        fijo.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' porc has price 40 and a percentage of 10, while fijo has 700.
        Dim porc As New servicio With {.codigo = "PORC", .descripcion = desc & " B", .tipo = "SERVICIO", .aplicable = "CLIENTE", .cuenta_id = 4003, .iva = 21, .importe = 40D, .vPorcentajeAdic = 10}
        porc.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ClsEnumerados.Instancia.lstServicio = Nothing
        Using frm = FrmAdmPresupuestosTests.DelMenu("Servicios")
            Control(Of ToolStripTextBox)(frm, "txtBuscar").Text = desc
            Clic(frm, "btnBuscar")
            Dim grilla = Control(Of DataGridView)(frm, "dgvServicios")
            For Each s In {fijo, porc}
                ' fijo is clicked first and porc second, so the form shows porc after having shown
                ' fijo.
                Pantalla.ClicEnFila(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, servicio).id = s.id).Index)
            Next
            Clic(frm, "btnModificar")
            Aceptando(Sub() Clic(frm, "btnGuardar"))
        End Using
        Dim guardado As New servicio
        guardado.Fill(porc.id, ClsVariablesSesion.Instancia.getConn)
        ' 40, porc's own price, and not fijo's 700.
        Assert.Equal(40D, guardado.importe)
    End Sub

    ''' <summary>Con contratos de entidades (parámetro CONTRATOS DE ENTIDADES), el contrato nuevo lleva al titular y a la persona
    ''' agregada, y su relación con el titular queda guardada.</summary>
    <Fact>
    Public Sub LasPersonasDelContratoSeGuardanConSuRelacion()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "TITULAR", .ApeyNom = "TITULAR CON FAMILIA", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim hijo As New cliente With {.nombre = "HIJO", .ApeyNom = "HIJO DEL TITULAR", .iva = "CONSUMIDOR FINAL"}
        hijo.Insert(conn, Nothing)
        ' Same read-then-UPDATE switch as the other parameters, set back to "0" in Finally.
        parametro.GetValor("CONTRATOS DE ENTIDADES", "0", "")
        Dim usar = Sub(valor As String)
                       Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE parametro SET valor = @v WHERE nombre = 'CONTRATOS DE ENTIDADES'", conn)
                           cmd.Parameters.AddWithValue("@v", valor)
                           cmd.ExecuteNonQuery()
                       End Using
                   End Sub
        usar("1")
        Dim nuevo As contrato
        Try
            Using frm As New FrmContratoServicio(cli, ClsVariablesSesion.Instancia)
                frm.Show()
                Dim servicios = Control(Of ComboBox)(frm, "cbxTipoServicio")
                servicios.SelectedItem = servicios.Items.Cast(Of servicio).First(Function(x) x.id = ServicioAbono)
                Control(Of Button)(frm, "btnAgregarServicio").PerformClick()
                ' btnAgregarEntidad is clicked before and again after the person and relation are
                ' chosen.
                Clic(frm, "btnAgregarEntidad_Click")
                ConDialogos(Sub() Clic(frm, "btnBuscarEntidad_Click"), Sub(d)
                                                                                               ' The search dialog returns the child's entity
                                                                                               ' through Tag with OK.
                                                                                               d.Tag = hijo.Entidad
                                                                                               d.DialogResult = DialogResult.OK
                                                                                           End Sub)
                Control(Of ComboBox)(frm, "cbxTipoRelacion").SelectedItem = "FAMILIAR"
                Clic(frm, "btnAgregarEntidad_Click")
                ' 6 plus the time gives a number of its own for this contract.
                Control(Of TextBox)(frm, "txtNroComprobante").Text = "6" & Now.ToString("HHmmss")
                ContratosTests.Aceptando(Sub() Control(Of Button)(frm, "btnGuardar").PerformClick())
                nuevo = DirectCast(frm.Tag, contrato)
            End Using
        Finally
            usar("0")
        End Try
        Dim leido As New contrato
        leido.Fill(nuevo.id, conn)
        ' Sorted so the stored order does not matter: the titular and the child.
        Assert.Equal({cli.id, hijo.id}, leido.lstContratoEntidad.Select(Function(x) x.entidad_id).OrderBy(Function(x) x))
        ' The FAMILIAR relation is stored against the titular's entity id.
        Assert.Equal("FAMILIAR", Assert.Single(relacion.FillListWhere(Of relacion)(Nothing, "entidad_id = @p0", cli.id)).relacion)
    End Sub

    <Fact>
    Public Sub LasFacturasDelLoteSeExportanAExcel()
        Dim cls = ContratoGuardado(1500D)
        ' A timestamped name in the temp folder, deleted once read.
        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath, "contratos" & Now.ToString("HHmmssfff") & ".xlsx")
        Using frm As New FrmFacturarContratos
            frm.Show()
            Control(Of ComboBox)(frm, "cbxPtoVta").SelectedValue = 1
            Control(Of Button)(frm, "btnBuscar").PerformClick()
            ' El diálogo de guardar: se escribe el archivo y se toca Guardar.
            Using t As New Timer With {.Interval = 500}
                AddHandler t.Tick, Sub()
                                       ' Stopped at the first modal form found, so the save dialog
                                       ' is filled only once.
                                       For Each d In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                           t.Stop()
                                           ' The combo whose text ends in .xlsx without a * is the
                                           ' file name box, not the type filter; the Save match
                                           ' below relies on English button text.
                                           d.Controls.OfType(Of ComboBox).Single(Function(c) c.Text.EndsWith(".xlsx") AndAlso Not c.Text.Contains("*")).Text = archivo
                                           d.Controls.OfType(Of Button).Single(Function(b) b.Text = "Save").PerformClick()
                                       Next
                                   End Sub
                t.Start()
                Clic(frm, "ExcelToolStripMenuItem_Click")
            End Using
        End Using
        ' Opens the written workbook to read its worksheet.
        Using paquete As New OfficeOpenXml.ExcelPackage(New IO.FileInfo(archivo))
            Dim hoja = paquete.Workbook.Worksheets(1)
            ' Somewhere from the second row down to the end of the used range, a cell must hold
            ' the client's name.
            Assert.Contains(hoja.Cells(2, 1, hoja.Dimension.End.Row, hoja.Dimension.End.Column).Select(Function(c) Convert.ToString(c.Value)), Function(v) v = cls.Cliente.ApeyNom)
        End Using
        ' Removed after reading.
        IO.File.Delete(archivo)
    End Sub
End Class
