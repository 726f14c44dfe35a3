Imports Xunit
Imports modEntities
Imports modVentas

''' <summary>La lista de facturas de un cliente: la búsqueda y el detalle de la factura elegida.</summary>
<Collection("BaseDatos")>
Public Class FrmAdmFacturasVtaTests
    <Fact>
    Public Sub LaListaDelClienteMuestraSuFacturaYSusLineas()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Using frm As New FrmAdmFacturasVta(cli)
            frm.Show()
            Dim facturas = CType(frm.Controls.Find("dgvFacturas", True).First, DataGridView)
            Dim lineas = CType(frm.Controls.Find("dgvFacturaLineas", True).First, DataGridView)
            Assert.Equal(fac.id, CType(facturas.Rows.Cast(Of DataGridViewRow).Single.DataBoundItem, factura).id)
            Assert.Equal(1, lineas.Rows.Count)
        End Using
    End Sub
End Class

''' <summary>Anular desde la lista: el usuario confirma y escribe el motivo; la factura queda anulada y el stock vuelve.</summary>
<Collection("BaseDatos")>
Public Class FrmAdmFacturasVtaAnularTests
    <Fact>
    Public Sub AnularLaFacturaElegidaReponeElStock()
        Dim prod As producto = Nothing
        Dim fac = ClsFacturaVtaTests.Facturar(ClsFacturaVtaTests.NuevaVenta(prod)).Factura
        Dim cli As New cliente
        cli.Fill(fac.entidad_id, ClsVariablesSesion.Instancia.getConn)
        Using frm As New FrmAdmFacturasVta(cli), responder = DialogosFacturas.ResponderTodo()
            frm.Show()
            Dim anular = GetType(FrmAdmFacturasVta).GetMethod("btnAnularFactura_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            anular.Invoke(frm, {Nothing, EventArgs.Empty})
            ' Anularla otra vez sólo avisa que ya está anulada: el stock no vuelve dos veces.
            anular.Invoke(frm, {Nothing, EventArgs.Empty})
        End Using
        Dim anulada As New factura
        anulada.FillByfactura(fac.id, ClsVariablesSesion.Instancia.getConn)
        Assert.True(anulada.anulado > 0)
        Assert.Equal(10D, ClsFacturaVtaTests.Existencia(prod.id))
    End Sub
End Class

Friend Module DialogosFacturas
    ''' <summary>Contesta cada diálogo como lo haría el usuario: sí a la pregunta, un texto, el primer elemento de la lista y Aceptar.</summary>
    Function ResponderTodo() As Timer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                   Dim aceptar = f.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "Aceptar")
                                   If aceptar Is Nothing Then f.DialogResult = DialogResult.Yes : Continue For
                                   For Each x In f.Controls.OfType(Of TextBox) : x.Text = "PRUEBA" : Next
                                   For Each c In f.Controls.OfType(Of ComboBox).Where(Function(x) x.Items.Count > 0) : c.SelectedIndex = 0 : Next
                                   aceptar.PerformClick()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function
End Module
