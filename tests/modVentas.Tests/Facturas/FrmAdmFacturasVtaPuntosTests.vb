Imports modEntities
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>Los puntos de la tienda web que quita una nota de crédito, desde la lista de facturas.</summary>
Public Class FrmAdmFacturasVtaPuntosTests
    ''' <summary>Carga datos en la tienda (lo que haría la web); devuelve su respuesta.</summary>
    Private Shared Function Cargar(ruta As String, datos As Object) As JObject
        Using wc As New Net.WebClient With {.Encoding = Text.Encoding.UTF8}
            wc.Headers(Net.HttpRequestHeader.ContentType) = "application/json"
            Return JObject.Parse(wc.UploadString(parametro.GetValor("URL API ZALRITIX", "", "") & ruta, JsonConvert.SerializeObject(datos)))
        End Using
    End Function

    ''' <summary>La nota de crédito quita los puntos de lo devuelto: todos los de la orden, o la mitad si se devuelve una de las dos unidades.</summary>
    <Theory>
    <InlineData(2, 30)>
    <InlineData(1, 55)>
    Public Sub ActualizarLosPuntosDeLaNotaDeCreditoLosQuitaAlUsuarioDeLaTienda(cantidadDevuelta As Integer, puntosQueQuedan As Integer)
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        Dim usuarioWeb = CInt(Cargar("/users", New With {.firstName = "Ana", .delicoins = 80})("Id"))
        venta.id_web = CStr(Cargar("/orders", New With {.CustomerId = usuarioWeb, .delicoinsSumados = 50, .orderStatus = "40"})("Id"))
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        Dim cls = ClsFacturaVtaTests.NotaDeCredito(fac, cantidadDevuelta)

        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Using frm As New FrmAdmFacturasVta(cli)
            frm.Show()
            Dim grilla = CType(Ctl(frm, "dgvFacturas"), DataGridView)
            grilla.CurrentCell = grilla.Rows.Cast(Of DataGridViewRow).First(Function(r) CType(r.DataBoundItem, factura).id = cls.Factura.id).Cells.Cast(Of DataGridViewCell).First(Function(c) c.Visible)
            Dim msjs = Respuestas.Responder(Sub() Clic(frm, "btnActualizarElvafen"))
            Assert.Single(msjs)
        End Using
        Assert.Equal(CDec(puntosQueQuedan), CDec(Cargar($"/users/{usuarioWeb}/delicoins", New With {.delicoins = 0})("delicoins")))
    End Sub
End Class
