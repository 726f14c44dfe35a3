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
        ' Modificada desde la lista de prefacturas, tampoco mueve la existencia: no tiene reserva que deshacer.
        Using lista = FrmAdmPresupuestosTests.DelMenu("Prefacturas")
            avisos = FrmAdmPresupuestosTests.DelMenuContextual(Pantalla.Control(Of DataGridView)(lista, "dgvPreFacturas"), pre.id, "btnModificar",
                                                               Sub(f) If TypeOf f Is FrmPreNotaCD Then Clic(f, "btnGuardar"))
        End Using
        Assert.True(avisos.Exists(Function(a) a.Contains("Alta exitosa")), String.Join(" | ", avisos))
        Assert.Equal(8D, ClsFacturaVtaTests.Existencia(prod.id))
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of producto_cantidad)(Nothing, "producto_id", prod.id, "deposito_id", 1001).Where(Function(pc) pc.cantidad <> 0))
    End Sub

    ''' <summary>La prenota de una venta de prueba en cuenta corriente con el recargo de un plan con cuenta de intereses, abierta desde la lista, sin devolver intereses: vuelve a la cuenta lo vendido a cuenta, sin el recargo.</summary>
    <Fact>
    Public Sub LaPreNotaDeUnaVentaEnCuentaCorrienteLaDevuelveALaCuentaSinElRecargo()
        Dim prod As producto = Nothing
        Dim venta = ClsFacturaVtaTests.NuevaVenta(prod)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim plan = VentaAgilTests.PlanCtaCteConIntereses(conn)
        ' Como la guarda la venta ágil de prueba: sin IVA, financiada en la línea, que lleva como interés el recargo del 10 %.
        venta.conciliado = False
        venta.lst_FacturaLinea.Single.iva = 0D
        venta.lst_FacturaLinea.Single.interes = 24.2D
        venta.lst_FacturaLinea.Single.setAdicional(factura_linea.vNombreAdicImporteFinanciado, 242D)
        venta.lst_Pago = New List(Of pago) From {
            New pago With {.forma_pago_id = 2, .importe = 242D, .recargo = 10D, .PagoCtaCte = New pago_ctacte With {.cuotas = 1, .vencimiento = ClsMain.FechaHoy, .interes = 24.2D}}}
        Dim fac = ClsFacturaVtaTests.Facturar(venta).Factura
        Dim pagos As List(Of pago) = Nothing
        FacturaExistenciaGuardarTests.CambiarParametro("NC DEVUELVE INTERESES CTA CTE", "0")
        Try
            Using frm = FrmAdmFacturasVtaMenuPrincipalTests.ListaDesdeElMenu(fac),
                  t = DialogosFacturas.Contestar(Function(f)
                                                     If TypeOf f IsNot FrmPreNotaCD Then Return False
                                                     pagos = CType(Campo(f, "Cls"), ClsFacturaVta).Factura.lst_Pago.ToList
                                                     f.DialogResult = DialogResult.Cancel
                                                     Return True
                                                 End Function)
                Dim grilla = Control(Of DataGridView)(frm, "dgvFacturas")
                grilla.ContextMenuStrip.Show(grilla, New Point(5, 5))
                grilla.ContextMenuStrip.Items("btnPreNotaDeCreditoPorDevolucion").PerformClick()
            End Using
        Finally
            FacturaExistenciaGuardarTests.CambiarParametro("NC DEVUELVE INTERESES CTA CTE", "1")
            plan.Delete(ClsVariablesSesion.Instancia.getConn, Nothing)
            ClsEnumerados.Instancia.lst_PlanesFinanciacion = Nothing
        End Try
        Assert.Equal(-242D, pagos.Single(Function(p) p.forma_pago_id = 2).importe)
    End Sub
End Class
