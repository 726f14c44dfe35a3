Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La prenota de crédito de una factura, guardada con el botón de FrmPreNotaCD: una prefactura X con las líneas de la factura, en el punto de venta de la sucursal.</summary>
<Collection("BaseDatos")>
Public Class FrmPreNotaCDTests
    <Fact>
    Public Sub LaPreNotaDeCreditoSeGuardaComoPrefactura()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim frm = NotasPantallaTests.Abrir(New FrmPreNotaCD("CREDITO", fac))
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Dim avisos = FacturaExistenciaTests.Respondiendo(Sub() Clic(frm, "btnGuardar"))

        Dim pre As New prefactura
        pre.FillByprefactura(cls.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
        Assert.True(pre.tipo_factura = "NOTA DE CREDITO", String.Join(" | ", avisos))
        Assert.Equal(-242D, pre.lst_PrefacturaLinea.Sum(Function(l) l.cantidad * l.precio))
        ' En el punto de venta de la sucursal, con la descripción y el IVA de la línea facturada.
        Assert.Equal(1, pre.pto_vta_id)
        Dim linea = Assert.Single(pre.lst_PrefacturaLinea)
        Assert.Equal({"PRUEBA VENTA", "21"}, {linea.descripcion, linea.iva.ToString("0")})
        Assert.Equal(8D, ClsFacturaVtaTests.Existencia(prod.id))
    End Sub
End Class
