Imports System.Reflection
Imports modEntities
Imports Xunit

''' <summary>La pantalla de venta frente al servicio de factura electrónica, y lo que ofrece al cobrar, autorizar y guardar.</summary>
Public Class FacturaExistenciaGuardarTests
    ''' <summary>
    ''' These flags let reflection reach private instance methods of the form, such as
    ''' ActualizarLineas and CalcularDiferencia.
    ''' </summary>
    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    ''' <summary>
    ''' Random point-of-sale numbers and promotion descriptions make clashes unlikely between runs
    ''' on the same database.
    ''' </summary>
    Private Shared ReadOnly _azar As New Random

    Private Shared Sub Llamar(frm As Object, metodo As String)
        ' Handler names map to the control Clic presses: "btnReintentarArca_Click" becomes
        ' "btnReintentarArca".
        FacturaExistenciaTests.Clic(frm, metodo.Replace("_Click", ""))
    End Sub

    ''' <summary>Atiende los mensajes hasta que se cumple la condición (la consulta a ARCA corre en segundo plano).</summary>
    Private Shared Sub Esperar(condicion As Func(Of Boolean))
        ' After 20 seconds the loop gives up without failing. The caller's next assertion then
        ' reports the condition that was not met.
        Dim limite = Date.Now.AddSeconds(20)
        While Not condicion() AndAlso Date.Now < limite
            ' Pumping messages lets the background ARCA query update the form. The short sleep
            ' keeps the loop from spinning.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>Un punto de venta electrónico propio de la sucursal, con su controlador de ARCA.</summary>
    Private Shared Function PtoVtaElectronico(adicionales As String) As pto_vta
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' Next(1000, 9999) gives 1000 through 9998. Callers pass extra settings starting with a
        ' comma, for example ",TIPO_REPORTE=FE A4,envia_mail=1".
        Dim pv As New pto_vta With {.sucursal_id = 1, .nro = _azar.Next(1000, 9999), .descripcion = "PV ELECTRONICO", .conciliado = True, .fiscal = True, .orden = 99,
                                    .adicionales = "COMPROBANTE=FACTURA,TIPO_FACTURA=E" & adicionales}
        pv.Insert(conn, Nothing)
        ' The fiscal record with marca ARCA ties the new point of sale to the electronic invoice
        ' service.
        Call New fiscal With {.marca = "ARCA", .pto_vta_id = pv.id, .nombre = "FACTURA ELECTRONICA"}.Insert(conn, Nothing)
        ' The cached list of the branch's points of sale is cleared so that the form opened next
        ' loads it again and includes the new point.
        ClsEnumerados.Instancia.lstPtoVtaSucursal = Nothing
        Return pv
    End Function

    ''' <summary>La pantalla de factura oficial en el punto de venta dado, con el número que propone ARCA.</summary>
    Private Shared Function Abrir(pv As pto_vta, Optional cli As cliente = Nothing) As FrmFacturaExistencia
        ' An official sale (third argument True), with the given client, or none.
        Dim frm = FacturaExistenciaTests.BajoLaPrincipal(New FrmFacturaExistencia("FACTURA", True, True, cli, True, Nothing, "", False))
        FacturaExistenciaTests.Mostrar(frm)
        Dim cbx As ComboBox = Campo(frm, "cbxPtoVta")
        ' Selecting the point of sale is what starts the ARCA query for it.
        cbx.SelectedItem = CType(cbx.DataSource, List(Of pto_vta)).Find(Function(x) x.id = pv.id)
        ' El estado puede venir de la consulta del punto anterior: se espera también el número que propone el elegido.
        Esperar(Function() CType(Campo(frm, "estadoArcaActual"), modFiscal.EstadoArca) = modFiscal.EstadoArca.Conectado AndAlso IsNumeric(CType(Campo(frm, "txtNroFact"), TextBox).Text))
        Return frm
    End Function

    Private Shared Sub PagarEnEfectivo(frm As FrmFacturaExistencia)
        ' Pays the whole current total in cash (payment form 1), written with two decimals, for
        ' example 90 → "90.00".
        FacturaExistenciaTests.Cobrar(frm, 1, CType(Campo(frm, "Cls"), ClsFacturaVta).Factura.v_TotalFactura.ToString("0.00"))
    End Sub

    <Fact>
    Public Sub ElPuntoDeVentaSeConsultaEnArcaYSeReintentaSinConexion()
        BaseDatos.AbrirSesion()
        ' A second point of sale is created first so the test can switch to it later, once the
        ' service is unreachable.
        Dim otro = PtoVtaElectronico("")
        Dim frm = Abrir(PtoVtaElectronico(""))
        Dim txt As TextBox = Campo(frm, "txtNroFact")
        Dim reintentar As Button = Campo(frm, "btnReintentarArca")
        Assert.Equal(modFiscal.EstadoArca.Conectado, CType(Campo(frm, "estadoArcaActual"), modFiscal.EstadoArca))
        Dim propuesto = txt.Text
        ' The number ARCA proposes has eight digits.
        Assert.Matches("^\d{8}$", propuesto)
        ' The retry button only shows when the point of sale is not connected.
        Assert.False(reintentar.Visible)

        ' Nothing listens on port 1 of the local machine, so every ARCA query fails from here on.
        modFiscal.AFIP_Fe_Param.Url = "http://127.0.0.1:1/wsfev1/service.asmx"
        Try
            ' Al elegir otro punto de venta sin conexión queda sin número y se ofrece reintentar.
            Dim cbx As ComboBox = Campo(frm, "cbxPtoVta")
            cbx.SelectedItem = CType(cbx.DataSource, List(Of pto_vta)).Find(Function(x) x.id = otro.id)
            ' The failed query runs in the background, so the test waits for the state to change.
            Esperar(Function() CType(Campo(frm, "estadoArcaActual"), modFiscal.EstadoArca) = modFiscal.EstadoArca.SinConexion)
            Assert.True(reintentar.Visible)
            Assert.Equal("", txt.Text)
            ' El reintento sin conexión avisa y ofrece pasar a otro punto de venta: el usuario se queda en éste.
            Dim avisado = False
            ' The answer function marks that a message appeared and answers No, so the user is not
            ' moved to another point of sale.
            Dim avisos = FacturaExistenciaTests.Respondiendo(Sub()
                                         Llamar(frm, "btnReintentarArca_Click")
                                         Esperar(Function() avisado)
                                     End Sub, Function(f)
                                                  avisado = True
                                                  Return DialogResult.No
                                              End Function)
            Assert.Equal(modFiscal.EstadoArca.SinConexion, CType(Campo(frm, "estadoArcaActual"), modFiscal.EstadoArca))
            Assert.Contains(avisos, Function(a) a.Contains("No se pudo conectar con Arca"))
        Finally
            ' The address override is reset in Finally so that a failed assertion does not leave
            ' later steps pointing at the dead address.
            modFiscal.AFIP_Fe_Param.Url = Nothing
        End Try
        ' Con el servicio de vuelta, el reintento propone el número.
        Dim otros = FacturaExistenciaTests.Respondiendo(Sub()
                                    Llamar(frm, "btnReintentarArca_Click")
                                    Esperar(Function() IsNumeric(txt.Text))
                                End Sub, Function(f) DialogResult.No)
        ' The messages shown become the failure text if no number was proposed.
        Assert.True(Text.RegularExpressions.Regex.IsMatch(txt.Text, "^\d{8}$"), String.Join(" | ", otros))
        Assert.False(reintentar.Visible)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub LaFacturaOficialSeNumeraEnArcaSeImprimeYSeEnviaPorMail()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "OFICIAL", .ApeyNom = "CLIENTE FACTURA OFICIAL", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' A random address lets the test pick its own mail out of the shared pickup folder.
        Dim dir = Guid.NewGuid.ToString("N").Substring(0, 10) & "@cliente.local"
        Call New mail With {.entidad_id = cli.id, .mail = dir}.Insert(conn, Nothing)
        ' The extra settings choose the A4 electronic report and turn on sending by mail.
        Dim pv = PtoVtaElectronico(",TIPO_REPORTE=FE A4,envia_mail=1")
        Dim frm = Abrir(pv, cli)
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Dim propuesto = CType(Campo(frm, "txtNroFact"), TextBox).Text
        ' One unit at 100, so with the 10% promotion the total becomes 90.
        FacturaExistenciaTests.LineaDeProducto(cls.Factura, 100D, 1)
        ' The private ActualizarLineas is invoked so the form takes in the line added directly to
        ' the invoice before the promotion is applied.
        frm.GetType.GetMethod("ActualizarLineas", Flags).Invoke(frm, Nothing)
        ' Con una promoción general del 10%, que la factura oficial admite.
        Dim desc = "PROMO OFICIAL " & _azar.Next(1000000, 9999999)
        Dim prom As New promocion With {.descripcion = desc, .fecha_inicio = Today.AddDays(-1)}
        prom.Insert(conn, Nothing)
        Call New promocion_linea With {.promocion_id = prom.id, .descripcion = desc, .tipo = "PORCENTAJE", .descuento = 10D}.Insert(conn, Nothing)
        ' Dialogs other than the promotion picker are answered OK. In the picker, the test types
        ' the promotion's description and presses Aceptar, and returns Nothing so the dialog is
        ' left to close itself.
        FacturaExistenciaTests.Respondiendo(Sub() FacturaExistenciaTests.Clic(frm, "btnPromocion"),
                                            Function(f)
                                                If Not TypeOf f Is modStock.DlgPromocion Then Return DialogResult.OK
                                                CType(Campo(f, "txtBuscar"), TextBox).Text = desc
                                                CType(Campo(f, "btnAceptar"), Button).PerformClick()
                                                Return Nothing
                                            End Function)
        Assert.Equal(90D, Math.Round(cls.Factura.v_TotalFactura, 2))
        PagarEnEfectivo(frm)
        ' The mail pickup folder is created in case it does not exist yet, so the message with the
        ' PDF can be written there.
        Dim carpeta = parametro.GetValor("MAIL CARPETA RECOGIDA", "", "")
        IO.Directory.CreateDirectory(carpeta)

        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() FacturaExistenciaTests.Guardar(frm),
                                 Function(f) If(f.Controls.OfType(Of TextBox).Any AndAlso Not TypeOf f Is modFunciones.FrmIngresar, DialogResult.OK, DialogResult.Yes))
        Dim guardada As New factura
        Assert.True(guardada.FillByfactura(cls.Factura.id, conn), String.Join(" | ", avisos))
        ' The saved number is the point of sale's vNro joined by a hyphen to the eight digits ARCA
        ' proposed.
        Assert.Equal(pv.vNro & "-" & propuesto, guardada.nro_factura)
        Assert.False(String.IsNullOrEmpty(guardada.v_CAE))
        ' El comprobante queda a la vista para imprimirlo, y el mail con el PDF para el cliente.
        Dim impresa = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last(Function(r) r.ReportViewer1.Report IsNot Nothing)
        Dim libro = TryCast(impresa.ReportViewer1.Report, Telerik.Reporting.ReportBook)
        ' A ReportBook holds several reports, and its first one is checked. Otherwise the report
        ' itself is checked.
        Dim rpt = If(libro Is Nothing, CType(impresa.ReportViewer1.Report, Telerik.Reporting.Report), libro.Reports.First)
        Assert.Equal(guardada.v_CAE, rpt.ReportParameters("CAE").Value)
        ' Only pickup files that mention this client's address count, so mail from other tests is
        ' ignored.
        Dim mails = IO.Directory.GetFiles(carpeta).Select(Function(x) IO.File.ReadAllText(x)).Where(Function(x) x.Contains(dir)).ToList
        ' Assert.Single requires exactly one such mail, and it must carry a PDF part.
        Assert.Contains("application/pdf", Assert.Single(mails))
        ' Report windows are closed so that later tests pick out only their own.
        For Each r In Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).ToList : r.Dispose() : Next
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub LaVentaEnElPuntoDeVentaFiscalSeImprimeEnLaImpresoraYVaAlLoteAbierto()
        ' Una impresora nueva (último cierre Z 0): el lote abierto que le sigue es el 1 de la Hasar del punto de venta 0020.
        Environment.SetEnvironmentVariable("FISCALPRINTERLIB_DIR", IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N")))
        BaseDatos.AbrirSesion()
        ' Abrir only reads the id, so a bare pto_vta with id 20000 is enough to select that
        ' existing point of sale.
        Dim frm = Abrir(New pto_vta With {.id = 20000})
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        ' El agua mineral de la existencia (con su IVA), escrita y elegida en el buscador.
        frm.txtCodigoProducto.Text = "7790000002000"
        ' The search dialog is accepted through its AcceptButton, which picks the product found
        ' for the barcode typed above.
        Pantalla.ConDialogos(Sub() FacturaExistenciaTests.Clic(frm, "btnBuscarProductoStk"), Sub(d) CType(d.AcceptButton, Button).PerformClick())
        PagarEnEfectivo(frm)
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() FacturaExistenciaTests.Guardar(frm))
        Dim guardada As New factura
        Assert.True(guardada.FillByfactura(cls.Factura.id, ClsVariablesSesion.Instancia.getConn), String.Join(" | ", avisos))
        ' With no earlier Z close, the first invoice on the printer is number 1.
        Assert.Equal(1, New modFiscal.ClsFiscal().getUltimoNroFactura(guardada))
        ' The sale's fiscal lot line points to lot 20000.
        Assert.Equal(20000, guardada.FiscalLoteLinea.fiscal_lote_id)
        frm.Dispose()
    End Sub

    ''' <summary>La pantalla de una venta de prueba (no conciliada) con una línea del precio dado.</summary>
    Private Shared Function VentaDePrueba(precio As Decimal, ByRef cls As ClsFacturaVta) As FrmFacturaExistencia
        Dim cli As New cliente With {.nombre = "PRUEBA", .ApeyNom = "CLIENTE VENTA DE PRUEBA", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' A test sale (third argument False) for a new client of its own.
        Dim frm = FacturaExistenciaTests.BajoLaPrincipal(New FrmFacturaExistencia("FACTURA", True, False, cli, True, Nothing, "", False))
        FacturaExistenciaTests.Respondiendo(Sub() frm.Show())
        cls = Campo(frm, "Cls")
        FacturaExistenciaTests.AgregarDeLaExistencia(frm, precio)
        Return frm
    End Function

    Friend Shared Sub CambiarParametro(nombre As String, valor As String)
        ' GetValor is called first with the new value as its default. The UPDATE then only changes
        ' a row that already exists for sucursal 0.
        parametro.GetValor(nombre, valor, "")
        Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE parametro SET valor = @valor WHERE nombre = @nombre AND sucursal_id = 0", ClsVariablesSesion.Instancia.getConn)
            cmd.Parameters.AddWithValue("@valor", valor)
            cmd.Parameters.AddWithValue("@nombre", nombre)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub LaVentaDeGiftCardsMuestraLasTarjetasEmitidas()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim c As New cuenta With {.descripcion = "GIFT CARDS A CANJEAR", .acobrar = 1002, .ingreso = 1003, .moneda_id = 1}
        c.Insert(conn, Nothing)
        Dim serv As New servicio With {.codigo = "GC" & c.id, .descripcion = "GIFT CARD", .tipo = "GIFT CARD", .aplicable = "CLIENTE", .cuenta_id = c.id, .iva = 0}
        serv.Insert(conn, Nothing)
        ' The cached service list is cleared so that the new gift card service is loaded again.
        ClsEnumerados.Instancia.lstServicio = Nothing
        CambiarParametro("GIFT CARD ACTIVO", "1")
        CambiarParametro("GIFT CARD SERVICIO EMISION", CStr(serv.id))
        Try
            Dim cls As ClsFacturaVta = Nothing
            Dim frm = VentaDePrueba(100D, cls)
            Dim fl As New factura_linea With {.EstadoFila = "N", .Factura = cls.Factura, .moneda_id = 1, .Servicio = serv, .servicio_id = serv.id,
                                              .descripcion = serv.descripcion, .cantidad = 2, .precio = 500D}
            cls.Factura.lst_FacturaLinea.Add(fl)
            PagarEnEfectivo(frm)
            Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() FacturaExistenciaTests.Guardar(frm), Function(f) DialogResult.Yes)
            Assert.True(cls.Factura.id > 0, String.Join(" | ", avisos))
            ' The saved messages must include the count of cards issued.
            Assert.True(avisos.Contains("Gift Cards (2)"), String.Join(" | ", avisos))
            ' Each card issued is stored against the invoice line that sold it.
            Assert.Equal(2, gift_card.FillListByFacturaLinea(fl.id, conn).Count)
            frm.Dispose()
        Finally
            ' The parameters are switched back off in Finally so later sales do not issue gift
            ' cards.
            CambiarParametro("GIFT CARD ACTIVO", "0")
            CambiarParametro("GIFT CARD SERVICIO EMISION", "0")
        End Try
    End Sub

    <Fact>
    Public Sub ElPagoConTarjetaYSuVueltoSaldanLaVenta()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim tar As New tarjeta With {.nombre = "VISA PRUEBA"}
        tar.Insert(conn, Nothing)
        Dim plan As New tarjeta_cobro With {.tarjeta_id = tar.id, .plan = "1 CUOTA", .cuota = 1, .activo = True}
        plan.Insert(conn, Nothing)
        Dim cls As ClsFacturaVta = Nothing
        Dim frm = VentaDePrueba(100D, cls)
        Dim total = cls.Factura.v_TotalFactura
        Dim mensajes As New List(Of String)
        ' El pago con tarjeta por más del total; primero sin importe, que el formulario rechaza.
        FacturaExistenciaTests.Respondiendo(Sub() Llamar(frm, "btnAgregarPago_Click"),
                    Function(f)
                        If Not TypeOf f Is modTesoreria.FrmPago Then Return DialogResult.Yes
                        Dim cbxFP As ComboBox = Campo(f, "cbxFormaPago"), cbxPlan As ComboBox = Campo(f, "cbxPlanTarjeta"), txt As TextBox = Campo(f, "txtImporte")
                        cbxFP.SelectedItem = CType(cbxFP.DataSource, List(Of forma_pago)).Find(Function(x) x.id = 3)
                        cbxPlan.SelectedItem = CType(cbxPlan.DataSource, List(Of tarjeta_cobro)).Find(Function(x) x.id = plan.id)
                        txt.Text = If(mensajes.Count = 0, "", (total + 50D).ToString("0.00"))
                        Llamar(f, "btnAceptar_Click")
                        ' The form's message is recorded after each Aceptar, to check both the
                        ' rejection and the later success.
                        mensajes.Add(CType(Campo(f, "lblMensaje"), Label).Text)
                        Return Nothing
                    End Function)
        ' The first Aceptar is rejected for lacking an amount, and the second shows no message.
        Assert.Equal({"Ingrese un importe mayor a cero.", ""}, mensajes)
        Assert.Equal(plan.id, Assert.Single(cls.Factura.lst_Pago).PagoTarjeta.tarjeta_cobro_id)
        ' CalcularDiferencia gives −50 because 50 more than the total was paid.
        Assert.Equal(-50D, CDec(frm.GetType.GetMethod("CalcularDiferencia", Flags).Invoke(frm, Nothing)))

        ' El vuelto en efectivo devuelve el excedente.
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Llamar(frm, "btnVuelto_Click"),
                                 Function(f)
                                     If Not TypeOf f Is modTesoreria.FrmPago Then Return DialogResult.Yes
                                     ' The change form is accepted as proposed.
                                     Llamar(f, "btnAceptar_Click")
                                     Return Nothing
                                 End Function)
        ' After 50 of change is given back, nothing is owed either way.
        Assert.Equal(0D, CDec(frm.GetType.GetMethod("CalcularDiferencia", Flags).Invoke(frm, Nothing)))
        avisos = FacturaExistenciaTests.Respondiendo(Sub() FacturaExistenciaTests.Guardar(frm), Function(f) DialogResult.Yes)
        Dim guardada As New factura
        Assert.True(guardada.FillByfactura(cls.Factura.id, conn), String.Join(" | ", avisos))
        ' Two payments are saved: the card payment and the change.
        Assert.Equal(2, guardada.lst_Pago.Count)
        ' The payments add up to the sale: total + 50 − 50.
        Assert.Equal(total, guardada.vTotalPagos)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub VendedorYListaDePreciosSeCambianConAutorizacion()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' La lista general (la de por defecto en una base nueva) y otra con 10 % menos.
        Dim general As New lista_precio With {.nombre = "LISTA GENERAL"}
        general.Insert(conn, Nothing)
        Dim lp As New lista_precio With {.nombre = "LISTA MAYORISTA"}
        ' The percentage setting of −10 makes this list 10% cheaper than the base price.
        lp.setAdicional("porcentaje", "-10")
        lp.Insert(conn, Nothing)
        Try
            Dim cls As ClsFacturaVta = Nothing
            Dim frm = VentaDePrueba(100D, cls)
            Dim cbxVendedor As ComboBox = Campo(frm, "cbxVendedor"), cbxLP As ComboBox = Campo(frm, "cbxListaPrecios")
            Dim dtp As Control = Campo(frm, "dtpFecha"), txtNro As Control = Campo(frm, "txtNroFact")

            Assert.False(cbxVendedor.Enabled)
            ' The vendedor combo stays disabled until this authorization is given.
            Llamar(frm, "pbxAutorizarVendedor_Click")
            Assert.True(cbxVendedor.Enabled)
            ' Vendedor 2 is later saved as the invoice's usuario_id.
            cbxVendedor.SelectedValue = 2
            Assert.False(cbxLP.Enabled)
            Llamar(frm, "btnAutorizarLP_Click")
            Assert.True(cbxLP.Enabled)
            ' Choosing the cheaper list reprices the existing line: 100 − 10% = 90.
            cbxLP.SelectedValue = lp.id
            Assert.Equal(90D, cls.Factura.lst_FacturaLinea.Single.precio)
            ' La fecha y el número se desbloquean y vuelven a bloquear.
            Dim fechaAntes = dtp.Enabled, nroAntes = txtNro.Enabled
            Llamar(frm, "pbxAutorizarModFecha_Click")
            Llamar(frm, "pbxAutorizarNroFactura_Click")
            Assert.Equal({Not fechaAntes, Not nroAntes}, {dtp.Enabled, txtNro.Enabled})
            Llamar(frm, "pbxAutorizarModFecha_Click")
            Llamar(frm, "pbxAutorizarNroFactura_Click")
            Assert.Equal({fechaAntes, nroAntes}, {dtp.Enabled, txtNro.Enabled})

            PagarEnEfectivo(frm)
            Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() FacturaExistenciaTests.Guardar(frm), Function(f) DialogResult.Yes)
            Dim guardada As New factura
            Assert.True(guardada.FillByfactura(cls.Factura.id, conn), String.Join(" | ", avisos))
            Assert.Equal(2, guardada.usuario_id)
            Assert.Equal(90D, guardada.lst_FacturaLinea.Single.precio)
            frm.Dispose()
        Finally
            ' Sin listas, las demás ventas no piden elegir una.
            general.Delete(conn, Nothing)
            lp.Delete(conn, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub LaVentaSumaPuntosAlClienteDeLaTiendaDePuntos()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim cli As New cliente With {.nombre = "PUNTOS", .ApeyNom = "CLIENTE CON PUNTOS", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        ' A unique email identifies the client both in the database and in the points store.
        Dim email = $"puntos{Guid.NewGuid:N}@cliente.local"
        Call New mail With {.entidad_id = cli.id, .mail = email}.Insert(conn, Nothing)
        Using wc As New Net.WebClient With {.Encoding = Text.Encoding.UTF8}
            wc.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
            ' The client is registered in the points store with 0 points, so any balance found
            ' afterwards comes from this sale.
            wc.UploadString(parametro.GetValor("URL TIENDA DE PUNTOS", "", "") & "/clientes", Newtonsoft.Json.JsonConvert.SerializeObject(New With {.Email = email, .Puntos = 0}))
        End Using
        ' The points store is switched on only for this test and switched off again in Finally.
        CambiarParametro("USA TIENDA DE PUNTOS", "1")
        Try
            Dim cls As ClsFacturaVta = Nothing
            Dim frm = VentaDePrueba(100D, cls)
            ' El cliente elegido en la pantalla.
            FacturaExistenciaTests.Respondiendo(Sub() Llamar(frm, "btnBuscarCliente_Click"),
                        Function(f)
                            ' The search dialog returns the client through its Tag with an OK
                            ' answer.
                            f.Tag = cli
                            Return DialogResult.OK
                        End Function)
            PagarEnEfectivo(frm)
            Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() FacturaExistenciaTests.Guardar(frm), Function(f) DialogResult.Yes)
            Assert.True(cls.Factura.id > 0, String.Join(" | ", avisos))
            Assert.Equal(cli.id, cls.Factura.entidad_id)
            Dim api As New modWebServices.api_tienda_de_puntos
            Assert.True(api.BuscarCliente(email, ""))
            ' After a cash sale of 100, the client's balance in the store is 100 points.
            Assert.Equal(100D, api.ClientResponse.Puntos)
            frm.Dispose()
        Finally
            CambiarParametro("USA TIENDA DE PUNTOS", "0")
        End Try
    End Sub
End Class
