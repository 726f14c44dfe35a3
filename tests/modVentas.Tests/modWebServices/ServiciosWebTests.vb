Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Xunit
Imports modEntities
Imports modWebServices

''' <summary>Un intercambio con cada servicio de stubs/servidores, por el cliente del programa (el servidor lo levanta .ci/run).</summary>
Public Class ServiciosWebTests

    ''' <summary>
    ''' Every test gets its own instance, so this runs before each one.
    ''' </summary>
    Public Sub New()
        BaseDatos.AbrirSesion()
        modFiscal.AFIP_Fe_Param.Url = Nothing
    End Sub

    ''' <summary>Carga datos en el servicio (lo que haría la otra parte) en la dirección del parámetro.</summary>
    Private Shared Function Cargar(parametroUrl As String, ruta As String, datos As Object) As JObject
        ' Posts the object as UTF-8 JSON to the base address from the parameter plus the route and
        ' parses the reply. Callers read the created id from the reply.
        Using wc As New WebClient With {.Encoding = Text.Encoding.UTF8}
            wc.Headers(HttpRequestHeader.ContentType) = "application/json"
            Return JObject.Parse(wc.UploadString(parametro.GetValor(parametroUrl, "", "") & ruta, JsonConvert.SerializeObject(datos)))
        End Using
    End Function

    ''' <summary>Corre la prueba con el parámetro en el valor dado, dentro de una transacción que después se deshace.</summary>
    Private Shared Sub ConParametro(nombre As String, valor As String, prueba As Action)
        ' The UPDATE below only changes rows that already exist, so the parameter is read first
        ' with default "0".
        parametro.GetValor(nombre, "0", "")
        ' The parameter change and the test body share the session transaction. The rollback in
        ' Finally undoes them whether the test passes or fails.
        Dim trn = ClsVariablesSesion.Instancia.IniciarTrn
        Try
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand("UPDATE parametro SET valor = @v WHERE nombre = @n", trn.Connection, trn)
                cmd.Parameters.AddWithValue("@v", valor)
                cmd.Parameters.AddWithValue("@n", nombre)
                cmd.ExecuteNonQuery()
            End Using
            prueba()
        Finally
            trn.Rollback()
        End Try
    End Sub

    <Fact>
    Public Sub UnaOrdenDeLaTiendaSeBuscaYQuedaFacturada()
        ' The order is created on the service with status "30" and today's date, so
        ' BuscarOrders("30", today, today) finds it by its Id.
        Dim id = CInt(Cargar("URL API ZALRITIX", "/orders", New With {.CustomerName = "Prueba", .orderStatus = "30", .orderDate = Date.Today, .orderTotal = 1500})("Id"))
        Dim cls As New ClsZalritix
        cls.BuscarOrders("30", Date.Today, Date.Today)
        ClsZalritix.CambiarEstadoOrderFacturada(cls.lstOrder.Single(Function(o) o.Id = id), New factura)
        Assert.Equal(ClsZalritix.ESTADO_FACTURADA, api_zalritix.getOrder(id).orderStatus)
    End Sub

    <Fact>
    Public Sub LosDelicoinsDeLaOrdenSeDevuelvenAlUsuario()
        ' The user starts with 80 delicoins and the order added 50. Sending -50 back should leave
        ' 80 - 50 = 30, which the final call's reply must report.
        Dim usuario = CInt(Cargar("URL API ZALRITIX", "/users", New With {.firstName = "Ana", .delicoins = 80})("Id"))
        Dim orden = CInt(Cargar("URL API ZALRITIX", "/orders", New With {.CustomerId = usuario, .delicoinsSumados = 50, .orderStatus = "40"})("Id"))
        Dim e = api_zalritix.getElvafenOrderId(orden)
        Dim errores = ""
        api_zalritix.SendDelicoinUser(New ent_zalritix.elvafen With {.userId = e.elvafenUser.userId, .elvafen = -e.elvafenUser.elvaFenumados.Value}, errores)
        Assert.Equal("", errores)
        Assert.Equal(30D, CDec(Cargar("URL API ZALRITIX", $"/users/{usuario}/delicoins", New With {.delicoins = 0})("delicoins")))
    End Sub

    <Fact>
    Public Sub ElPagoQRAprobadoSeDevuelve()
        ' El cliente paga el QR desde su teléfono mientras la venta espera.
        Dim url = parametro.GetValor("URL MERCADOPAGO", "", "")
        ' Plays the payer. It checks pending orders up to 50 times, 100 ms apart (about 5
        ' seconds), and pays the last one listed, while GenerarOrdenPago waits for the result.
        Dim telefono = Task.Run(Sub()
                                    Using wc As New WebClient
                                        For i = 1 To 50
                                            Dim pendientes = JArray.Parse(wc.DownloadString(url & "/orders?status=pending"))
                                            If pendientes.Any Then wc.UploadString($"{url}/orders/{pendientes.Last("id")}/pay", "{}") : Exit For
                                            Threading.Thread.Sleep(100)
                                        Next
                                    End Using
                                End Sub)
        Dim msj = ""
        Dim r = mp_pago.GenerarOrdenPago(New factura With {.tipo_factura = "VENTA"}, 1200D, msj)
        ' Wait also rethrows, wrapped in AggregateException, any exception thrown inside the task.
        telefono.Wait()
        Assert.True(r.Status = "approved", msj)
        ' The refund must update the same object, setting its Status to "refunded".
        mp_pago.DevolverPago(r, "prueba")
        Assert.Equal("refunded", r.Status)
    End Sub

    <Fact>
    Public Sub ElCobroPagoTICPorLaAdhesionSeHaceYSeDevuelve()
        Dim cli As New cliente
        ' The adhesion created on the service is stored as an extra value on an unsaved client.
        ' The charge adds its notification to cobros, and the refund must mark that single
        ' notification "refunded".
        cli.setAdicional("PAYPERTIC_ADHESION_ID", CStr(Cargar("URL PAYPERTIC", "/adhesiones", New With {.external_reference = "1"})("id")))
        Dim fac As New factura With {.Cliente = cli, .tipo_factura = "VENTA"}
        Dim cobros As New List(Of paypertic.notificacion_pago)
        Assert.True(paypertic.RealizarPagoDeFactura(fac, New pago With {.importe = 500}, cobros))
        paypertic.RealizarDevolucionPagoFactura(fac, cobros)
        Assert.Equal("refunded", cobros.Single.status)
    End Sub

    <Fact>
    Public Sub LaVentaSumaPuntosEnLaTiendaDePuntos()
        ' A unique email keeps earlier runs from matching. Starting at 10 points, a sale of
        ' 1234.56 must end at 1244, so 1234 points are added and the .56 adds nothing.
        Dim email = $"cliente{Guid.NewGuid:N}@prueba.local"
        Cargar("URL TIENDA DE PUNTOS", "/clientes", New With {.Email = email, .Puntos = 10})
        Dim api As New api_tienda_de_puntos
        Dim msj = ""
        Assert.True(api.BuscarCliente(email, msj))
        api.SumarPuntos(1234.56D, api.ClientResponse.Email, "FCB 0001-00000001", "", "", msj)
        Assert.Equal("", msj)
        Assert.Equal(1244D, api.ClientResponse.Puntos)
    End Sub

    <Fact>
    Public Sub UnPDFSubidoAlServicioDeFotosSeVuelveALeer()
        ConParametro("USA WEBSERVICE FOTOS", "1",
                     Sub()
                         ' A random id in 100000–999999 keeps this photo apart from other runs.
                         ' The three bytes are written with "P" and must come back unchanged in
                         ' fotoReal.
                         Dim id = New Random().Next(100000, 999999)
                         ClsFoto.SetWsFoto(New foto With {.id = id, .foto = {1, 2, 3}}, "P")
                         Dim leida As New foto With {.id = id}
                         ClsFoto.GetWsFotoReal(leida)
                         Assert.Equal(New Byte() {1, 2, 3}, leida.fotoReal)
                     End Sub)
    End Sub

    <Fact>
    Public Sub ElComprobanteEncoladoSeInformaAEcom()
        ConParametro("USA ECOM", "1",
                     Sub()
                         ' A random id keeps the queue row apart from other runs. An empty Motivo
                         ' means the invoice was queued, and after ProcesarVenta its row must be
                         ' ENVIADA with an id_ecom.
                         Dim fac As New factura With {.id = New Random().Next(100000, 999999), .nro_factura = "0001-00000055"}
                         fac.lst_FacturaLinea.Add(New factura_linea With {.cantidad = 1, .precio = 800})
                         Dim conn = ClsVariablesSesion.Instancia.getConn
                         Assert.Equal("", modEcom.ClsAltaEcom.EncolarDesdeFactura(fac, conn, ClsVariablesSesion.Instancia.getTrn).Motivo)
                         modEcom.ClsAltaEcom.ProcesarVenta(fac)
                         Dim alta = ecom_alta.FillListByFactura(fac.id, conn).Single
                         Assert.Equal("ENVIADA", alta.estado)
                         Assert.NotEqual("", alta.id_ecom)
                     End Sub)
    End Sub

    <Fact>
    Public Sub UnSMSSinTelefonoNoSeEnvia()
        Dim msj = ""
        ' Sending to a number succeeds. Sending with an empty number fails and leaves the failure
        ' text in msj.
        Assert.True(modComunicacion.ClsMensajeTexto.EnviarSMS("1155556666", "Su orden está lista.", msj))
        Assert.False(modComunicacion.ClsMensajeTexto.EnviarWhatsApp("", "Su orden está lista.", msj))
        Assert.Contains("No se pudo enviar el mensaje", msj)
    End Sub

    <Fact>
    Public Sub UnMailQuedaEnLaCarpetaDeRecogida()
        ' The pickup folder receives each sent mail as an .eml file. The GUID in the subject
        ' singles out this message among files left by other runs.
        Dim carpeta = parametro.GetValor("MAIL CARPETA RECOGIDA", "", "")
        Dim asunto = "Comprobante " & Guid.NewGuid.ToString("N")
        Dim msj = ""
        Assert.True(modComunicacion.ClsMail.Enviar("cliente@prueba.local", asunto, "Adjuntamos su comprobante.",
                                                   New Dictionary(Of String, Byte()) From {{"factura.pdf", {37, 80, 68, 70}}}, msj), msj)
        Assert.Contains(Directory.GetFiles(carpeta, "*.eml"), Function(f) File.ReadAllText(f).Contains(asunto))
    End Sub

    <Fact>
    Public Sub ElComprobanteEnviadoDesdeLaListaDeFacturasLlegaALaCarpeta()
        ' An email address is registered for the sale's entity, so sending with
        ' permitirSeleccionarMailDest False uses it without asking. The .eml must have the exact
        ' subject line ending in CRLF and an attachment.
        Dim f = ArcaTests.VentaGuardada(7000)
        Call New mail With {.entidad_id = f.entidad_id, .mail = "cliente@prueba.local"}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim cls As New modVentas.ClsFacturaVta With {.Factura = New factura}
        cls.Factura.Fill(f.id, ClsVariablesSesion.Instancia.getConn)
        cls.ImprimirReporteComprobanteVenta(True, False, False, True, permitirSeleccionarMailDest:=False)
        Assert.Contains(Directory.GetFiles(parametro.GetValor("MAIL CARPETA RECOGIDA", "", ""), "*.eml").Select(AddressOf File.ReadAllText),
                        Function(t) t.Contains("Subject: Comprobante " & f.v_PrefijoTipoNro & vbCrLf) AndAlso t.Contains("filename="))
    End Sub

    <Fact>
    Public Sub LaOrdenWebSeFacturaYQuedaFacturadaEnLaTienda()
        ' The product's id_web extra value ties it to the order item whose productId is idWeb.
        Dim idWeb = New Random().Next(100000, 999999)
        Call New producto With {.descripcion = "PRODUCTO WEB", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12), .adicionales = $"id_web={idWeb}"}.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim usuario = CInt(Cargar("URL API ZALRITIX", "/users", New With {.firstName = "Ana", .lastName = "Web"})("Id"))
        Dim dir = New With {.districtId = 1, .street = "CALLE 1"}
        Dim id = CInt(Cargar("URL API ZALRITIX", "/orders", New With {.CustomerId = usuario, .CustomerName = "Ana Web", .orderStatus = "30", .orderDate = Date.Today,
            .orderTotal = 121, .fechaEnvioSeleccionada = Date.Today.ToString("yyyy-MM-dd"), .franjaHoraria = "09 - 13 hs", .shippingAddress = dir, .billingAddress = dir,
            .orderItems = {New With {.productId = idWeb, .productName = "PRODUCTO WEB", .productPrice = 121, .quantity = 1}}})("Id"))
        Dim cls As New ClsZalritix
        cls.BuscarOrders("30", Date.Today, Date.Today)

        ' Invoicing the order must mark it facturada on the service. The local invoice found by
        ' the order id must then have a non-empty fe_cae.
        Assert.True(modVentas.ClsZalritix.FacturarCarrito(cls.lstOrder.Single(Function(o) o.Id = id), False, "", True, False))
        Assert.Equal(ClsZalritix.ESTADO_FACTURADA, api_zalritix.getOrder(id).orderStatus)
        Assert.NotEqual("", factura.FillListbyIdWeb(id, ClsVariablesSesion.Instancia.getConn).Single.getAdicional("fe_cae"))
    End Sub
End Class
