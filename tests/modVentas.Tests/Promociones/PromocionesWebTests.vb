Imports Xunit
Imports modVentas

''' <summary>El cálculo de promociones en la web ERP (stubs/servidores), por ClsPromocionesWeb y el pase de sesión firmado.</summary>
Public Class PromocionesWebTests
    <Fact>
    Public Sub LaWebBonificaLaLineaDeLaFacturaConSuPromocion()
        BaseDatos.AbrirSesion()
        Using wc As New Net.WebClient
            wc.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
            wc.UploadString(modEntities.parametro.GetValor("URL ERP WEB", "", "") & "/promociones", "{""productoId"":777,""porcentaje"":10,""promocionLineaId"":5}")
        End Using
        Dim lineas As New List(Of ClsPromocionesWeb.LineaBase) From {New ClsPromocionesWeb.LineaBase With {.Clave = "1", .ProductoId = 777, .Cantidad = 2, .Precio = 100}}
        Dim r = ClsPromocionesWeb.CalcularFactura(1, lineas, {1})
        Assert.True(r.Ok, r.Mensaje)
        Assert.Equal(20D, r.Lineas.Single.Bonificacion)
        Assert.Equal(10D, CDec(Val(r.Lineas.Single.Adicionales("porcentaje_promocion<dec>"))))
    End Sub
End Class
