Imports Xunit
Imports modEntities
Imports UglyToad.PdfPig

Public Class ReportesTests
    <Fact>
    Public Sub ElComprobanteEnPdfLlevaElClienteLasLineasYElTotal()
        Dim f As New factura With {.fecha = New Date(2024, 3, 5)}
        f.Cliente = New cliente With {.ApeyNom = "PEREZ JUAN"}
        f.lst_Pago = New List(Of pago)
        f.lst_FacturaLinea = New List(Of factura_linea) From {
            New factura_linea With {.descripcion = "TORNILLO 3/8", .cantidad = 3, .precio = 12.5D},
            New factura_linea With {.descripcion = "ARANDELA", .cantidad = 10, .precio = 1D}}
        Dim rpt As New modReportes.rptFacturaElectronica
        rpt.CargarDatos(f)

        Dim nombre = ""
        Dim pdf = modReportes.ClsReportes.DocumentoToPDFBytes(rpt, nombre, True)

        Assert.Equal(rpt.DocumentName & ".pdf", nombre)
        Dim texto = String.Join(vbLf, PdfDocument.Open(pdf).GetPages().Select(Function(p) p.Text))
        Assert.Contains("PEREZ JUAN", texto)
        Assert.Contains("TORNILLO 3/8", texto)
        Assert.Contains("ARANDELA", texto)
        Assert.Contains(f.v_TotalFactura.ToString("N2"), texto)
    End Sub
End Class
