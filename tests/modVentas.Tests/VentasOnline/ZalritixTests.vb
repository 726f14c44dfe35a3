Imports modEntities
Imports modWebServices
Imports Newtonsoft.Json
Imports Xunit

''' <summary>La facturación de las órdenes de la tienda web (ClsZalritix), contra el servidor de stubs/servidores.</summary>
Public Class ZalritixTests

    ''' <summary>
    ''' Cargar serializes datos to JSON and POSTs it (UploadString's default method) to the API base
    ''' read from the "URL API ZALRITIX" parameter plus ruta. It then parses the reply as a JSON
    ''' object and returns its "Id" field as an integer. The tests use that id as CustomerId, as
    ''' userAddressId and as the order number that is invoiced. A failed request throws out of the
    ''' test.
    ''' </summary>
    Private Shared Function Cargar(ruta As String, datos As Object) As Integer
        Using wc As New Net.WebClient With {.Encoding = Text.Encoding.UTF8}
            wc.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
            Return CInt(Linq.JObject.Parse(wc.UploadString(parametro.GetValor("URL API ZALRITIX", "", "") & ruta, JsonConvert.SerializeObject(datos)))("Id"))
        End Using
    End Function

    <Fact>
    Public Sub UnaOrdenPendienteDePagoSeFacturaEnCuentaCorriente()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' Random.Next excludes its upper bound, so the id falls in 100000–999998. The same number
        ' is stored as the product's "id_web" and sent as the order item's productId, which is how
        ' the order line reaches this product.
        Dim idWeb = New Random().Next(100000, 999999)
        Dim prod As New producto With {.descripcion = "PRODUCTO WEB", .cod_bar = "W" & idWeb}
        prod.setAdicional("id_web", idWeb.ToString)
        prod.Insert(conn, Nothing)
        ' The id the server returns for the new user is the customer of every order below and the
        ' userAddressId of both addresses.
        Dim usuario = Cargar("/users", New With {.firstName = "ANA", .lastName = "WEB", .documentNumber = "30111222", .email = "ana@prueba.com"})
        Dim dir = New With {.userAddressId = usuario, .districtId = 1, .districtName = "CAPITAL", .street = "CALLE 1"}
        ' The item is 2 × 150, which makes the orderTotal of 300 that the invoice total is later
        ' checked against.
        Dim orden = Cargar("/orders", New With {.CustomerId = usuario, .CustomerName = "ANA WEB", .orderStatus = "20", .orderDate = Date.Today, .orderTotal = 300,
                                                .paymentMethod = "CTA", .billingAddress = dir, .shippingAddress = dir, .fechaEnvioSeleccionada = Date.Today.ToString("yyyy-MM-dd"), .franjaHoraria = "09-13 hs",
                                                .datosAdicionales = New With {.cartId = 1, .pagoEnLaEntrega = True},
                                                .orderItems = {New With {.productId = idWeb, .productName = "PRODUCTO WEB", .productPrice = 150, .quantity = 2}}})

        ' La pantalla de carritos busca las órdenes pendientes de pago y factura la elegida.
        Using frm As New FrmAdmCarritosZalritix
            frm.Show()
            ' "20" is the same status given to the order above, so the search is expected to list
            ' it in dgvOrdenes.
            CType(Ctl(frm, "cbxEstado"), ComboBox).SelectedValue = "20"
            CType(Ctl(frm, "btnBuscar"), Button).PerformClick()
            Dim grilla = CType(Ctl(frm, "dgvOrdenes"), DataGridView)
            ' Single fails the test unless the new order appears exactly once in the grid's first
            ' column. Setting CurrentCell selects that row for btnFacturar.
            grilla.CurrentCell = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) CInt(r.Cells(0).Value) = orden).Cells(0)
            ' The click goes through Respuestas.Responder, so invoicing runs through the screen's
            ' own button instead of a direct ClsZalritix call.
            Respuestas.Responder(Sub() CType(Ctl(frm, "btnFacturar"), Button).PerformClick())
        End Using
        ' A session is opened again before each read-back, here and after every later invoicing
        ' call.
        BaseDatos.AbrirSesion()
        ' FillListbyIdWeb looks up invoices by the web order id. Assert.Single requires exactly
        ' one and hands it back for the checks that follow.
        Dim fac = Assert.Single(factura.FillListbyIdWeb(orden, ClsVariablesSesion.Instancia.getConn))
        Assert.Equal(300D, fac.v_TotalFactura)
        Assert.Equal("CTA CTE", fac.lst_Pago.Single.Forma_pago.tipo)
        ' Invoicing also writes back to the server: a fresh getOrder must now report
        ' ESTADO_FACTURADA instead of "20".
        Assert.Equal(modWebServices.ClsZalritix.ESTADO_FACTURADA, api_zalritix.getOrder(orden).orderStatus)
        ' Facturarla otra vez reusa la factura que ya tiene.
        Dim errores = ""
        ' This call gets a newly fetched copy of the already invoiced order. It must return True,
        ' and the next Single proves that no second invoice was created.
        Assert.True(ClsZalritix.FacturarCarrito(api_zalritix.getOrder(orden), False, errores, True))
        BaseDatos.AbrirSesion()
        Assert.Single(factura.FillListbyIdWeb(orden, ClsVariablesSesion.Instancia.getConn))

        ' Una orden con un producto que no existe no se factura y queda pendiente.
        Dim mala = Cargar("/orders", New With {.CustomerId = usuario, .CustomerName = "ANA WEB", .orderStatus = "20", .orderTotal = 10, .billingAddress = dir, .shippingAddress = dir,
                                               .datosAdicionales = New With {.cartId = 2}, .orderItems = {New With {.productId = -1, .productName = "NO EXISTE", .productPrice = 10, .quantity = 1}}})
        ' productId -1 is never given to any product here, so FacturarCarrito must return False,
        ' leave no invoice and keep the order at "20" on the server.
        Assert.False(ClsZalritix.FacturarCarrito(api_zalritix.getOrder(mala), False, errores, True))
        BaseDatos.AbrirSesion()
        Assert.Empty(factura.FillListbyIdWeb(mala, ClsVariablesSesion.Instancia.getConn))
        Assert.Equal("20", api_zalritix.getOrder(mala).orderStatus)
    End Sub

    <Fact>
    Public Sub LasOrdenesPendientesSeFacturanTodasJuntas()
        BaseDatos.AbrirSesion()
        ' Same setup as the first test, with its own random id so this run's product and order
        ' items match each other.
        Dim idWeb = New Random().Next(100000, 999999)
        Dim prod As New producto With {.descripcion = "PRODUCTO WEB", .cod_bar = "W" & idWeb}
        prod.setAdicional("id_web", idWeb.ToString)
        prod.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim usuario = Cargar("/users", New With {.firstName = "EVA", .lastName = "WEB", .documentNumber = "30111333", .email = "eva@prueba.com"})
        Dim dir = New With {.userAddressId = usuario, .districtId = 1, .districtName = "CAPITAL", .street = "CALLE 2"}
        ' Pendiente de pago va a cuenta corriente; la pagada con un medio que no es una forma de pago no se factura.
        Dim ordenes = {"20", "30"}.Select(Function(est) Cargar("/orders", New With {.CustomerId = usuario, .CustomerName = "EVA WEB", .orderStatus = est, .orderDate = Date.Today,
                                                .orderTotal = 150, .paymentMethod = "QR", .billingAddress = dir, .shippingAddress = dir, .fechaEnvioSeleccionada = Date.Today.ToString("yyyy-MM-dd"),
                                                .franjaHoraria = "09-13 hs", .datosAdicionales = New With {.cartId = 3, .pagoEnLaEntrega = True, .medioDePagoEnLaEntrega = "BilleteraVirtual"},
                                                .orderItems = {New With {.productId = idWeb, .productName = "PRODUCTO WEB", .productPrice = 150, .quantity = 1}}})).ToList

        ' Only the two orders created above are asserted, so any other pending orders the server
        ' holds do not affect the result.
        ClsZalritix.FacturarCarritosPendientes("")
        BaseDatos.AbrirSesion()
        ' ordenes(0) is the order created with "20" and ordenes(1) the one created with "30", in
        ' the array's order. ToList ran both POSTs once; without it each ordenes(i) would re-run
        ' the lazy Select and create new orders.
        Assert.Equal(150D, Assert.Single(factura.FillListbyIdWeb(ordenes(0), ClsVariablesSesion.Instancia.getConn)).v_TotalFactura)
        Assert.Equal(modWebServices.ClsZalritix.ESTADO_FACTURADA, api_zalritix.getOrder(ordenes(0)).orderStatus)
        Assert.Empty(factura.FillListbyIdWeb(ordenes(1), ClsVariablesSesion.Instancia.getConn))
        ' The "30" order paid with "BilleteraVirtual" keeps its status on the server and gets no
        ' invoice.
        Assert.Equal("30", api_zalritix.getOrder(ordenes(1)).orderStatus)
    End Sub
End Class
