Imports Xunit
Imports modEntities

''' <summary>La pestaña de cuenta corriente de la gestión del cliente.</summary>
Public Class CuentaTests

    ''' <summary>Una factura pagada con la forma CTA CTE con que se facturan los pedidos (3000): la pestaña y el saldo del encabezado muestran la misma deuda.</summary>
    <Fact>
    Public Sub LaGestionMuestraLoQueElClienteDebeEnCuentaCorriente()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        venta.lst_Pago(0).forma_pago_id = 3000
        venta.lst_Pago(0).PagoCtaCte = New pago_ctacte With {.cuotas = 1, .vencimiento = ClsMain.FechaHoy}
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Using gestion As New FrmGestionCliente(cli, "", False, Nothing)
            gestion.Show()
            Dim pestania = CType(Ctl(gestion, "tabGestion"), TabControl).TabPages.Cast(Of TabPage).Single(Function(p) p.Text = "Cuenta corriente")
            Dim fila = pestania.Controls.OfType(Of DataGridView).Single.Rows.Cast(Of DataGridViewRow).Single
            Assert.Equal(242D, CDec(fila.Cells("Saldo").Value))
            Assert.StartsWith(242D.ToString("C2"), Ctl(gestion, "lblCtaCteValor").Text)
        End Using
    End Sub
End Class
