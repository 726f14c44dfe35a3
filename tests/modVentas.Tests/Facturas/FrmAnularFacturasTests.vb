Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>Anular números vencidos: genera y anula las facturas de un rango de un punto de venta manual.</summary>
<Collection("BaseDatos")>
Public Class FrmAnularFacturasTests
    <Fact>
    Public Sub AnulaElRangoYSaltaLosNumerosQueYaExisten()
        BaseDatos.AbrirSesion()
        Dim n = New Random().Next(20000000, 90000000)
        Dim anuladas = Function() TablaDB.ClsEntidadAbstract.FillListWhere(Of factura)(Nothing, "pto_vta_id = 1 AND nro_factura IN (@p0) AND anulado > 0",
                                     Enumerable.Range(n, 3).Select(Function(x) "0001-" & modFunciones.FuncUtiles.CerosAIzq(x, 8, "0", True)).ToList).Count
        ' Un rango al revés no se anula; el segundo rango repite n + 1, que no se genera dos veces.
        For Each r In {({n + 1, n}), ({n, n + 1}), ({n + 1, n + 2})}
            Using frm As New FrmAnularFacturas, t = DialogosFacturas.Contestar()
                frm.Show()
                CType(frm.Controls.Find("cbxPtoVta", True).First, ComboBox).SelectedValue = 1
                frm.Controls.Find("txtNroDesde", True).First.Text = CStr(r(0))
                frm.Controls.Find("txtNroHasta", True).First.Text = CStr(r(1))
                frm.Controls.Find("txtMotivoAnulacion", True).First.Text = "TALONARIO VENCIDO"
                CType(frm.Controls.Find("btnAnular", True).First, Button).PerformClick()
            End Using
            If r(0) > r(1) Then Assert.Equal(0, anuladas())
        Next
        Assert.Equal(3, anuladas())
    End Sub
End Class
