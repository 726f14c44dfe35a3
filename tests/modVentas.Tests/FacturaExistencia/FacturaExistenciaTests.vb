Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>La pantalla de venta como la abren las listas de facturas y presupuestos: cargar, cobrar y guardar.</summary>
Public Class FacturaExistenciaTests
    ''' <summary>
    ''' Binding flags used to read a dialog's msgbox_text field.
    ''' </summary>
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    ''' <summary>
    ''' One shared Random, so barcodes made one after another in a run do not repeat the same seed.
    ''' </summary>
    Private Shared ReadOnly _azar As New Random

    ''' <summary>Ejecuta la acción respondiendo Sí a cada diálogo que abre; devuelve los textos de los avisos.</summary>
    Friend Shared Function Respondiendo(accion As Action) As List(Of String)
        ' Default answers: every dialog other than FrmIngresar is answered Yes. A prompt gets
        ' "PRUEBA" if it is still empty and is accepted with its own button. Returning Nothing
        ' leaves that prompt's DialogResult untouched.
        Return Respondiendo(accion, Function(f)
                                        If f.GetType.Name <> "FrmIngresar" Then Return DialogResult.Yes
                                        ' Lo que se pide (un motivo) se contesta con un texto.
                                        Dim txt As TextBox = Campo(f, "txtDato")
                                        ' A prompt that already shows a value keeps it.
                                        If txt.Text = "" Then txt.Text = "PRUEBA"
                                        CType(Campo(f, "btnAceptar"), Button).PerformClick()
                                        Return Nothing
                                    End Function)
    End Function

    ''' <summary>Ejecuta la acción; cada diálogo que se abre se contesta con lo que devuelve responder (Nothing: ya contestado). Devuelve sus textos.</summary>
    Friend Shared Function Respondiendo(accion As Action, responder As Func(Of Form, DialogResult?)) As List(Of String)
        ' Every 200 ms, each open modal form is recorded and passed to responder. Nothing
        ' remembers which forms were seen, so a form still open at the next tick is recorded and
        ' answered again.
        Dim avisos As New List(Of String)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   ' ToList takes a snapshot, because answering a form closes it
                                   ' and changes Application.OpenForms while it is being looped
                                   ' over.
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       avisos.Add(If(f.GetType.GetField("msgbox_text", Flags)?.GetValue(f), f.Text))
                                       Dim r = responder(f)
                                       If r.HasValue Then f.DialogResult = r.Value
                                   Next
                               End Sub
            ' Started before the action, since the action blocks until its dialogs close and the
            ' ticks must run inside that wait.
            t.Start()
            accion()
        End Using
        Return avisos
    End Function

    ''' <summary>Hace clic en Guardar, como el usuario: sólo guarda si la pantalla lo habilitó.</summary>
    Friend Shared Sub Guardar(frm As FrmFacturaExistencia)
        ' The screen's save button is named btnAceptar, and Pantalla.Clic does nothing when it is
        ' disabled.
        Clic(frm, "btnAceptar")
    End Sub

    ''' <summary>Hace clic en el botón, menú o imagen de la pantalla con ese nombre, como el usuario (nada si no está habilitado).</summary>
    Friend Shared Sub Clic(frm As Object, nombre As String)
        Pantalla.Clic(frm, nombre)
    End Sub

    ''' <summary>La pantalla como la abren el menú y las listas: hija de la ventana principal.</summary>
    Friend Shared Function BajoLaPrincipal(frm As FrmFacturaExistencia) As FrmFacturaExistencia
        ' loadForm returns the form as a general type, so it is cast back to the sale screen.
        Return CType(modPermisos.ClsPermisos.loadForm(frm, False), FrmFacturaExistencia)
    End Function

    ''' <summary>
    ''' Muestra la pantalla contestando lo que pide al abrir: sin cliente, el buscador de clientes, que se deja sin elegir
    ''' (o que contesta responder).
    ''' </summary>
    Friend Shared Function Mostrar(frm As FrmFacturaExistencia, Optional responder As Func(Of Form, DialogResult?) = Nothing) As List(Of String)
        ' Shows the screen, then pumps messages until tmrAbrir stops, so the work the screen
        ' defers to that timer, such as the client finder, is finished before returning. The 20 ms
        ' sleep keeps the loop from spinning.
        Dim abrir As Action = Sub()
                                  frm.Show()
                                  Dim tmr As Timer = Campo(frm, "tmrAbrir")
                                  While tmr.Enabled
                                      Application.DoEvents()
                                      Threading.Thread.Sleep(20)
                                  End While
                              End Sub
        ' Without a responder, the default Yes or "PRUEBA" answers apply.
        Return If(responder Is Nothing, Respondiendo(abrir), Respondiendo(abrir, responder))
    End Function

    ''' <summary>
    ''' Adds to fac a line for a new product with its own account and rubro, 2 units by default, at
    ''' the given price and VAT 21. The product's barcode is "FE" plus seven random digits, from
    ''' 1000000 to 9999999.
    ''' </summary>
    Friend Shared Function LineaDeProducto(fac As factura, precio As Decimal, Optional cantidad As Decimal = 2) As factura_linea
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cuenta With {.descripcion = "VENTAS RUBRO", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim r As New rubro With {.descripcion = "RUBRO FACTURA", .cuenta_id = c.id}
        r.Insert(conn, Nothing)
        Dim p As New producto With {.cod_bar = "FE" & _azar.Next(1000000, 9999999), .descripcion = "PRODUCTO FACTURA", .precio_vta = precio, .rubro_id = r.id}
        p.Insert(conn, Nothing)
        Dim fl As New factura_linea With {.EstadoFila = "N", .Factura = fac, .moneda_id = 1, .Producto = p, .producto_id = p.id, .descripcion = p.descripcion,
                                          .cod_bar = p.cod_bar, .deposito_id = 1, .cantidad = cantidad, .precio = precio, .iva = 21}
        fac.lst_FacturaLinea.Add(fl)
        Return fl
    End Function

    <Fact>
    Public Sub FacturarAlConsumidorFinalConPagoEnEfectivo()
        BaseDatos.AbrirSesion()
        ' With no client, the screen opens the client finder, which the default answers leave
        ' without a choice.
        Dim frm = BajoLaPrincipal(New FrmFacturaExistencia("FACTURA", True, False, Nothing))
        Dim avisos = Mostrar(frm)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        AgregarDeLaExistencia(frm, 100D)

        ' The first save has no payments: nothing is saved (id 0), and the error provider marks
        ' the payments grid with "Faltan pagos.".
        avisos = Respondiendo(Sub() Guardar(frm))
        Assert.Equal(0, cls.Factura.id)
        Assert.True("Faltan pagos." = CType(Campo(frm, "erpFormasPago"), ErrorProvider).GetError(Campo(frm, "dgvPago")), String.Join(" | ", avisos))

        ' The total is typed as text with two decimals, as a user would enter it.
        Cobrar(frm, 1, cls.Factura.v_TotalFactura.ToString("0.00"))
        avisos = Respondiendo(Sub() Guardar(frm))
        Assert.True(cls.Factura.id > 0, String.Join(" | ", avisos))
        Dim guardada As New factura
        Assert.True(guardada.Fill(cls.Factura.id, ClsVariablesSesion.Instancia.getConn))
        ' The payments saved add up to exactly the invoice total.
        Assert.Equal(cls.Factura.v_TotalFactura, guardada.vTotalPagos)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub PresupuestarAUnClienteGuardaElPresupuestoConSusLineas()
        BaseDatos.AbrirSesion()
        Dim cli As New cliente With {.nombre = "PRESUPUESTO", .ApeyNom = "CLIENTE PRESUPUESTADO", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim frm As FrmFacturaExistencia = Nothing
        ' The screen is both created and shown under Respondiendo, so any dialog raised at
        ' creation or on opening gets answered.
        Respondiendo(Sub()
                         frm = BajoLaPrincipal(New FrmFacturaExistencia(cli, False, "PRESUPUESTO"))
                         frm.Show()
                     End Sub)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        AgregarDeLaExistencia(frm, 80D)

        Dim avisos = Respondiendo(Sub() Guardar(frm))
        Assert.True(cls.Presupuesto.id > 0, String.Join(" | ", avisos))
        Dim guardado As New presupuesto
        Assert.True(guardado.Fill(cls.Presupuesto.id, ClsVariablesSesion.Instancia.getConn))
        Assert.Equal(cli.id, guardado.entidad_id)
        ' One pick from the existence search adds one unit, so the saved line has quantity 1.
        Assert.Equal(1D, Assert.Single(guardado.lstPresupuestoLinea).cantidad)
        ' El mensaje de éxito se cierra con su Aceptar.
        Dim mje = Application.OpenForms.OfType(Of modFunciones.FrmConfirmar).Last
        Pantalla.Pulsar(mje.AcceptButton)
        Assert.False(mje.Visible)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub ElClienteElegidoMuestraSuDeudaYSuSucursalYElPieSeElige()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "DEUDOR", .ApeyNom = "CLIENTE DEUDOR", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Call New cliente_sucursal With {.cliente_id = cli.id, .direccion = "SAN MARTIN 123"}.Insert(conn, Nothing)
        ' En cuenta corriente: 300 vencidos ayer, 200 que vencen el mes que viene y un pago de 100.
        For Each l In {New libro_diario With {.debe = 300D, .vencimiento = ClsMain.FechaHoy.AddDays(-1)},
                       New libro_diario With {.debe = 200D, .vencimiento = ClsMain.FechaHoy.AddMonths(1)}, New libro_diario With {.haber = 100D}}
            ' The same client, account, date and currency are set on all three entries.
            l.entidad_id = cli.id : l.cuenta_id = 1002 : l.fecha = ClsMain.FechaHoy : l.moneda_id = 1
            l.Insert(conn, Nothing)
        Next
        Dim frm = BajoLaPrincipal(New FrmFacturaExistencia("FACTURA", True, False, Nothing, True, Nothing, "", False))
        ' Al abrir, en el buscador de clientes se elige el deudor.
        Mostrar(frm, Function(f)
                         f.Tag = cli
                         Return DialogResult.OK
                     End Function)
        Assert.Equal("CLIENTE DEUDOR", CType(Campo(frm, "lblDatosCliente"), Label).Text)
        ' Overdue debt is 300 − 100 = 200, the payment applied against the overdue amount. Debt
        ' still to fall due is the 200 due next month.
        Assert.Equal(200D.ToString("N2"), CType(Campo(frm, "lblDeudaVencida"), Label).Text)
        Assert.Equal(200D.ToString("N2"), CType(Campo(frm, "lblDeudaAVencer"), Label).Text)
        Assert.Equal("SAN MARTIN 123", CType(Campo(frm, "cbxSucursalCliente"), ComboBox).Text)
        Dim pie As ComboBox = Campo(frm, "cbxPie")
        pie.SelectedIndex = pie.FindStringExact("ENTREGA POR REPARTO")
        ' Choosing a footer in the combo updates vPieAdic on the invoice model.
        Assert.Equal("ENTREGA POR REPARTO", CType(Campo(frm, "Cls"), ClsFacturaVta).Factura.vPieAdic)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub LaPrefacturaCobradaSeGuardaConSusLineas()
        BaseDatos.AbrirSesion()
        Dim cli As New cliente With {.nombre = "PREFACTURA", .ApeyNom = "CLIENTE PREFACTURADO", .iva = "CONSUMIDOR FINAL", .cuil = "20-12345678-6"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim frm = BajoLaPrincipal(New FrmFacturaExistencia("PREFACTURA", True, False, cli, True, Nothing, "", False))
        Respondiendo(Sub() frm.Show())
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        AgregarDeLaExistencia(frm, 60D)
        ' The 60 sale is paid with 60 in cash.
        Cobrar(frm, 1, "60")

        Dim avisos = Respondiendo(Sub() Guardar(frm))
        Assert.True(cls.Prefactura.id > 0, String.Join(" | ", avisos))
        Dim guardada As New prefactura
        Assert.True(guardada.Fill(cls.Prefactura.id, ClsVariablesSesion.Instancia.getConn))
        Assert.Equal(cli.id, guardada.entidad_id)
        Assert.Equal(1D, Assert.Single(guardada.lst_PrefacturaLinea).cantidad)
        ' La prefactura impresa al guardar muestra su línea y su total.
        Using visor = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
            Dim rpt As Telerik.Reporting.Report = visor.ReportViewer1.Report
            Assert.Equal(1, CType(rpt.DataSource, DataTable).Rows.Count)
            ' The printed prefactura has one data row, and its Total parameter is 60.
            Assert.Equal(60D, CDec(rpt.ReportParameters("Total").Value))
        End Using
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub LasUtilidadesAgrupanLasLineasDelMismoProducto()
        BaseDatos.AbrirSesion()
        Dim fac As New factura
        ' Two lines of the same product: 2 units at 50, plus 1 more unit below.
        Dim fl = LineaDeProducto(fac, 50D)
        fac.lst_FacturaLinea.Add(New factura_linea With {.EstadoFila = "N", .Factura = fac, .Producto = fl.Producto, .producto_id = fl.producto_id,
                                                         .descripcion = fl.descripcion, .cod_bar = fl.cod_bar, .cantidad = 1, .precio = 50D})
        Using frm As New FrmUtilidadesPresupuesto(fac.lst_FacturaLinea)
            frm.Show()
            Dim fila = Assert.Single(CType(Campo(frm, "dgvLineas"), DataGridView).Rows.Cast(Of DataGridViewRow))
            ' The two lines are grouped into one row of 3 units, and the profit label shows 3 × 50
            ' = 150.
            Assert.Equal(3D, CType(fila.DataBoundItem, ClsUtilidades.utilidades_presupuesto).cant)
            Assert.Contains("150", CType(Campo(frm, "lblUtilidad"), Label).Text)
        End Using
    End Sub

    ''' <summary>Un producto nuevo con 10 unidades en existencia, que se escribe y se elige en el buscador de existencias de la pantalla.</summary>
    Friend Shared Function AgregarDeLaExistencia(frm As FrmFacturaExistencia, precio As Decimal) As producto
        ' LineaDeProducto is used only to create the product; its throwaway invoice is discarded.
        ' Ten units go into warehouse 1.
        Dim p = LineaDeProducto(New factura, precio).Producto
        producto_cantidad.ActualizarStkCantidad(ClsVariablesSesion.Instancia.getConn, Nothing, p.id, 10D, 1)
        frm.txtCodigoProducto.Text = p.cod_bar
        ' With the barcode already typed, the search opens the existence dialog. It is accepted
        ' with its default button, which picks one unit; any other dialog is answered Yes.
        Respondiendo(Sub() frm.btnBuscarProductoStk.PerformClick(),
                     Function(f)
                         If Not TypeOf f Is modStock.DlgProductoExistencias Then Return DialogResult.Yes
                         CType(f.AcceptButton, Button).PerformClick()
                         Return Nothing
                     End Function)
        Return p
    End Function

    ''' <summary>Agrega un pago en el diálogo de pagos: la forma de pago y el importe (el cheque, con banco y número).</summary>
    Friend Shared Sub Cobrar(frm As FrmFacturaExistencia, formaPagoId As Integer, importe As String)
        ' In the payment dialog the payment form is chosen by id and the amount is typed. The bank
        ' and cheque number are filled for every payment form, so the same helper serves for a
        ' cheque.
        Respondiendo(Sub() frm.btnAgregarPago2.PerformClick(),
                     Function(f)
                         If Not TypeOf f Is modTesoreria.FrmPago Then Return DialogResult.Yes
                         Dim cbx As ComboBox = Campo(f, "cbxFormaPago")
                         ' The item is looked up in the combo's own data source, since
                         ' SelectedItem must be one of its objects.
                         cbx.SelectedItem = CType(cbx.DataSource, List(Of forma_pago)).Find(Function(x) x.id = formaPagoId)
                         CType(Campo(f, "txtImporte"), TextBox).Text = importe
                         CType(Campo(f, "txtBanco"), TextBox).Text = "BANCO PRUEBA"
                         CType(Campo(f, "txtNroCheque"), TextBox).Text = "123456"
                         CType(f.AcceptButton, Button).PerformClick()
                         Return Nothing
                     End Function)
    End Sub

    ''' <summary>La venta de prueba al cliente, abierta bajo la ventana principal.</summary>
    Private Shared Function AbrirVenta(cli As cliente) As FrmFacturaExistencia
        ' Opens a sale for the client under the main window and waits until the screen's opening
        ' work is finished.
        Dim frm = BajoLaPrincipal(New FrmFacturaExistencia("FACTURA", True, False, cli, True, Nothing, "", False))
        Mostrar(frm)
        Return frm
    End Function

    ''' <summary>Una venta como la hace el usuario: dos productos de la existencia, efectivo y cheque que saldan el total, y Guardar.</summary>
    <Fact>
    Public Sub LaVentaDeDosProductosCobradaEnEfectivoYChequeSeGuardaConGuardar()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "GUARDAR", .ApeyNom = "CLIENTE GUARDAR", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim frm = AbrirVenta(cli)
        ' Sin líneas no hay qué guardar.
        Dim btnGuardar As ToolStripSplitButton = Campo(frm, "btnAceptar")
        ' With no lines, the save button is disabled; after the first product is added it is
        ' enabled.
        Assert.False(btnGuardar.Enabled)
        Dim prods = {AgregarDeLaExistencia(frm, 100D), AgregarDeLaExistencia(frm, 50D)}
        Assert.True(btnGuardar.Enabled)
        ' 100 en efectivo y los 50 que faltan con un cheque.
        Cobrar(frm, 1, "100")
        Cobrar(frm, 4, "50")
        Dim avisos = Respondiendo(Sub() Guardar(frm))
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Dim guardada As New factura
        Assert.True(guardada.FillByfactura(cls.Factura.id, conn), String.Join(" | ", avisos))
        Assert.Equal(cli.id, guardada.entidad_id)
        Assert.Equal(prods.Select(Function(p) p.id), guardada.lst_FacturaLinea.Select(Function(l) l.producto_id))
        ' The amounts are sorted in descending order so the check does not depend on the order the
        ' payments were saved.
        Assert.Equal({100D, 50D}, guardada.lst_Pago.Select(Function(p) p.importe).OrderByDescending(Function(x) x))
        ' Each product started with 10 units and sold one, leaving 9.
        Assert.All(prods, Sub(p) Assert.Equal(9D, ClsFacturaVtaTests.Existencia(p.id)))
        Dim asiento = TablaDB.ClsEntidadAbstract.FillListBy(Of libro_diario)(conn, "proceso_id", guardada.proceso_id)
        Assert.NotEmpty(asiento)
        ' The sale's entry must balance: total debits equal total credits.
        Assert.Equal(asiento.Sum(Function(l) l.debe), asiento.Sum(Function(l) l.haber))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub LaLineaMovidaYLaQuitadaQuedanAsiAlGuardar()
        BaseDatos.AbrirSesion()
        Dim frm = AbrirVenta(Nothing)
        ' Three lines at 10, 20 and 30, in that order.
        Dim prods = {AgregarDeLaExistencia(frm, 10D), AgregarDeLaExistencia(frm, 20D), AgregarDeLaExistencia(frm, 30D)}
        Dim dgv As DataGridView = Campo(frm, "dgvLineas")
        ' La tercera sube al segundo lugar y la primera se quita.
        Pantalla.Elegir(dgv, dgv.Rows(2))
        CType(Campo(frm, "btnArriba"), Button).PerformClick()
        Pantalla.Elegir(dgv, dgv.Rows(0))
        ' The removal confirmation is answered Yes.
        Respondiendo(Sub() Clic(frm, "btnEliminarLinea"))
        Cobrar(frm, 1, "50")
        Dim avisos = Respondiendo(Sub() Guardar(frm))
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Dim guardada As New factura
        Assert.True(guardada.FillByfactura(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
        ' The saved lines keep the order on screen: the third product first, then the second.
        Assert.Equal({prods(2).id, prods(1).id}, guardada.lst_FacturaLinea.Select(Function(l) l.producto_id))
        frm.Dispose()
    End Sub
End Class
