Imports modEntities
Imports modWebServices
Imports Newtonsoft.Json
Imports Xunit

''' <summary>La facturación de las órdenes de la tienda web (ClsZalritix), contra el servidor de stubs/servidores.</summary>
Public Class ZalritixTests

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
        Dim idWeb = New Random().Next(100000, 999999)
        Dim prod As New producto With {.descripcion = "PRODUCTO WEB", .cod_bar = "W" & idWeb}
        prod.setAdicional("id_web", idWeb.ToString)
        prod.Insert(conn, Nothing)
        Dim usuario = Cargar("/users", New With {.firstName = "ANA", .lastName = "WEB", .documentNumber = "30111222", .email = "ana@prueba.com"})
        Dim dir = New With {.userAddressId = usuario, .districtId = 1, .districtName = "CAPITAL", .street = "CALLE 1"}
        Dim orden = Cargar("/orders", New With {.CustomerId = usuario, .CustomerName = "ANA WEB", .orderStatus = "20", .orderDate = Date.Today, .orderTotal = 300,
                                                .paymentMethod = "CTA", .billingAddress = dir, .shippingAddress = dir, .fechaEnvioSeleccionada = Date.Today.ToString("yyyy-MM-dd"), .franjaHoraria = "09-13 hs",
                                                .datosAdicionales = New With {.cartId = 1, .pagoEnLaEntrega = True},
                                                .orderItems = {New With {.productId = idWeb, .productName = "PRODUCTO WEB", .productPrice = 150, .quantity = 2}}})

        Dim errores = ""
        Assert.True(ClsZalritix.FacturarCarrito(api_zalritix.getOrder(orden), False, errores, True))
        BaseDatos.AbrirSesion()
        Dim fac = Assert.Single(factura.FillListbyIdWeb(orden, ClsVariablesSesion.Instancia.getConn))
        Assert.Equal(300D, fac.v_TotalFactura)
        Assert.Equal("CTA CTE", fac.lst_Pago.Single.Forma_pago.tipo)
        Assert.Equal(modWebServices.ClsZalritix.ESTADO_FACTURADA, api_zalritix.getOrder(orden).orderStatus)
        ' Facturarla otra vez reusa la factura que ya tiene.
        Assert.True(ClsZalritix.FacturarCarrito(api_zalritix.getOrder(orden), False, errores, True))
        BaseDatos.AbrirSesion()
        Assert.Single(factura.FillListbyIdWeb(orden, ClsVariablesSesion.Instancia.getConn))
    End Sub
End Class
