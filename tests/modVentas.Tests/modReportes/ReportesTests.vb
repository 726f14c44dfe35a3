Imports Xunit
Imports modEntities
Imports UglyToad.PdfPig

Public Class ReportesTests
    <Fact>
    Public Sub ElComprobanteEnPdfLlevaElClienteLasLineasYElTotal()
        ' The invoice exists only in memory. The expected total is whatever v_TotalFactura
        ' computes from the two lines, formatted with N2 as the report is expected to print it.
        Dim f As New factura With {.fecha = New Date(2024, 3, 5)}
        f.Cliente = New cliente With {.ApeyNom = "PEREZ JUAN"}
        f.lst_Pago = New List(Of pago)
        f.lst_FacturaLinea = New List(Of factura_linea) From {
            New factura_linea With {.descripcion = "TORNILLO 3/8", .cantidad = 3, .precio = 12.5D},
            New factura_linea With {.descripcion = "ARANDELA", .cantidad = 10, .precio = 1D}}
        Dim rpt As New modReportes.rptFacturaElectronica
        rpt.CargarDatos(f)

        Dim nombre = ""
        ' The file name comes back through the ByRef argument. The assertion expects it to be the
        ' report's DocumentName plus ".pdf".
        Dim pdf = modReportes.ClsReportes.DocumentoToPDFBytes(rpt, nombre, True)

        Assert.Equal(rpt.DocumentName & ".pdf", nombre)
        ' Page texts are joined, so each Contains check passes no matter which page a value lands
        ' on.
        Dim texto = String.Join(vbLf, PdfDocument.Open(pdf).GetPages().Select(Function(p) p.Text))
        Assert.Contains("PEREZ JUAN", texto)
        Assert.Contains("TORNILLO 3/8", texto)
        Assert.Contains("ARANDELA", texto)
        Assert.Contains(f.v_TotalFactura.ToString("N2"), texto)
    End Sub

    <Fact>
    Public Sub ImprimirDesdeLaListaDeFacturasMuestraElComprobante()
        modFiscal.AFIP_Fe_Param.Url = Nothing
        Dim f = ArcaTests.VentaGuardada(7000)
        Dim fac As New factura
        fac.Fill(f.id, ClsVariablesSesion.Instancia.getConn)
        Dim cls As New modVentas.ClsFacturaVta With {.Factura = fac}
        ' With these flags, printing is expected to open an FrmConsultaReports window. The newest
        ' one is taken and its report is rendered again to PDF to read what it shows.
        cls.ImprimirReporteComprobanteVenta(False, True, False, True)

        Using frm = Application.OpenForms.OfType(Of modReportes.FrmConsultaReports).Last
            Dim texto = String.Join(vbLf, PdfDocument.Open(modReportes.ClsReportes.DocumentoToPDFBytes(frm.ReportViewer1.Report, "", False)).GetPages().Select(Function(p) p.Text))
            Assert.Contains(fac.nro_factura, texto)
            Assert.Contains("PRUEBA FE", texto)
            Assert.Contains(fac.v_TotalFactura.ToString("N2"), texto)
        End Using
    End Sub
End Class
