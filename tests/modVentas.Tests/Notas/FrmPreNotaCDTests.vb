Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La prenota de crédito de una factura, como la guarda FrmPreNotaCD: una prefactura X con las líneas de la nota.</summary>
<Collection("BaseDatos")>
Public Class FrmPreNotaCDTests
    <Fact>
    Public Sub LaPreNotaDeCreditoSeGuardaComoPrefactura()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Using frm As New FrmPreNotaCD("CREDITO", fac)
            frm.Show()
            Dim cls = CType(GetType(FrmNotaCD).GetField("Cls", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), ClsFacturaVta)
            With cls.Prefactura
                .fecha = ClsMain.FechaHoy
                .nro_prefactura = frm.Controls.Find("cbxPtoVta", True).First.Text & "-" & frm.Controls.Find("txtNroFact", True).First.Text
                .tipo_factura = cls.Factura.tipo_factura
                .entidad_id = cls.Factura.entidad_id
                .usuario_id = 1
                .sucursal_id = 1
            End With
            cls.IniciarTrn()
            cls.PersistirPrefactura("", True)
            cls.gettrn.Commit()

            Dim pre As New prefactura
            pre.FillByprefactura(cls.Prefactura.id, ClsVariablesSesion.Instancia.getConn)
            Assert.Equal("NOTA DE CREDITO", pre.tipo_factura)
            Assert.Equal(-242D, pre.lst_PrefacturaLinea.Sum(Function(l) l.cantidad * l.precio))
            Assert.Equal(8D, ClsFacturaVtaTests.Existencia(prod.id))
        End Using
    End Sub
End Class
