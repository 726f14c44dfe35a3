Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La lista de prefacturas pendientes de un cliente, con las líneas de la elegida.</summary>
<Collection("BaseDatos")>
Public Class FrmAdmPrefacturasTests
    <Fact>
    Public Sub LaListaDelClienteMuestraSuPrefacturaPendiente()
        Dim prod As producto = Nothing
        Dim pre As New ClsFacturaVta With {.Factura = ClsFacturaVtaTests.NuevaVenta(prod)}
        With pre.Prefactura
            .entidad_id = pre.Factura.entidad_id
            .sucursal_id = 1
            .usuario_id = 1
            .fecha = ClsMain.FechaHoy
            .tipo_factura = "VENTA"
        End With
        pre.IniciarTrn()
        pre.PersistirPrefactura()
        pre.gettrn.Commit()
        Dim cli As New cliente
        cli.Fill(pre.Factura.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Using frm As New FrmAdmPrefacturas(cli)
            frm.Show()
            Dim lista = CType(frm.Controls.Find("dgvPreFacturas", True).First, DataGridView)
            Dim lineas = CType(frm.Controls.Find("dgvPreFacturaLineas", True).First, DataGridView)
            Assert.Equal(pre.Prefactura.id, CType(lista.Rows.Cast(Of DataGridViewRow).Single.DataBoundItem, prefactura).id)
            Assert.Equal(242D, CDec(lineas.Rows(0).Cells("SubTotal").Value))
            Assert.Equal(pre.Prefactura.id, frm.PrefacturaSeleccionada.id)
            ' Anularla: el usuario confirma y elige el depósito de devolución; la mercadería vuelve.
            Using DialogosFacturas.ResponderTodo()
                GetType(FrmAdmPrefacturas).GetMethod("btnAnularPrefactura_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {Nothing, EventArgs.Empty})
            End Using
            Dim anulada As New prefactura
            anulada.FillByprefactura(pre.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
            Assert.True(anulada.anulada > New Date(1900, 1, 2), CStr(anulada.anulada))
            Assert.Equal(10D, ClsFacturaVtaTests.Existencia(prod.id))
        End Using
    End Sub
End Class
