Imports modEntities
Imports Xunit

''' <summary>La promoción con sus líneas desde FrmPromocionNueva: sin descripción no se guarda; guardada, se vuelve a abrir y se modifica.</summary>
Public Class PromocionNuevaTests
    <Fact>
    Public Sub GuardaLaPromocionConSuPrimeraLineaYLaModifica()
        ' The session is opened before anything reads ClsVariablesSesion.Instancia, whose
        ' connection and MDI window the rest of the test uses.
        BaseDatos.AbrirSesion()
        ' The account is inserted first so the promotion has a real cuenta_id to store, and its id
        ' is checked after both saves.
        Dim cta As New cuenta With {.descripcion = "DESCUENTOS PROMOCION"}
        cta.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        ' An eight-character random suffix keeps the description unique, so the later FillListBy
        ' lookup by description can use Single.
        Dim desc = "PROMO " & Guid.NewGuid.ToString("N").Substring(0, 8)

        Dim mdi As modVentas.FrmPrincipal = ClsVariablesSesion.Instancia.GetMDI
        mdi.mnuVentas.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Nueva promoción").PerformClick()
        ' Last takes the most recently added promotion child, which is the one this menu click
        ' just opened even if other promotion windows are open.
        Dim frm = mdi.MdiChildren.OfType(Of modVentas.FrmPromocionNueva).Last
        ' La línea nueva se pide desde el menú del botón derecho de la grilla de líneas.
        Dim lineas = Control(Of DataGridView)(frm, "dgvPromocionLinea")
        ConDialogos(Sub() Pulsar(lineas.ContextMenuStrip.Items("btnNuevaPromocionLinea")),
                    Sub(d)
                        Campo(Of TextBox)(d, "txtDescripcion").Text = "10% EN TODO"
                        Campo(Of NumericUpDown)(d, "nudValor").Value = 10
                        Clic(d, "btnAceptar_Click")
                    End Sub)
        ' Accepting the line dialog must leave exactly one row in the lines grid.
        Assert.Equal(1, lineas.Rows.Count)
        Control(Of CheckBox)(frm, "chkDescuento").Checked = True
        ' The account is set on the ClsPromocion held by the form rather than through a control on
        ' the screen.
        Campo(Of modStock.ClsPromocion)(frm, "Cls").Promocion.cuenta_id = cta.id

        ' The first save runs with an empty description, so the form staying open is the sign that
        ' the save was refused.
        Clic(frm, "btnGuardar_Click")
        Assert.False(frm.IsDisposed)
        Control(Of TextBox)(frm, "txtDescripcion").Text = desc
        Clic(frm, "btnGuardar_Click")
        ' With a description the same button saves and the form disposes itself.
        Assert.True(frm.IsDisposed)

        Dim prom = TablaDB.ClsEntidadAbstract.FillListBy(Of promocion)(ClsVariablesSesion.Instancia.getConn, "descripcion", desc).Single
        Assert.Equal(cta.id, prom.cuenta_id)
        ' The stored type is "NORMAL", and the 10 typed in nudValor is stored as the line's
        ' descuento.
        Assert.Equal("NORMAL", prom.tipo)
        Assert.Equal(10D, prom.lstPromocionLinea.Single.descuento)

        ' Opening the form with the saved promotion edits it, so the second save must update that
        ' same id, which Fill reads back below with its account and line kept.
        Using editar As New modVentas.FrmPromocionNueva(prom)
            editar.Show()
            Control(Of TextBox)(editar, "txtDescripcion").Text = desc & " MOD"
            Clic(editar, "btnGuardar_Click")
        End Using
        Dim leida As New promocion
        leida.Fill(prom.id, ClsVariablesSesion.Instancia.getConn)
        Assert.Equal(desc & " MOD", leida.descripcion)
        Assert.Equal(cta.id, leida.cuenta_id)
        Assert.Equal("10% EN TODO", leida.lstPromocionLinea.Single.descripcion)
    End Sub
End Class
