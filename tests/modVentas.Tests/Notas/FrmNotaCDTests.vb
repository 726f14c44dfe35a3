Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La nota de crédito de una factura, guardada desde FrmNotaCD: nota, vínculo con la línea y CAE del servicio de ARCA.</summary>
<Collection("BaseDatos")>
Public Class FrmNotaCDTests
    <Fact>
    Public Sub LaNotaDeCreditoDeUnaFacturaSeGuardaConSuCAE()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        modFiscal.AFIP_Fe_Param.Url = Nothing ' la dirección del parámetro, la del servicio de esta máquina
        Dim privado = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim cls As ClsFacturaVta
        Using frm As New FrmNotaCD("CREDITO", fac, True, ClsVariablesSesion.Instancia)
            frm.Show()
            cls = CType(GetType(FrmNotaCD).GetField("Cls", privado).GetValue(frm), ClsFacturaVta)
            Assert.Equal(-242D, cls.Factura.lst_Pago.Sum(Function(p) p.v_total)) ' la devolución que propone la pantalla
            Using DialogosFacturas.ResponderTodo()
                GetType(FrmNotaCD).GetMethod("btnGuardar_Click", privado).Invoke(frm, {Nothing, EventArgs.Empty})
            End Using
        End Using
        Dim nota As New factura
        nota.FillByfactura(cls.Factura.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal("NOTA DE CREDITO", nota.tipo_factura)
        Assert.Equal(fac.lst_FacturaLinea.First.id, nota.lst_FacturaLinea.First.CredDeb.factura_linea_id)
        Assert.False(String.IsNullOrEmpty(nota.v_CAE))
        ' Otra nota con el número ya usado se rechaza antes de guardar.
        Dim otra = nota.Clone
        otra.id = 0
        Assert.True(otra.get_nroRepetido(0))
    End Sub
End Class
