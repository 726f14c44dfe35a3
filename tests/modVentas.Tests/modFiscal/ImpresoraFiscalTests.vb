Imports Xunit
Imports modEntities

''' <summary>La venta de un punto de venta con impresora fiscal Hasar (stubs/FiscalPrinterLib, en una carpeta propia).</summary>
Public Class ImpresoraFiscalTests
    <Fact>
    Public Sub LaVentaSeImprimeEnLaFiscalConElNumeroSiguiente()
        ' FISCALPRINTERLIB_DIR is set to a new, unique folder under the temp path before any sale,
        ' so the printer library's folder starts empty on each run.
        Environment.SetEnvironmentVariable("FISCALPRINTERLIB_DIR", IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N")))
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' The point number is random in 100–9998, so repeated runs do not reuse an existing point.
        Dim pv As New pto_vta With {.sucursal_id = 1, .nro = New Random().Next(100, 9999), .descripcion = "FISCAL HASAR", .conciliado = True, .fiscal = True}
        pv.Insert(conn, Nothing)
        ' The fiscal record on the new point of sale makes its sales go to a Hasar printer.
        Dim fis As New fiscal With {.marca = "HASAR", .pto_vta_id = pv.id, .nombre = "HASAR P-330"}
        fis.Insert(conn, Nothing)

        Dim f1 = ArcaTests.VentaGuardada(pv.id)
        Dim f2 = ArcaTests.VentaGuardada(pv.id)

        ' Numbering starts at 1 on the new point, and the prefix is that point's vNro.
        Assert.Equal(pv.vNro & "-00000001", f1.nro_factura)
        Assert.Equal(pv.vNro & "-00000002", f2.nro_factura)
        ' After the two sales the printer reports 2 as its last invoice number, matching f2.
        Assert.Equal(2, New modFiscal.ClsFiscal().getUltimoNroFactura(f2))
    End Sub
End Class
