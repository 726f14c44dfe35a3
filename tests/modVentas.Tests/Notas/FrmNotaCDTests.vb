Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La nota de crédito de una factura, como la guarda FrmNotaCD: nota, vínculo con la línea y CAE del servicio de ARCA.</summary>
<Collection("BaseDatos")>
Public Class FrmNotaCDTests
    <Fact>
    Public Sub LaNotaDeCreditoDeUnaFacturaSeGuardaConSuCAE()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Using frm As New FrmNotaCD("CREDITO", fac, True, ClsVariablesSesion.Instancia)
            frm.Show()
            Dim cls = CType(GetType(FrmNotaCD).GetField("Cls", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), ClsFacturaVta)
            Assert.Equal(-242D, cls.Factura.lst_FacturaLinea.Sum(Function(l) l.v_Subtotal))
            cls.Factura.lst_Pago.Add(New pago With {.forma_pago_id = 1, .importe = -242D, .Factura = cls.Factura})
            ' Lo que btnGuardar toma de la pantalla: tipo, punto de venta y número sugerido.
            cls.Factura.tipo = frm.Controls.Find("cbxTipo", True).First.Text
            cls.Factura.nro_factura = frm.Controls.Find("cbxPtoVta", True).First.Text & "-" & modFunciones.FuncUtiles.CerosAIzq(CInt(frm.Controls.Find("txtNroFact", True).First.Text), 8, 0, True)
            Assert.False(cls.Factura.get_nroRepetido(0))
            cls.IniciarTrn()
            cls.PersistirNotaCredDeb(Nothing, "")
            modFiscal.AFIP_Fe_Param.Url = Nothing ' la dirección del parámetro, la del servicio de esta máquina
            Dim fiscal As New modFiscal.ClsFiscal
            Assert.True(fiscal.ControlarSiTieneFiscal(cls.Factura.Pto_vta.PtoVtaFiscal), fiscal.oFiscalElectronica.Errmensaje)
            cls.Factura.nro_factura = fiscal.FacturaFiscal(cls.Factura)
            Assert.Null(fiscal.oFiscalElectronica.Errmensaje)
            cls.Factura.Update(cls.getConn, cls.gettrn)
            cls.gettrn.Commit()

            Dim nota As New factura
            nota.FillByfactura(cls.Factura.id, ClsVariablesSesion.Instancia.getConn)
            Assert.Equal("NOTA DE CREDITO", nota.tipo_factura)
            Assert.Equal(fac.lst_FacturaLinea.First.id, nota.lst_FacturaLinea.First.CredDeb.factura_linea_id)
            Assert.False(String.IsNullOrEmpty(nota.v_CAE))
            ' Otra nota con el número ya usado se rechaza antes de guardar.
            Dim otra = nota.Clone
            otra.id = 0
            Assert.True(otra.get_nroRepetido(0))
        End Using
    End Sub
End Class
