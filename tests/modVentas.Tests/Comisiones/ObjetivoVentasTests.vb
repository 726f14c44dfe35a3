Imports modEntities
Imports Xunit

''' <summary>Los objetivos de ventas desde FrmComisionObjetivoVentas: el alta con su tipo y su objetivo, y el objetivo negativo que no se guarda.</summary>
Public Class ObjetivoVentasTests
    <Fact>
    Public Sub ElObjetivoSeGuardaYSeMuestraAlElegirlo()
        BaseDatos.AbrirSesion()
        Dim nombre = "OBJETIVO " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Using frm As New modVentas.FrmComisionObjetivoVentas(ClsVariablesSesion.Instancia)
            frm.Show()
            Dim antes = ClsEnumerados.Instancia.lstCondicion.Count
            Clic(frm, "btnNuevo_Click")
            Control(Of TextBox)(frm, "txtNombre").Text = nombre
            Control(Of ComboBox)(frm, "cbxTipo").SelectedItem = "IMPORTE"
            Control(Of TextBox)(frm, "txtObjVenta").Text = "-5"
            ConDialogos(Sub() Clic(frm, "btnGuardar_Click"), Nothing)
            Assert.Equal(antes, ClsEnumerados.Instancia.lstCondicion.Count)

            Control(Of TextBox)(frm, "txtObjVenta").Text = "50000"
            ConDialogos(Sub() Clic(frm, "btnGuardar_Click"), Nothing)
            Dim guardada = ClsEnumerados.Instancia.lstCondicion.Single(Function(c) c.descripcion = nombre)
            Dim leida = TablaDB.ClsEntidadAbstract.FillListBy(Of comision_condicion)(Nothing, "id", guardada.id).Single
            Assert.Equal(50000D, leida.objetivo)
            Assert.Equal("IMPORTE", leida.tipo)

            Dim grilla = Control(Of DataGridView)(frm, "dgvCondicion")
            Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.DataBoundItem Is guardada))
            Assert.Equal(50000D, CDec(Control(Of TextBox)(frm, "txtObjVenta").Text))
        End Using
    End Sub
End Class
