Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>Conciliar una factura de prueba desde la lista: queda oficial en el punto de venta elegido, con un número libre.</summary>
<Collection("BaseDatos")>
Public Class FrmConciliarPruebaTests
    <Fact>
    Public Sub LaFacturaDePruebaQuedaOficialConUnNumeroLibre()
        Dim prod As producto = Nothing
        Dim oficial = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        venta.conciliado = False
        venta.pto_vta_id = 1001
        venta.tipo = "X"
        venta.lst_FacturaLinea(0).iva = 0
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        ' Primero el número de otra factura, que rechaza; después el que propone.
        Dim intentos = 0, propuesto = ""
        Using frm As New FrmAdmFacturasVta(cli), t = DialogosFacturas.Contestar(
            Function(f)
                If TypeOf f IsNot FrmConciliarPrueba Then Return False
                If Application.OpenForms.Cast(Of Form).Last(Function(x) x.Modal) IsNot f Then Return True
                intentos += 1
                If intentos = 1 Then
                    CType(f.Controls.Find("cbxPtoVta", True).First, ComboBox).SelectedValue = 1
                    CType(f.Controls.Find("cbxTipo", True).First, ComboBox).Text = oficial.tipo
                    propuesto = f.Controls.Find("txtNroFact", True).First.Text
                    f.Controls.Find("txtNroFact", True).First.Text = oficial.nro_factura.Substring(5)
                End If
                If intentos = 2 Then f.Controls.Find("txtNroFact", True).First.Text = propuesto
                ' Después de contestar: el aviso que abre no detiene al reloj que contesta.
                If intentos <= 2 Then f.BeginInvoke(New Action(AddressOf CType(f.Controls.Find("btnAceptar", True).First, Button).PerformClick)) Else f.Close()
                Return True
            End Function)
            frm.Show()
            FrmAdmFacturasVtaMenuTests.Clic(frm, "btnConciliarPrueba_Click")
        End Using
        Dim g As New factura
        g.Fill(fac.id, ClsVariablesSesion.Instancia.getConn)
        Assert.True(g.conciliado)
        Assert.Equal(1, g.pto_vta_id)
        Assert.NotEqual(oficial.nro_factura, g.nro_factura)
        Assert.Single(TablaDB.ClsEntidadAbstract.FillListBy(Of factura)(Nothing, "nro_factura", g.nro_factura, "tipo", g.tipo, "pto_vta_id", 1))
    End Sub
End Class
