Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La nota de crédito de una factura, guardada con el botón de FrmNotaCD: nota, vínculo con la línea y CAE del servicio de ARCA.</summary>
<Collection("BaseDatos")>
Public Class FrmNotaCDTests
    <Fact>
    Public Sub LaNotaDeCreditoDeUnaFacturaSeGuardaConSuCAE()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim frm = NotasPantallaTests.Abrir(New FrmNotaCD("CREDITO", fac, fac.conciliado, ClsVariablesSesion.Instancia))
        Dim cls As ClsFacturaVta = Campo(frm, "Cls")
        Assert.Equal(-242D, cls.Factura.lst_Pago.Sum(Function(p) p.v_total)) ' la devolución que propone la pantalla
        Dim avisos As List(Of String) = Nothing
        Dim nota = NotasPantallaTests.Guardar(frm, avisos)

        Assert.True(nota.tipo_factura = "NOTA DE CREDITO", String.Join(" | ", avisos))
        Assert.Equal(fac.lst_FacturaLinea.First.id, nota.lst_FacturaLinea.First.CredDeb.factura_linea_id)
        Assert.False(String.IsNullOrEmpty(nota.v_CAE))
        ' Otra nota con el número ya usado se rechaza antes de guardar.
        Dim otra = nota.Clone
        otra.id = 0
        Assert.True(otra.get_nroRepetido(0))
    End Sub
End Class
