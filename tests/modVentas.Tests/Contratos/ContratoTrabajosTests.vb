Imports System.Windows.Forms
Imports modEntities
Imports modVentas
Imports Xunit

''' <summary>Los trabajos sobre un contrato guardado, desde el menú de FrmContrato como los hace el usuario.</summary>
<Collection("BaseDatos")>
Public Class ContratoTrabajosTests

    ''' <summary>FrmContrato abierta desde el menú de la ventana principal, con el contrato elegido en su lista.</summary>
    Friend Shared Function Pantalla(cls As ClsContrato) As Form
        Dim frm = modPermisos.ClsPermisos.loadForm(New FrmContrato, False)
        frm.Show()
        Dim grilla = ContratosTests.Control(Of DataGridView)(frm, "dgvContratos")
        ' Single throws unless exactly one grid row is bound to the contract that ContratoGuardado
        ' saved, so a contract absent from the list fails the test at this point.
        Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, contrato).id = cls.Contrato.id))
        Return frm
    End Function

    ''' <summary>Hace la acción y, en la pantalla del contrato que se abre, hace una vez <paramref name="editar"/> y guarda;
    ''' lo que se pida (FrmIngresar) se contesta con <paramref name="dato"/>.</summary>
    Private Shared Sub EnLaPantallaDelContrato(accion As Action, editar As Action(Of Form), Optional dato As String = "")
        ' hecho makes editar run on the first FrmContratoServicio only; any later one the action
        ' opens is passed over without edits or saving.
        Dim hecho As Boolean = False
        ConDialogos(accion, Sub(d)
                                ' Fuera del Tick, para que el reloj siga contestando los avisos que abre cada botón.
                                If TypeOf d Is modFunciones.FrmIngresar Then
                                    ' The prompt's text box gets the answer first; the Aceptar
                                    ' click is queued with BeginInvoke so it runs after this
                                    ' handler has returned.
                                    Campo(Of TextBox)(d, "txtDato").Text = dato
                                    d.BeginInvoke(Sub() Campo(Of Button)(d, "btnAceptar").PerformClick())
                                End If
                                ' A new-branch dialog is accepted as soon as it appears, with
                                ' whatever its AcceptButton saves by default.
                                If TypeOf d Is modEntidad.FrmClienteSucursalNuevo Then d.AcceptButton.PerformClick()
                                If hecho OrElse TypeOf d IsNot FrmContratoServicio Then Return
                                hecho = True
                                ' Editing and saving are queued on the contract screen itself, so
                                ' they run once that screen processes messages; btnGuardar is
                                ' always pressed after editar, whatever editar changed.
                                d.BeginInvoke(Sub()
                                                  editar(d)
                                                  Control(Of Button)(d, "btnGuardar").PerformClick()
                                              End Sub)
                            End Sub)
    End Sub

    ''' <summary>
    ''' Builds a fresh contrato filled by id from the database, so the assertions see what was
    ''' stored and not the in-memory ClsContrato.
    ''' </summary>
    Private Shared Function Leido(cls As ClsContrato) As contrato
        Dim c As New contrato
        c.Fill(cls.Contrato.id, ClsVariablesSesion.Instancia.getConn)
        Return c
    End Function

    <Fact>
    Public Sub RenovarDaDeBajaElContratoYCreaOtroConSusServicios()
        Dim cls = ContratosTests.ContratoGuardado(800D, 1)
        Using frm = Pantalla(cls)
            ' The renewed contract gets a number made of 8 plus the current time, so it does not
            ' repeat the old contract's number; a repeated number is refused on save, as the
            ' new-contract test in ContratosTests shows.
            EnLaPantallaDelContrato(Sub() Clic(frm, "btnRenovar_Click"), Sub(d) Control(Of TextBox)(d, "txtNroComprobante").Text = "8" & Now.ToString("HHmmss"))
        End Using
        Dim viejo = Leido(cls)
        ' Renewing closes the old contract: its baja date becomes today.
        Assert.Equal(ClsMain.FechaHoy, viejo.fecha_baja.Date)
        ' Among active contracts exactly one belongs to this client, so the renewal left one
        ' vigente contract, not two.
        Dim nuevo = Assert.Single(contrato.FillListByActivos(ClsVariablesSesion.Instancia.getConn), Function(x) x.cliente_id = cls.Cliente.id)
        ' The new contract records the old contract's id, as text, in its additional data.
        Assert.Equal(cls.Contrato.id.ToString, nuevo.getAdicional("contrato_renovado_id"))
        ' The single service line is carried over with its 800 price.
        Assert.Equal(800D, Assert.Single(nuevo.lstContratoServicio).importe)
    End Sub

    <Fact>
    Public Sub ModificarCambiaLaCantidadDelServicioSinDuplicarlo()
        Dim cls = ContratosTests.ContratoGuardado(700D, 1)
        Using frm = Pantalla(cls)
            EnLaPantallaDelContrato(Sub() Clic(frm, "btnModificar_Click"),
                                    Sub(d)
                                        ' La caja de IVA en otra tasa: Modificar la lleva a la de la línea (21).
                                        Control(Of ComboBox)(d, "cbxIva").Text = "27"
                                        ' The menu item loads the stored line into the editing
                                        ' controls; pressing btnAgregarServicio after changing the
                                        ' quantity writes it back.
                                        Clic(d, "ModificarToolStripMenuItem_Click")
                                        Control(Of NumericUpDown)(d, "nudCant").Value = 3
                                        Control(Of Button)(d, "btnAgregarServicio").PerformClick()
                                    End Sub)
        End Using
        ' Single shows the edited line took the place of the stored one instead of being added a
        ' second time; the unit price stays at 700.
        Dim cs = Assert.Single(Leido(cls).lstContratoServicio)
        Assert.Equal(3D, cs.cantidad)
        Assert.Equal(700D, cs.importe)
        Assert.Equal(21D, cs.iva)
    End Sub

    ''' <summary>Modificar: el servicio guardado, cambiada su cantidad y después quitado, se borra al guardar; queda el otro.</summary>
    <Fact>
    Public Sub ElServicioCambiadoYQuitadoSeBorra()
        Dim cls = ContratosTests.ContratoGuardado(700D, 1)
        ' A second line is inserted straight into the database with the same service id, 4000, but
        ' price 300, so the two lines can only be told apart by price.
        Call New contrato_servicio With {.contrato_id = cls.Contrato.id, .servicio_id = 4000, .descripcion = "OTRO", .cantidad = 1, .importe = 300D, .iva = 21}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Using frm = Pantalla(cls)
            EnLaPantallaDelContrato(Sub() Clic(frm, "btnModificar_Click"),
                                    Sub(d)
                                        Clic(d, "ModificarToolStripMenuItem_Click")
                                        Control(Of NumericUpDown)(d, "nudCant").Value = 3
                                        Control(Of Button)(d, "btnAgregarServicio").PerformClick()
                                        ' The line just edited is then removed; since the 700 line
                                        ' was already stored, saving has to delete its row, not
                                        ' merely leave it out.
                                        Clic(d, "btnQuitarServicio")
                                    End Sub)
        End Using
        ' After reloading, only the 300 line is left.
        Assert.Equal(300D, Assert.Single(Leido(cls).lstContratoServicio).importe)
    End Sub

    <Fact>
    Public Sub ModificarSoloImportesGuardaElPrecioYSuLog()
        Dim cls = ContratosTests.ContratoGuardado(700D, 1)
        ' Filled inside editar, before btnGuardar is pressed, so it holds the total the screen
        ' showed after the price change.
        Dim total = ""
        Using frm = Pantalla(cls)
            ' "950" is the value FrmIngresar receives when btnModificarImporte asks for it.
            EnLaPantallaDelContrato(Sub() Clic(frm, "btnModificarImportes_Click"),
                                    Sub(d)
                                        Clic(d, "btnModificarImporte_Click")
                                        total = Control(Of Label)(d, "lblTotal").Text
                                    End Sub, "950")
        End Using
        ' The {0:c} format follows the current culture, so the expected text is built the same way
        ' instead of being written out.
        Assert.Equal(String.Format("Total: {0:c}", 950D), total)
        Assert.Equal(950D, Assert.Single(Leido(cls).lstContratoServicio).importe)
        ' Exactly one log row has tabla 'contrato' and this contract's id, passed as text, as
        ' clave.
        Dim lg = Assert.Single(log.FillListWhere(Of log)(Nothing, "tabla = 'contrato' AND clave = @p0", cls.Contrato.id.ToString))
        ' The log keeps the old price, 700.
        Assert.Contains("Precio Ant.: $700", lg.log)
    End Sub

    <Fact>
    Public Sub CambiarElTitularDejaElContratoConLosDatosDelNuevoYCambiaSusMails()
        Dim cls = ContratosTests.ContratoGuardado(700D, 1)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The contract number is part of the name so each run's new client can be told apart.
        Dim nuevo As New cliente With {.nombre = "NUEVO", .ApeyNom = "NUEVO TITULAR " & cls.Contrato.numero, .iva = "CONSUMIDOR FINAL"}
        nuevo.Insert(conn, Nothing)
        ' The id is kept before the change; both mail assertions pass only when the contract's
        ' client id differs from it, so the change moves the new titular's data onto the
        ' contract's client rather than pointing the contract at this record.
        Dim idNuevo = nuevo.id
        ' One mail per client, each with entidad_id equal to the client id, so after the change
        ' both can be read back by entity.
        Call New mail With {.cliente_id = cls.Cliente.id, .entidad_id = cls.Cliente.id, .mail = "viejo@titular"}.Insert(conn, Nothing)
        Call New mail With {.cliente_id = nuevo.id, .entidad_id = nuevo.id, .mail = "nuevo@titular"}.Insert(conn, Nothing)
        Using frm = Pantalla(cls)
            ConDialogos(Sub() Clic(frm, "btnModificarTitular_Click"), Sub(d)
                                                                          ' The dialog hands back the chosen client in Tag
                                                                          ' with OK, as a client picker would.
                                                                          d.Tag = nuevo
                                                                          d.DialogResult = DialogResult.OK
                                                                      End Sub)
        End Using
        Dim titular As New cliente
        titular.Fill(Leido(cls).cliente_id, conn)
        Assert.Equal(nuevo.ApeyNom, titular.ApeyNom)
        Dim mails = Function(entidad As Integer) mail.FillListWhere(Of mail)(Nothing, "entidad_id = @p0", entidad).Select(Function(m) m.mail)
        ' The mails end up swapped: the contract's client has the new titular's mail and the new
        ' titular's own record has the old one.
        Assert.Equal({"nuevo@titular"}, mails(titular.id))
        Assert.Equal({"viejo@titular"}, mails(idNuevo))
    End Sub

    <Fact>
    Public Sub LaSuscripcionPayperticQuedaEnElClienteYSeLimpia()
        Dim cls = ContratosTests.ContratoGuardado(700D, 1)
        ' Each call fills a new cliente, so the stored value is read again from the database after
        ' every menu action.
        Dim adhesion = Function()
                           Dim c As New cliente
                           c.Fill(cls.Cliente.id, ClsVariablesSesion.Instancia.getConn)
                           Return c.getAdicional("PAYPERTIC_ADHESION_ID")
                       End Function
        Using frm = Pantalla(cls)
            ' The first run creates the subscription and stores its id on the client.
            ConDialogos(Sub() Clic(frm, "GenerarSuscripcionPayperticToolStripMenuItem_Click"), Nothing)
            Assert.NotEmpty(adhesion())
            ' La segunda vez lee la respuesta guardada y copia su enlace.
            ConDialogos(Sub() Clic(frm, "GenerarSuscripcionPayperticToolStripMenuItem_Click"), Nothing)
            ' Removing the subscription clears the stored id.
            ConDialogos(Sub() Clic(frm, "EliminarSuscripcionToolStripMenuItem_Click"), Nothing)
            Assert.Empty(adhesion())
        End Using
    End Sub

    <Fact>
    Public Sub ReimprimirMuestraElContratoEnElFormatoDelPuntoDeVenta()
        Dim cls = ContratosTests.ContratoGuardado(700D, 1)
        Using frm = Pantalla(cls)
            Clic(frm, "btnReimprimirContrato_Click")
        End Using
        ' Last takes the most recently opened viewer, so a viewer left open earlier is not the one
        ' checked.
        Dim visor = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
        Dim rpt = Assert.IsType(Of modReportes.rptContrato)(visor.ReportViewer1.Report)
        ' The report is named CONTRATO followed by the contract number.
        Assert.Equal("CONTRATO " & cls.Contrato.numero, rpt.DocumentName)
        ' Closed here so later tests do not find this viewer among the open forms.
        visor.Close()
    End Sub

    ''' <summary>Con entregas en contratos (parámetro USA ENTREGA EN CONTRATO), la dirección de entrega agregada y la modalidad
    ''' cargadas al modificar el contrato se guardan.</summary>
    <Fact>
    Public Sub LaEntregaDelContratoSeGuardaConSusDias()
        Dim cls = ContratosTests.ContratoGuardado(700D, 1)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The UPDATE below only changes an existing parameter row; the value is read first with
        ' its default "0".
        parametro.GetValor("USA ENTREGA EN CONTRATO", "0", "")
        Dim usar = Sub(valor As String)
                       Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE parametro SET valor = @v WHERE nombre = 'USA ENTREGA EN CONTRATO'", conn)
                           cmd.Parameters.AddWithValue("@v", valor)
                           cmd.ExecuteNonQuery()
                       End Using
                   End Sub
        usar("1")
        ' Finally sets the parameter back to "0" even when the screen steps fail; tests in the
        ' BaseDatos collection run one at a time against the same database, so the flag would
        ' otherwise carry over.
        Try
            Using frm = Pantalla(cls)
                EnLaPantallaDelContrato(Sub() Clic(frm, "btnModificar_Click"),
                                        Sub(d)
                                            ' The new branch this opens is accepted by
                                            ' EnLaPantallaDelContrato's handler for
                                            ' FrmClienteSucursalNuevo.
                                            Control(Of Button)(d, "btnAgregarClienteSuc").PerformClick()
                                            ' The first payment type and the first day are chosen;
                                            ' the saved modalidad is then expected to be the first
                                            ' entry of lstDiasSemana.
                                            Control(Of ComboBox)(d, "cbxTipoPago").SelectedIndex = 0
                                            Control(Of CheckedListBox)(d, "clbDias").SetItemChecked(0, True)
                                            Control(Of TextBox)(d, "txtImporteEntr").Text = "150"
                                            ' btnAgregarEntrega adds the delivery with importe 150
                                            ' before btnGuardar saves the contract.
                                            Control(Of Button)(d, "btnAgregarEntrega").PerformClick()
                                        End Sub)
            End Using
        Finally
            usar("0")
        End Try
        Dim entrega = Assert.Single(Leido(cls).lstContratoEntrega)
        Assert.Equal(150D, entrega.importe)
        Assert.Equal(ClsEnumerados.Instancia.lstDiasSemana.First, entrega.modalidad)
        ' The branch address is read back through the entrega's cliente_sucursal_id.
        Assert.Equal("Calle Ejemplo 100", TablaDB.ClsEntidadAbstract.FillListBy(Of cliente_sucursal)(conn, "id", entrega.cliente_sucursal_id).Single.direccion)
    End Sub

    ''' <summary>Toca el ítem del menú de FrmContrato; la factura que abre se cobra en efectivo y se guarda.</summary>
    Private Shared Sub Facturando(cls As ClsContrato, item As String)
        Using frm = Pantalla(cls)
            Dim hecho = False
            ' A WinForms Timer ticks on the UI thread, including while a modal dialog runs its own
            ' message loop, so it can answer the dialogs the click opens and waits on.
            Using t As New Timer With {.Interval = 300}
                AddHandler t.Tick, Sub()
                                       ' ToList copies the open forms first, because clicking or
                                       ' closing changes Application.OpenForms while it is being
                                       ' walked.
                                       For Each d In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                           If TypeOf d IsNot FrmFacturaExistencia Then
                                               ' Any other modal form is answered with its Yes
                                               ' button when it has one and closed otherwise; the
                                               ' match relies on the English button text.
                                               Dim si = d.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Yes")
                                               If si IsNot Nothing Then si.PerformClick() Else d.Close()
                                           ElseIf Not hecho Then
                                               ' hecho keeps the invoice from being paid twice when
                                               ' a later tick finds it still open.
                                               hecho = True
                                               ' Con otro reloj, para que éste siga contestando los avisos del guardado.
                                               Dim cobrar As New Timer With {.Interval = 50}
                                               AddHandler cobrar.Tick, Sub()
                                                                           ' Stopped on its first tick, so the payment is added
                                                                           ' only once.
                                                                           cobrar.Stop()
                                                                           Dim fac = Campo(Of ClsFacturaVta)(d, "Cls").Factura
                                                                           ' One payment with forma_pago_id 1 for the invoice's
                                                                           ' whole v_TotalFactura, so nothing is left due when
                                                                           ' btnAceptar saves it.
                                                                           fac.lst_Pago.Add(New pago With {.EstadoFila = "N", .Factura = fac, .forma_pago_id = 1, .importe = fac.v_TotalFactura,
                                                                                                           .Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = 1)})
                                                                           Clic(d, "btnAceptar_ButtonClick")
                                                                           ' Si no se guardó, la pantalla se cierra como sin guardar.
                                                                           If d.Visible Then d.Close()
                                                                       End Sub
                                               cobrar.Start()
                                           End If
                                       Next
                                   End Sub
                t.Start()
                ' The timer is started before the click so it is already running when the invoice
                ' and its messages open.
                Clic(frm, item)
            End Using
        End Using
    End Sub

    ''' <summary>Con el contrato conciliado (letra B) o no (letra X, sin IVA en el asiento), con el servicio al 10,5 %.</summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub FacturarLaCuotaDejaElContratoSinCuotasImpagas(conciliado As Boolean)
        Dim cls = ContratosTests.ContratoGuardado(1105D, conciliado:=conciliado, iva:=10.5D)
        ' A contract starting today already owes an installment; without this precondition the
        ' last assertion would prove nothing.
        Assert.True(cls.Contrato.vTieneCuotasImpagas)
        Facturando(cls, "btnFacturarCuota")
        ' One invoice line for the installment, at the contract's 1105.
        Assert.Equal(1105D, Assert.Single(Leido(cls).lstFacturaLinea).precio)
        ' La factura es del cliente del contrato, no de consumidor final.
        Dim fac = Assert.Single(factura.FillListWhere(Of factura)(Nothing, "entidad_id = @p0", cls.Cliente.id))
        Assert.False(fac.vConsumidorFinal)
        ' El IVA del 10,5 % va a la cuenta de IVA débito.
        Assert.Equal(If(conciliado, 105D, 0D), libro_diario.FillListWhere(Of libro_diario)(Nothing, "proceso_id = @p0 AND cuenta_id = 1004", fac.proceso_id).Sum(Function(x) x.haber))
        Assert.False(Leido(cls).vTieneCuotasImpagas)
    End Sub

    <Fact>
    Public Sub FacturarLaGarantiaLaCobraPorElImporteDelContrato()
        Dim cls = ContratosTests.ContratoGuardado(700D, 1)
        Facturando(cls, "btnFacturarGarantia")
        Dim linea = Assert.Single(Leido(cls).lstFacturaLinea)
        ' The line's service is of type GARANTIA and its price is the contract's 700.
        Assert.Equal("GARANTIA", linea.Servicio.tipo)
        Assert.Equal(700D, linea.precio)
        Assert.True(Leido(cls).vTieneGarantiaFacturada)
    End Sub

    <Fact>
    Public Sub PrefacturarLaGarantiaLaDejaPrefacturadaConElContrato()
        Dim cls = ContratosTests.ContratoGuardado(700D, 1)
        ' btnPreGarantia goes through the same dialog handling; the check is on a prefactura line,
        ' not on an invoice.
        Facturando(cls, "btnPreGarantia")
        Assert.True(Leido(cls).vTieneGarantiaPrefacturada)
        Assert.Equal(700D, Assert.Single(prefactura_linea.FillListWhere(Of prefactura_linea)(Nothing, "contrato_id = @p0", cls.Contrato.id)).precio)
    End Sub

    ''' <summary>Con productos en contratos (parámetro CONTRATOS DE PRODUCTOS), los productos prestados del depósito de alquiler
    ''' quedan en el contrato, uno por unidad, y salen del depósito.</summary>
    <Fact>
    Public Sub LosProductosPrestadosQuedanEnElContratoYSalenDelDeposito()
        Dim cls = ContratosTests.ContratoGuardado(700D, 1)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' A timestamped code keeps each run's product distinct.
        Dim prod As New producto With {.cod_bar = "PR" & Now.ToString("HHmmssfff"), .descripcion = "ANDADOR"}
        prod.Insert(conn, Nothing)
        ' Five units in depot 15000; the contract will take two of them.
        Dim pc As New producto_cantidad With {.producto_id = prod.id, .deposito_id = 15000, .cantidad = 5}
        pc.Insert(conn, Nothing)
        parametro.GetValor("CONTRATOS DE PRODUCTOS", "0", "")
        Dim usar = Sub(valor As String)
                       Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE parametro SET valor = @v WHERE nombre = 'CONTRATOS DE PRODUCTOS'", conn)
                           cmd.Parameters.AddWithValue("@v", valor)
                           cmd.ExecuteNonQuery()
                       End Using
                   End Sub
        usar("1")
        Try
            Using frm = Pantalla(cls)
                EnLaPantallaDelContrato(Sub() Clic(frm, "btnModificar_Click"),
                                        Sub(d) ConDialogos(Sub() Clic(d, "btnBuscarProd"), Sub(dlg)
                                                                                                  ' The product dialog returns two units of that stock
                                                                                                  ' row through Tag with OK.
                                                                                                  dlg.Tag = New List(Of npProductoExistencia) From {New npProductoExistencia(pc) With {.cantidad = 2}}
                                                                                                  dlg.DialogResult = DialogResult.OK
                                                                                              End Sub))
            End Using
        Finally
            usar("0")
        End Try
        ' Two rows for the product, one for each unit taken.
        Assert.Equal(2, Leido(cls).lstContratoProductoStk.Where(Function(x) x.producto_id = prod.id).Count)
        ' 5 − 2 leaves 3 units in the depot.
        Assert.Equal(3D, producto_cantidad.FillListWhere(Of producto_cantidad)(Nothing, "producto_id = @p0 AND deposito_id = 15000", prod.id).Sum(Function(x) x.cantidad))
    End Sub
End Class
