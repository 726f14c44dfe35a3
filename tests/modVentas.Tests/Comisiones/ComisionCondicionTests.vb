Imports modEntities
Imports Xunit

''' <summary>Las condiciones de comisión desde su pantalla: el alta con su tipo, Nuevo que empieza en blanco, y la modificación que conserva el tipo guardado; la grilla muestra lo guardado.</summary>
Public Class ComisionCondicionTests
    <Fact>
    Public Sub LaCondicionSeDaDeAltaYSeModificaConSuTipo()
        BaseDatos.AbrirSesion()
        Dim nombre = "CUOTAS " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim frm = modPermisos.ClsPermisos.loadForm(New modVentas.FrmComisionCondicion(ClsVariablesSesion.Instancia), False)
        frm.Show()
        Dim grilla = Control(Of DataGridView)(frm, "dgvCondicion")
        ' Finds the single grid row whose ocupacionDataGridView cell holds the given name; the
        ' asserts below show fecha_celebracion holds the type and colDescripcion the lower limit.
        Dim fila = Function(n As String) grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells("ocupacionDataGridView").FormattedValue = n)
        Pulsar(frm, "btnNuevo")
        Control(Of TextBox)(frm, "txtNombre").Text = nombre
        Control(Of ComboBox)(frm, "cbxTipo").SelectedItem = "IMPORTE"
        Control(Of TextBox)(frm, "txtLimiteInferior").Text = "500"
        Control(Of NumericUpDown)(frm, "nudCantCuotas").Value = 3
        ' Guardar may show message boxes; with no handler they are simply let through.
        ConDialogos(Sub() Pulsar(frm, "btnGuardar"), Nothing)

        ' Nuevo con la condición elegida: la nueva no lleva sus cuotas.
        Elegir(grilla, fila(nombre))
        ' Nuevo pressed while the saved condition is chosen must start blank, so the new condition
        ' gets 0 cuotas instead of the chosen one's 3.
        Pulsar(frm, "btnNuevo")
        Control(Of TextBox)(frm, "txtNombre").Text = nombre & " NUEVA"
        ConDialogos(Sub() Pulsar(frm, "btnGuardar"), Nothing)

        Elegir(grilla, fila(nombre))
        ' Editar followed by a new name only; type IMPORTE, limit 500 and 3 cuotas must keep their
        ' saved values.
        Pulsar(frm, "btnEditar")
        Control(Of TextBox)(frm, "txtNombre").Text = nombre & " MOD"
        ConDialogos(Sub() Pulsar(frm, "btnGuardar"), Nothing)

        Dim modificada = fila(nombre & " MOD")
        Assert.Equal("IMPORTE", modificada.Cells("fecha_celebracion").FormattedValue)
        ' The limit 500 is shown formatted as N2 in the current culture.
        Assert.Equal(500D.ToString("N2"), modificada.Cells("colDescripcion").FormattedValue)
        Assert.Equal("3", modificada.Cells("colCuotas").FormattedValue)
        Assert.Equal("0", fila(nombre & " NUEVA").Cells("colCuotas").FormattedValue)
        ' Reading by descripcion from the database confirms the stored type, not only what the
        ' grid shows.
        Dim leida = TablaDB.ClsEntidadAbstract.FillListBy(Of comision_condicion)(ClsVariablesSesion.Instancia.getConn, "descripcion", nombre & " MOD").Single
        Assert.Equal("IMPORTE", leida.tipo)
        frm.Close()
    End Sub

    <Fact>
    Public Sub UnLimiteInferiorQueNoEsUnNumeroSeMarcaYNoSeGuarda()
        BaseDatos.AbrirSesion()
        Dim nombre = "LETRAS " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim frm = modPermisos.ClsPermisos.loadForm(New modVentas.FrmComisionCondicion(ClsVariablesSesion.Instancia), False)
        frm.Show()
        Pulsar(frm, "btnNuevo")
        Control(Of TextBox)(frm, "txtNombre").Text = nombre
        Control(Of ComboBox)(frm, "cbxTipo").SelectedItem = "IMPORTE"
        ' Letters cannot be read as a number, so Guardar must mark the field and store nothing.
        Control(Of TextBox)(frm, "txtLimiteInferior").Text = "abc"
        ConDialogos(Sub() Pulsar(frm, "btnGuardar"), Nothing)
        Assert.Equal("Debe ingresar un valor No negativo", Campo(Of ErrorProvider)(frm, "ErrorProvider1").GetError(Control(Of TextBox)(frm, "txtLimiteInferior")))
        ' The name is unique to this run, so an empty result means nothing was saved.
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of comision_condicion)(ClsVariablesSesion.Instancia.getConn, "descripcion", nombre))
        frm.Close()
    End Sub
End Class
