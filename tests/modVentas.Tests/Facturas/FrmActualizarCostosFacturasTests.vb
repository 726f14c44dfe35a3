Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>Actualizar costos: las líneas sin costo de las facturas del período toman el costo actual del producto.</summary>
<Collection("BaseDatos")>
Public Class FrmActualizarCostosFacturasTests
    <Fact>
    Public Sub LaLineaSinCostoTomaElCostoDelProducto()
        ' NuevaVenta fills prod, which the cost row below and the later reload of the invoice line
        ' both depend on.
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim conn = ClsVariablesSesion.Instancia.getConn
        ' A COSTO calculation type with a producto_calculo of 55 for the product gives it a
        ' current cost that the update has to copy into the invoice's line.
        Dim tipo As New tipo_producto_calculo With {.tipo = "COSTO"}
        tipo.Insert(conn, Nothing)
        Dim costo As New producto_calculo With {.producto_id = prod.id, .tipo_producto_calculo_id = tipo.id, .importe = 55D, .empresa_id = 1}
        costo.Insert(conn, Nothing)
        ' t is held in the Using so the dialog answering lasts only while the form is open.
        Using frm As New FrmActualizarCostosFacturas, t = DialogosFacturas.Contestar()
            frm.Show()
            Dim buscar = CType(frm.Controls.Find("btnBuscar", True).First, Button)
            Dim actualizar = CType(frm.Controls.Find("btnActualizar", True).First, Button)
            ' Un período sin facturas no deja actualizar.
            CType(frm.Controls.Find("dtpDesde", True).First, DateTimePicker).Value = New Date(1980, 1, 1)
            CType(frm.Controls.Find("dtpHasta", True).First, DateTimePicker).Value = New Date(1980, 1, 2)
            buscar.PerformClick()
            Assert.False(actualizar.Enabled)
            ' Moving the end date to today brings the invoice just created into the period, so
            ' Actualizar can run after the new search.
            CType(frm.Controls.Find("dtpHasta", True).First, DateTimePicker).Value = ClsMain.FechaHoy
            buscar.PerformClick()
            actualizar.PerformClick()
            Assert.StartsWith("Se actualizaron", frm.Controls.Find("lblRdoActualizacion", True).First.Text)
        End Using
        ' The line is read back from the database, so the assertion sees the stored cost and not
        ' the in-memory invoice.
        Dim linea As New factura_linea
        linea.Fill(fac.lst_FacturaLinea.First.id, conn)
        Assert.Equal(55D, linea.costo)
    End Sub

    <Fact>
    Public Sub CerrarCierraLaPantalla()
        BaseDatos.AbrirSesion()
        Dim frm = modPermisos.ClsPermisos.loadForm(New FrmActualizarCostosFacturas, False)
        frm.Show()
        CType(frm.Controls.Find("btnCerrar", True).First, Button).PerformClick()
        ' btnCerrar has to dispose the form, not just hide it, for IsDisposed to be True.
        Assert.True(frm.IsDisposed)
    End Sub
End Class
