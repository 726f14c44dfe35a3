Imports modEntities
Imports Xunit

''' <summary>Las promociones de pronto consumo desde su pantalla: el alta con su campaña, y el cambio y la baja de sus líneas.</summary>
Public Class PromocionProntoConsumoTests
    <Fact>
    Public Sub CreaLaPromocionYCambiaYQuitaSuLinea()
        BaseDatos.AbrirSesion()
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim desc = "PRONTO " & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim frm As New modVentas.FrmPromocionProntoConsumo
        frm.Show()
        ConDialogos(Sub() Clic(frm, "btnAgregar_Click"), Sub(d)
                                                            Campo(Of TextBox)(d, "txtDescripcion").Text = desc
                                                            Clic(d, "btnAceptar_Click")
                                                        End Sub)
        Dim prom = TablaDB.ClsEntidadAbstract.FillListBy(Of promocion)(conn, "descripcion", desc).Single
        Assert.Equal("PRONTO CONSUMO", prom.tipo)
        Assert.Equal("PROMOCIONES PARA PRONTO CONSUMO", prom.Marketing.descripcion)

        ' The line of a product near its expiry, as the stock screens leave it.
        Dim prod As New producto With {.descripcion = "LECHE", .cod_bar = Guid.NewGuid.ToString("N").Substring(0, 12)}
        prod.Insert(conn, Nothing)
        Dim lin As New promocion_linea With {.promocion_id = prom.id, .producto_id = prod.id, .descripcion = "LECHE", .tipo = "PORCENTAJE", .descuento = 20D}
        lin.Insert(conn, Nothing)
        Clic(frm, "btnBuscar_Click")
        Dim grilla = Control(Of DataGridView)(frm, "dgvPromociones")
        Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, promocion).id = prom.id))
        Dim lineas = Control(Of DataGridView)(frm, "dgvPromocionLinea")
        Elegir(lineas, lineas.Rows(0))

        ConDialogos(Sub() Clic(frm, "btnModificarLinea_Click"), Sub(d)
                                                                   Campo(Of ComboBox)(d, "cbxLista").SelectedItem = "IMPORTE"
                                                                   Campo(Of TextBox)(d, "txtDato").Text = "150"
                                                                   Clic(d, "btnAceptar_Click")
                                                               End Sub)
        lin.Fill(lin.id, conn)
        Assert.Equal("IMPORTE", lin.tipo)
        Assert.Equal(150D, lin.descuento)

        Elegir(grilla, grilla.Rows.Cast(Of DataGridViewRow).Single(Function(r) DirectCast(r.DataBoundItem, promocion).id = prom.id))
        Elegir(lineas, lineas.Rows(0))
        ConDialogos(Sub() Clic(frm, "btnEliminarLinea_Click"), Nothing)
        Assert.Empty(TablaDB.ClsEntidadAbstract.FillListBy(Of promocion_linea)(conn, "promocion_id", prom.id))
        frm.Close()
    End Sub
End Class
