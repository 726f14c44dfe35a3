Imports modEntities
Imports Xunit

''' <summary>Las promociones de pronto consumo desde su pantalla: el alta con su campaña, que la lista muestra, y el cambio y la baja de sus líneas.</summary>
Public Class PromocionProntoConsumoTests
    <Fact>
    Public Sub CreaLaPromocionYCambiaYQuitaSuLinea()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim desc = "PRONTO " & Guid.NewGuid.ToString("N").Substring(0, 8)
        ' The form is passed through loadForm and then shown, which raises its Load event before
        ' any button is pressed.
        Dim frm = modPermisos.ClsPermisos.loadForm(New modVentas.FrmPromocionProntoConsumo, False)
        frm.Show()
        ConDialogos(Sub() Pulsar(frm, "btnAgregar"), Sub(d)
                                                         Campo(Of TextBox)(d, "txtDescripcion").Text = desc
                                                         Campo(d, "btnAceptar").PerformClick()
                                                     End Sub)
        ' Single proves that the dialog inserted exactly one promotion with this description, and
        ' its campaign is reached through Marketing.
        Dim prom = TablaDB.ClsEntidadAbstract.FillListBy(Of promocion)(conn, "descripcion", desc).Single
        Assert.Equal("PROMOCIONES PARA PRONTO CONSUMO", prom.Marketing.descripcion)
        Dim grilla = Control(Of DataGridView)(frm, "dgvPromociones")
        ' The new row is found by its formatted description, so the list already shows the
        ' promotion without another search.
        Dim fila = grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) r.Cells("colPromoDescrip").FormattedValue = desc)
        Assert.Equal("PRONTO CONSUMO", fila.Cells("colPromoTipo").FormattedValue)
        ' A second promotion of the same sitting takes the same campaign and goes after the first.
        ConDialogos(Sub() Pulsar(frm, "btnAgregar"), Sub(d)
                                                         Campo(Of TextBox)(d, "txtDescripcion").Text = desc & " 2"
                                                         Campo(d, "btnAceptar").PerformClick()
                                                     End Sub)
        Dim otra = TablaDB.ClsEntidadAbstract.FillListBy(Of promocion)(conn, "descripcion", desc & " 2").Single
        ' The two pairs are compared as arrays: the same marketing_id, and an orden one higher, so
        ' a first promotion with orden 3 gives the second orden 4.
        Assert.Equal({prom.marketing_id, prom.orden + 1}, {otra.marketing_id, otra.orden})

        ' The line of a product near its expiry, as the stock screens leave it.
        Dim prod As New producto With {.descripcion = "LECHE", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        ' The line is inserted straight into the database at 20 percent, so the screen sees it
        ' only after the search below reloads the grid.
        Dim lin As New promocion_linea With {.promocion_id = prom.id, .producto_id = prod.id, .descripcion = "LECHE", .tipo = "PORCENTAJE", .descuento = 20D}
        lin.Insert(conn, Nothing)
        Pulsar(frm, "btnBuscar")
        ' The promotion row is matched by the id of its bound item rather than by its position,
        ' and its first line is then chosen in the lines grid.
        Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, promocion).id = prom.id))
        Dim lineas = Control(Of DataGridView)(frm, "dgvPromocionLinea")
        Elegir(lineas, lineas.Rows(0))

        ConDialogos(Sub() Pulsar(frm, "btnModificarLinea"), Sub(d)
                                                                   ' The line changes from PORCENTAJE to IMPORTE with a
                                                                   ' value of 150, and the dialog is accepted through
                                                                   ' its AcceptButton.
                                                                   Campo(Of ComboBox)(d, "cbxLista").SelectedItem = "IMPORTE"
                                                                   Campo(Of TextBox)(d, "txtDato").Text = "150"
                                                                   d.AcceptButton.PerformClick()
                                                               End Sub)
        ' The line is read again from the database, so the asserts check the stored values and not
        ' the object built in the test.
        lin.Fill(lin.id, conn)
        Assert.Equal("IMPORTE", lin.tipo)
        Assert.Equal(150D, lin.descuento)

        ' The promotion and its line are selected again before the delete, so the delete acts on
        ' this promotion's line.
        Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, promocion).id = prom.id))
        Elegir(lineas, lineas.Rows(0))
        ConDialogos(Sub() Pulsar(frm, "btnEliminarLinea"), Nothing)
        ' After the delete no promocion_linea rows remain for the promotion, and this is checked
        ' in the database.
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of promocion_linea)(conn, "promocion_id", prom.id))
        frm.Close()
    End Sub
End Class
