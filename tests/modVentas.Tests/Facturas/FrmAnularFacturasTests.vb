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
        ' Abierta desde el menú, se pasa de un número al otro con el rango aún incompleto y se cierra después.
        Dim principal = CType(ClsVariablesSesion.Instancia.GetMDI, FrmPrincipal)
        For Each r In {({n + 1, n}), ({n, n + 1}), ({n + 1, n + 2})}
            principal.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Anular facturas").PerformClick()
            Dim frm = principal.MdiChildren.OfType(Of FrmAnularFacturas).Last
            Using t = DialogosFacturas.Contestar()
                CType(frm.Controls.Find("cbxPtoVta", True).First, ComboBox).SelectedValue = 1
                Dim desde = frm.Controls.Find("txtNroDesde", True).First, hasta = frm.Controls.Find("txtNroHasta", True).First
                desde.Focus()
                desde.Text = CStr(r(0))
                hasta.Focus()
                Assert.True(hasta.Focused)
                hasta.Text = CStr(r(1))
                frm.Controls.Find("txtMotivoAnulacion", True).First.Focus()
                frm.Controls.Find("txtMotivoAnulacion", True).First.Text = "TALONARIO VENCIDO"
                CType(frm.Controls.Find("btnAnular", True).First, Button).PerformClick()
            End Using
            frm.Close()
            Assert.True(frm.IsDisposed)
            If r(0) > r(1) Then Assert.Equal(0, anuladas())
        Next
        Assert.Equal(3, anuladas())
    End Sub
End Class
