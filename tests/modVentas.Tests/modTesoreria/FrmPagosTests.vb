Imports Xunit
Imports modEntities

Public Class FrmPagosTests
    ''' <summary>
    ''' Builds an unsaved sale with one line of 2 x 50 and a payment short by faltan. The rounded
    ''' total comes back ByRef, so with faltan 10 the payment is total - 10.
    ''' </summary>
    Private Shared Function FacturaConPago(faltan As Decimal, ByRef total As Decimal) As factura
        Dim f As New factura With {.tipo_factura = "VENTA"}
        f.lst_FacturaLinea.Add(New factura_linea With {.cantidad = 2, .precio = 50, .Factura = f})
        total = Math.Round(f.v_TotalFactura, 2)
        f.lst_Pago.Add(New pago With {.importe = total - faltan, .Factura = f})
        Return f
    End Function

    <Fact>
    Public Sub LosPagosDebenCubrirElTotalParaAceptar()
        BaseDatos.AbrirSesion()
        Dim total As Decimal
        Dim f = FacturaConPago(10D, total)
        ' An empty list of allowed payment forms means the payments must cover the whole total. So
        ' Aceptar fails, Tag stays Nothing and lblMensaje explains why.
        Using frm As New modTesoreria.FrmPagos(New List(Of Integer), f, False)
            Assert.Equal(10D, frm.Faltante)
            Assert.False(frm.Aceptar())
            Assert.Null(frm.Tag)
            Dim aviso = Campo(Of Label)(frm, "lblMensaje")
            Assert.StartsWith("Los pagos no cubren el total", aviso.Text)
            ' Agregar propone lo que falta; aceptado ese pago, el aviso se va.
            frm.Show()
            ' Agregar opens a payment form and the callback accepts it as proposed. The new
            ' payment covers the missing 10, and Faltante drops to 0.
            FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnAgregar"), Function(p)
                                                                                  Clic(p, "btnAceptar")
                                                                                  Return Nothing
                                                                              End Function)
            Assert.Equal(0D, frm.Faltante)
            Assert.Equal("", aviso.Text)
            Assert.True(frm.Aceptar())
            ' Tag then holds all payments, which together sum to the total.
            Assert.Equal(total, CType(frm.Tag, List(Of pago)).Sum(Function(p) p.importe))
        End Using
    End Sub

    <Fact>
    Public Sub RestringidoAAlgunasFormasAceptaPagosParciales()
        BaseDatos.AbrirSesion()
        Dim total As Decimal
        Dim f = FacturaConPago(10D, total)
        ' With form 1 in the restriction list, the same payment that is 10 short is accepted and
        ' returned alone.
        Using frm As New modTesoreria.FrmPagos(New List(Of Integer) From {1}, f, False)
            Assert.True(frm.Aceptar())
            Assert.Single(CType(frm.Tag, List(Of pago)))
        End Using
    End Sub

    ''' <summary>El pago nuevo por la diferencia, como lo abre el botón Agregar pago de la venta.</summary>
    Private Class PagoNuevo
        Inherits modTesoreria.FrmPago
        Public Sub New(total As Decimal)
            ' Starts with no earlier payments, so the proposed amount is the whole total.
            MyBase.New(ClsVariablesSesion.Instancia, False, total, New List(Of pago), Date.Today, True, New cliente, 1)
        End Sub
        Public Mostrada As String
        Public Function Aceptar() As pago
            Show()
            ' The combo text is taken after Show and before accepting, which is what the user
            ' would see.
            Mostrada = cbxFormaPago.Text
            btnAceptar.PerformClick()
            ' TryCast yields Nothing when Tag is not a pago, so a refused accept shows up as
            ' Nothing.
            Return TryCast(Tag, pago)
        End Function
    End Class

    <Fact>
    Public Sub ElPagoNuevoSeAceptaPorLaDiferencia()
        BaseDatos.AbrirSesion()
        Using frm As New PagoNuevo(100D)
            Dim p = frm.Aceptar()
            Assert.Equal(100D, p.importe)
            Assert.NotEqual(0, p.forma_pago_id)
            ' El combo y la columna Forma de las grillas de pagos muestran el nombre de la forma.
            Assert.Equal(p.Forma_pago.nombre, frm.Mostrada)
            Assert.Equal(p.Forma_pago.nombre, p.NombreFormaPago)
        End Using
    End Sub
End Class
