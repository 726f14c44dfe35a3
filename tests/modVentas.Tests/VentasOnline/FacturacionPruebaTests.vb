Imports modEntities
Imports modWebServices
Imports Newtonsoft.Json
Imports Xunit

''' <summary>La facturación masiva de las órdenes web en prueba (no oficial) y oficial, hasta su asiento contable.</summary>
Public Class FacturacionPruebaTests

    ''' <summary>
    ''' Posts the JSON serialization of datos to the configured API base URL plus ruta, and returns
    ''' the "Id" field of the JSON response as an integer.
    ''' </summary>
    Private Shared Function Cargar(ruta As String, datos As Object) As Integer
        Using wc As New Net.WebClient With {.Encoding = Text.Encoding.UTF8}
            wc.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
            Return CInt(Linq.JObject.Parse(wc.UploadString(parametro.GetValor("URL API ZALRITIX", "", "") & ruta, JsonConvert.SerializeObject(datos)))("Id"))
        End Using
    End Function

    <Fact>
    Public Sub LasOrdenesPendientesEnPruebaYOficialesSeFacturanConSuAsientoBalanceado()
        BaseDatos.AbrirSesion()
        ' A random six-digit id (100000 to 999998, since the upper bound of Next is exclusive)
        ' keeps the product's barcode and web id apart from earlier runs.
        Dim idWeb = New Random().Next(100000, 999999)
        Dim prod As New producto With {.descripcion = "PRODUCTO WEB PRUEBA", .cod_bar = "WP" & idWeb}
        ' The order items below refer to this product through productId = idWeb, so the invoicing
        ' step can match web lines to this product.
        prod.setAdicional("id_web", idWeb.ToString)
        prod.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Dim usuario = Cargar("/users", New With {.firstName = "LUZ", .lastName = "WEB", .documentNumber = "30111444", .email = "luz@prueba.com"})
        ' The same address object serves as both billing and shipping address, and is tied to the
        ' user id the API returned.
        Dim dir = New With {.userAddressId = usuario, .districtId = 1, .districtName = "CAPITAL", .street = "CALLE 3"}
        ' Pago en la entrega sin medio que pida conciliar: queda en prueba; con billetera virtual: oficial.
        Dim ordenes = {"", "BilleteraVirtual"}.Select(Function(medio) Cargar("/orders", New With {.CustomerId = usuario, .CustomerName = "LUZ WEB", .orderStatus = "20",
                                                .orderDate = Date.Today, .orderTotal = 242, .paymentMethod = "CTA", .billingAddress = dir, .shippingAddress = dir,
                                                .fechaEnvioSeleccionada = Date.Today.ToString("yyyy-MM-dd"), .franjaHoraria = "09-13 hs",
                                                .datosAdicionales = New With {.cartId = 4, .pagoEnLaEntrega = True, .medioDePagoEnLaEntrega = medio},
                                                .orderItems = {New With {.productId = idWeb, .productName = "PRODUCTO WEB PRUEBA", .productPrice = 121, .quantity = 2}}})).ToList
        ' Una franja con sólo las horas ("09-13") también se factura, con la entrega hasta las 13.
        Dim otra = Cargar("/orders", New With {.CustomerId = usuario, .CustomerName = "LUZ WEB", .orderStatus = "20", .orderDate = Date.Today, .orderTotal = 121,
                                               .paymentMethod = "CTA", .billingAddress = dir, .shippingAddress = dir, .fechaEnvioSeleccionada = Date.Today.ToString("yyyy-MM-dd"), .franjaHoraria = "09-13",
                                               .datosAdicionales = New With {.cartId = 5, .pagoEnLaEntrega = True}, .orderItems = {New With {.productId = idWeb, .productName = "PRODUCTO WEB PRUEBA", .productPrice = 121, .quantity = 1}}})

        ' One call invoices every pending order at once; afterwards the test opens a new session
        ' before reading the results back.
        ClsZalritix.FacturarCarritosPendientes("")
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        For Each orden In ordenes
            ' Each web order must produce exactly one invoice, found by the order's web id.
            Dim fac = Assert.Single(factura.FillListbyIdWeb(orden, conn))
            ' Only the second order, paid with the virtual wallet, may be conciliado; the one with
            ' an empty payment method stays as a test invoice.
            Assert.Equal(orden = ordenes(1), fac.conciliado)
            ' Invoicing also moves the order in the API to the invoiced status.
            Assert.Equal(modWebServices.ClsZalritix.ESTADO_FACTURADA, api_zalritix.getOrder(orden).orderStatus)
            ' The journal lines of an invoice are found through the invoice's proceso_id.
            Dim asiento = TablaDB.ClsEntidadAbstract.FillListWhere(Of libro_diario)(conn, "proceso_id = @p0", fac.proceso_id)
            ' 242 is 2 units × 121; total debits and total credits must both equal it, so the
            ' entry balances.
            Assert.Equal(242D, asiento.Sum(Function(x) x.debe))
            ' With 21% VAT included, 242 / 1.21 = 200 net, which leaves 42 of VAT credited on the
            ' official invoice.
            Assert.Equal(242D, asiento.Sum(Function(x) x.haber))
            ' Sólo la oficial lleva el IVA de la venta.
            Assert.Equal(If(fac.conciliado, 42D, 0D), asiento.Where(Function(x) x.cuenta_id = impuesto.getCuentaId("IVA", "DEBITO", 21)).Sum(Function(x) x.haber))
        Next

        ' The order whose time slot is only "09-13" must still yield a single invoice.
        Dim facOtra = Assert.Single(factura.FillListbyIdWeb(otra, ClsVariablesSesion.Instancia.getConn))
        ' The delivery order is matched by invoice number and customer, and its end time must take
        ' the 13 from the slot.
        Assert.Equal(13, Assert.Single(TablaDB.ClsEntidadAbstract.FillListWhere(Of orden_entrega)(Nothing, "nro_factura = @p0 AND entidad_id = @p1", facOtra.nro_factura, facOtra.entidad_id)).vHoraHastaAdic.Hour)
    End Sub
End Class
