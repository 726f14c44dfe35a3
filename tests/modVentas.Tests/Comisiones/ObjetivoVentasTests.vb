Imports modEntities
Imports Xunit

''' <summary>Los objetivos de ventas desde FrmComisionObjetivoVentas: el alta con su tipo y su objetivo, que muestra la grilla, y el objetivo negativo o que no es número, que no se guarda.</summary>
Public Class ObjetivoVentasTests
    <Fact>
    Public Sub ElObjetivoSeGuardaYSeMuestraAlElegirlo()
        BaseDatos.AbrirSesion()
        Dim nombre = "OBJETIVO " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim frm = modPermisos.ClsPermisos.loadForm(New modVentas.FrmComisionObjetivoVentas(ClsVariablesSesion.Instancia), False)
        frm.Show()
        Dim antes = ClsEnumerados.Instancia.lstCondicion.Count
        Pulsar(frm, "btnNuevo")
        Control(Of TextBox)(frm, "txtNombre").Text = nombre
        Control(Of ComboBox)(frm, "cbxTipo").SelectedItem = "IMPORTE"
        ' Un objetivo negativo, o un "-" solo, no se guarda.
        For Each objetivo In {"-5", "-"}
            Control(Of TextBox)(frm, "txtObjVenta").Text = objetivo
            ConDialogos(Sub() Pulsar(frm, "btnGuardar"), Nothing)
            Assert.Equal(antes, ClsEnumerados.Instancia.lstCondicion.Count)
        Next

        Control(Of TextBox)(frm, "txtObjVenta").Text = "50000"
        ConDialogos(Sub() Pulsar(frm, "btnGuardar"), Nothing)
        Dim leida = TablaDB.ClsEntidadAbstract.FillListBy(Of comision_condicion)(Nothing, "descripcion", nombre).Single
        Assert.Equal(50000D, leida.objetivo)
        Assert.Equal("IMPORTE", leida.tipo)

        Dim grilla = Control(Of DataGridView)(frm, "dgvCondicion")
        Dim fila = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells("ocupacionDataGridView").FormattedValue = nombre)
        Assert.Equal(50000D.ToString("N2"), fila.Cells("colObjetivoVenta").FormattedValue)
        Elegir(grilla, fila)
        Assert.Equal(50000D, CDec(Control(Of TextBox)(frm, "txtObjVenta").Text))
        frm.Close()
    End Sub
End Class
