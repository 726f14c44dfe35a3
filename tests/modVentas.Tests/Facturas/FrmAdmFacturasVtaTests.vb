Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La lista de facturas de un cliente: la búsqueda y el detalle de la factura elegida.</summary>
<Collection("BaseDatos")>
Public Class FrmAdmFacturasVtaTests
    <Fact>
    Public Sub LaListaDelClienteMuestraSuFacturaYSusLineas()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Using frm As New FrmAdmFacturasVta(cli)
            frm.Show()
            Dim facturas = CType(frm.Controls.Find("dgvFacturas", True).First, DataGridView)
            Dim lineas = CType(frm.Controls.Find("dgvFacturaLineas", True).First, DataGridView)
            Assert.Equal(fac.id, CType(facturas.Rows.Cast(Of DataGridViewRow).Single.DataBoundItem, factura).id)
            Assert.Equal(1, lineas.Rows.Count)
        End Using
    End Sub
End Class
