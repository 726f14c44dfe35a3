Imports Xunit
Imports modVentas

''' <summary>El cálculo de promociones en la web ERP (stubs/servidores), por ClsPromocionesWeb y el pase de sesión firmado.</summary>
Public Class PromocionesWebTests
    <Fact>
    Public Sub LaWebBonificaLaLineaDeLaFacturaConSuPromocion()
        BaseDatos.AbrirSesion()
        ' A promotion of 10 percent for product 777, line id 5, is posted as JSON to the
        ' /promociones path under the URL held in the "URL ERP WEB" parameter, so the calculation
        ' has a promotion to apply.
        Using wc As New Net.WebClient
            wc.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
            wc.UploadString(modEntities.parametro.GetValor("URL ERP WEB", "", "") & "/promociones", "{""productoId"":777,""porcentaje"":10,""promocionLineaId"":5}")
        End Using
        ' One line of 2 units at 100 gives 200, so a 10 percent promotion makes a bonificacion of
        ' 20.
        Dim lineas As New List(Of ClsPromocionesWeb.LineaBase) From {New ClsPromocionesWeb.LineaBase With {.Clave = "1", .ProductoId = 777, .Cantidad = 2, .Precio = 100}}
        Dim r = ClsPromocionesWeb.CalcularFactura(1, lineas, {1})
        ' r.Mensaje is the assertion message, so a failed call shows the reason the web gave.
        Assert.True(r.Ok, r.Mensaje)
        Assert.Equal(20D, r.Lineas.Single.Bonificacion)
        ' The percentage comes back as text under the key with the "<dec>" suffix, and Val
        ' followed by CDec turns it into 10.
        Assert.Equal(10D, CDec(Val(r.Lineas.Single.Adicionales("porcentaje_promocion<dec>"))))
    End Sub

    ''' <summary>Con el cálculo en la web encendido, la línea que se agrega al pedido vuelve bonificada con la promoción de la web.</summary>
    <Fact>
    Public Sub LaLineaDelPedidoTomaLaPromocionDeLaWeb()
        BaseDatos.AbrirSesion()
        Dim conn = modEntities.ClsVariablesSesion.Instancia.getConn
        ' A new client with a branch and a new product give the order its own ids, so the posted
        ' promotion applies only to this product.
        Dim cli As New modEntities.cliente With {.nombre = "PROMO", .ApeyNom = "CLIENTE PROMO WEB", .iva = "CONSUMIDOR FINAL"}
        cli.Insert(conn, Nothing)
        Dim cs As New modEntities.cliente_sucursal With {.cliente_id = cli.id, .direccion = "CALLE 2"}
        cs.Insert(conn, Nothing)
        Dim prod As New modEntities.producto With {.descripcion = "PRODUCTO PROMO WEB", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        Using wc As New Net.WebClient
            wc.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
            ' The posted promotion is 25 percent for this product's id and carries promotion line
            ' id 6, which the order line must keep.
            wc.UploadString(modEntities.parametro.GetValor("URL ERP WEB", "", "") & "/promociones", "{""productoId"":" & prod.id & ",""porcentaje"":25,""promocionLineaId"":6}")
        End Using
        ' El modo de cálculo se guarda por base: el parámetro en 1 mientras dura la prueba, y el modo se vuelve a leer.
        Dim modo = GetType(ClsPromocionesWeb).GetField("_calcularEnLaWeb", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim antes = modEntities.parametro.GetValor(ClsPromocionesWeb.PARAM_CALCULAR_EN_LA_WEB, "0", "")
        ' The parametro row for sucursal 0 must already exist, because Single fails if it does
        ' not.
        Dim param = modEntities.TablaDB.ClsEntidadAbstract.FillListBy(Of modEntities.parametro)(conn, "nombre", ClsPromocionesWeb.PARAM_CALCULAR_EN_LA_WEB, "sucursal_id", 0).Single
        ' The line is 2 units at 50 with an iva of 21 in currency 1. The promotion changes only
        ' its bonificacion and related fields.
        Dim linea As New modEntities.pedido_linea With {.producto_id = prod.id, .descripcion = prod.descripcion, .cantidad = 2D, .precio = 50D, .iva = 21D, .moneda_id = 1}
        ' Finally restores the previous value even when AgregarPromocionAutomatica throws, so
        ' later tests do not run with the calculation switched on.
        Try
            param.valor = "1" : param.Update(conn, Nothing)
            modo.SetValue(Nothing, Nothing)
            Dim cls As New ClsPedido
            ' The branch is set on the order, and the line is in the order's list before
            ' AgregarPromocionAutomatica is called with it.
            cls.Pedido.ClienteSucursal = cs
            cls.Pedido.lst_Pedido_linea.Add(linea)
            cls.AgregarPromocionAutomatica(linea)
        Finally
            param.valor = antes : param.Update(conn, Nothing)
            modo.SetValue(Nothing, Nothing)
        End Try
        Assert.Equal(25D, linea.bonificacion)
        Assert.Equal(6, linea.promocion_linea_id)
        Assert.Equal(25D, CDec(Val(linea.getAdicional("porcentaje_promocion"))))
    End Sub
End Class
