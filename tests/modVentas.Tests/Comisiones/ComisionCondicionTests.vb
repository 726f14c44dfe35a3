Imports modEntities
Imports Xunit

''' <summary>Las condiciones de comisión desde su pantalla: el alta con su tipo, y la modificación que conserva el tipo guardado.</summary>
Public Class ComisionCondicionTests
    <Fact>
    Public Sub LaCondicionSeDaDeAltaYSeModificaConSuTipo()
        BaseDatos.AbrirSesion()
        Dim nombre = "CUOTAS " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Using frm As New modVentas.FrmComisionCondicion(ClsVariablesSesion.Instancia)
            frm.Show()
            Clic(frm, "btnNuevo_Click")
            Control(Of TextBox)(frm, "txtNombre").Text = nombre
            Control(Of ComboBox)(frm, "cbxTipo").SelectedItem = "IMPORTE"
            Control(Of TextBox)(frm, "txtLimiteInferior").Text = "500"
            ConDialogos(Sub() Clic(frm, "btnGuardar_Click"), Nothing)
        End Using
        Dim guardada = ClsEnumerados.Instancia.lstCondicion.Single(Function(c) c.descripcion = nombre)
        Assert.Equal("IMPORTE", guardada.tipo)
        Assert.Equal(500D, guardada.limite_inf)

        Using frm As New modVentas.FrmComisionCondicion(ClsVariablesSesion.Instancia)
            frm.Show()
            Dim grilla = Control(Of DataGridView)(frm, "dgvCondicion")
            Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.DataBoundItem Is guardada))
            Clic(frm, "btnEditar_Click")
            Control(Of TextBox)(frm, "txtNombre").Text = nombre & " MOD"
            ConDialogos(Sub() Clic(frm, "btnGuardar_Click"), Nothing)
        End Using
        Dim leida = TablaDB.ClsEntidadAbstract.FillListBy(Of comision_condicion)(ClsVariablesSesion.Instancia.getConn, "id", guardada.id).Single
        Assert.Equal(nombre & " MOD", leida.descripcion)
        Assert.Equal("IMPORTE", leida.tipo)
        Assert.Equal(500D, leida.limite_inf)
    End Sub
End Class
