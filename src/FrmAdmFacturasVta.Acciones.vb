Option Compare Text

Imports modEntities
Imports modEntities.ClsVariablesSesion
Imports modFunciones
Imports modPermisos
Imports modReportes

Partial Public Class FrmAdmFacturasVta
    Inherits System.Windows.Forms.Form

#Region "Pestaña y teclas"

    ''' <summary>
    ''' Turns on the form's key handling and basic hot keys only when agregarTodo is True, then
    ''' binds both NUEVO and ACCION 1 to btnNuevaFac on every call. QuitarHotKeys passes False to
    ''' the same ManejarKeyDown call, so this pair switches the form's keys on and off as the tab is
    ''' selected or left.
    ''' </summary>
    Private Sub ColocarHotKeys(ByVal agregarTodo As Boolean)
        If agregarTodo Then
            ClsEst.ManejarKeyDown(tbpFacturas.FindForm, True)
            ClsEst.HotKeysBasicas(tbpFacturas, tbpFacturas.FindForm)
        End If
        ClsEst.AddHotKey(tbpFacturas.FindForm, btnNuevaFac, "NUEVO", "Nueva Factura")
        ClsEst.AddHotKey(tbpFacturas.FindForm, btnNuevaFac, "ACCION 1", btnNuevaFac.Text)
    End Sub

    Private Sub QuitarHotKeys()
        ClsEst.ManejarKeyDown(tbpFacturas.FindForm, False)
    End Sub

    ''' <summary>
    ''' Also called by the hosting screen when the page lives in its TabControl. The search that Load
    ''' has just run is not repeated the first time.
    ''' </summary>
    Public Sub tbcPestanias_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tbcPestanias.SelectedIndexChanged
        ' When the page is not hosted in a TabControl, TryCast and ?. yield Nothing, the
        ' comparison is False, and every call only removes the hot keys.
        If TryCast(tbpFacturas.Parent, TabControl)?.SelectedTab Is tbpFacturas Then
            ' The flag is consumed once: clearing it means every later selection of the page runs
            ' the search again.
            If omitirBusquedaAlSeleccionarPestania Then
                omitirBusquedaAlSeleccionarPestania = False
            Else
                btnBuscarVentas_Click(btnBuscar, Nothing)
            End If
            ' Keys are registered again in full on each selection, because leaving the page
            ' removed them.
            ColocarHotKeys(True)
        Else
            QuitarHotKeys()
        End If
    End Sub

    Private Sub dtpFechas_KeyPress(sender As Object, e As KeyPressEventArgs) Handles dtpDesde.KeyPress, dtpHasta.KeyPress
        ' Enter in either date picker runs the same search as the button. Nothing is passed as the
        ' event args, so the search handler must not read e.
        If e.KeyChar = ChrW(Keys.Enter) Then btnBuscarVentas_Click(btnBuscar, Nothing)
    End Sub

    ''' <summary>Undoes UbicarFactura: the filters are enabled again and the list follows them.</summary>
    Private Sub chbActivarFiltros_CheckedChanged(sender As Object, e As EventArgs) Handles chbActivarFiltros.CheckedChanged
        ' Unchecking the box at the end of this handler raises this event again. The early exit
        ' stops that second pass from running a second search.
        If Not chbActivarFiltros.Checked Then Exit Sub
        ' The flag is cleared before the search, so the search runs with the panel's filters and
        ' not the located invoice's creation date.
        filtrarPorFechaCreacion = False
        pnlFiltros.Enabled = True
        spcInfoFacturas.Panel1Collapsed = True
        chbActivarFiltros.Visible = False
        chbActivarFiltros.Checked = False
        ' The search comes last, after the filters are enabled and the info panel collapsed, so it
        ' reads the restored filter state.
        btnBuscarVentas_Click(btnBuscar, Nothing)
    End Sub

    Private Sub dgvFacturas_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvFacturas.KeyDown
        ' F12 does nothing without a selected invoice. The permission is checked on every press
        ' before the internal-operation report opens for the current row's invoice.
        If e.KeyCode = Keys.F12 AndAlso FacturaSeleccionada() IsNot Nothing Then
            If usuario_autorizado.EstaAutorizado("REPORTE ASIENTO CONTABLE", "Habilita a ver el asiento contable de una operación.", 0) Then
                ClsReportes.reporteOperacionInterna(FacturaSeleccionada, Instancia)
            End If
        End If
    End Sub

#End Region

#Region "Grillas"

    ''' <summary>The invoice of the current row, or Nothing when no row is selected.</summary>
    Private Function FacturaSeleccionada() As factura
        ' An empty grid has no CurrentRow. A bound item that is not a factura also yields Nothing
        ' through TryCast.
        If dgvFacturas.CurrentRow Is Nothing Then Return Nothing
        Return TryCast(dgvFacturas.CurrentRow.DataBoundItem, factura)
    End Function

    ''' <summary>
    ''' The list is searched again before RefreshNeeded is raised, so handlers of the event run
    ''' after this screen's grid has been reloaded.
    ''' </summary>
    Private Sub Refrescar(motivo As ClsEnumerados.MotivoRefresh)
        btnBuscarVentas_Click(btnBuscar, Nothing)
        RaiseEvent RefreshNeeded(motivo)
    End Sub

    ''' <summary>
    ''' This must run after ClsFV.lstFactura is loaded. Under the project setting tested here, the
    ''' Legajo column replaces the proforma ticket column. Otherwise the ticket column shows only if
    ''' at least one listed invoice has a non-blank ticket_proforma, so an empty list hides it.
    ''' </summary>
    Private Sub SetColumnVisibility()
        Dim esBelvitix = Instancia.cfg.proyecto = cfg_Configuracion.cfg_proyecto.DIST_BELVITIX
        colTicketProforma.Visible = Not esBelvitix AndAlso ClsFV.lstFactura.Exists(Function(x) Not String.IsNullOrWhiteSpace(x.ticket_proforma))
        colLegajo.Visible = esBelvitix
    End Sub

    ''' <summary>
    ''' The image column shows the marks of the invoice's FACTURA.COMPROBANTE_ENVIADO characteristics,
    ''' oldest first, with their time and note in the tooltip.
    ''' </summary>
    Private Sub ProcessFacturaCaracteristicas(row As DataGridViewRow, factura As factura)
        Dim lst As New List(Of Image)
        ' The tooltip is reset first, because it is built by appending and would grow each time
        ' the same row is processed.
        row.Cells(colImg.Index).ToolTipText = ""
        ' Only characteristics of type FACTURA.COMPROBANTE_ENVIADO count. Ordering by inicio puts
        ' both the images and the tooltip lines oldest first.
        For Each fc In factura.lst_FacturaCaracteristica.FindAll(Function(x) x.Caracteristica.tipo = "FACTURA.COMPROBANTE_ENVIADO").OrderBy(Function(x) x.inicio)
            ' A characteristic without an image still adds its tooltip line. For example, two
            ' marks, one with no image, give one joined image and two tooltip lines.
            If fc.Caracteristica.vImagen(True, False) IsNot Nothing Then lst.Add(fc.Caracteristica.vImagen(True, False))
            ' Each line holds the start time in the general "g" date/time format, the description,
            ' and ": " plus the trimmed note only when the note is not blank.
            row.Cells(colImg.Index).ToolTipText &= fc.inicio.ToString("g") & " " & fc.Caracteristica.descripcion & If(String.IsNullOrWhiteSpace(fc.observacion_inicio), "", ": " & fc.observacion_inicio.Trim) & vbNewLine
        Next
        ' With no image the cell gets the vacio resource instead of Nothing, so the image column
        ' always has a picture to paint.
        row.Cells(colImg.Index).Value = If(lst.Count > 0, FuncUtiles.UnirImagenes(lst, 1), My.Resources.Resources.vacio)
    End Sub

    Private Sub dgvFacturaLineas_SelectionChanged(sender As Object, e As EventArgs) Handles dgvFacturaLineas.SelectionChanged
        ' The line object is read from the colLinFacturaLinea cell. ClsFV.FacturaLinea is the line
        ' that the photo, the line menu and the lot-expiry buttons work on.
        If dgvFacturaLineas.CurrentRow IsNot Nothing Then
            ClsFV.FacturaLinea = TryCast(dgvFacturaLineas.CurrentRow.Cells(colLinFacturaLinea.Index).Value, factura_linea)
        Else
            ClsFV.FacturaLinea = Nothing
        End If
        ' The photo is refreshed after ClsFV.FacturaLinea changes, because FotosLineaSeleccionada
        ' reads it.
        MostrarFoto()
    End Sub

    Private Sub dgvFacturaLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvFacturaLineas.DataBindingComplete
        ' Lines with EstadoFila "D" are ignored. The interest column shows only if some remaining
        ' line has a non-zero interes.
        colFacLinInteres.Visible = ClsFV.Factura.lst_FacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.interes <> 0)
    End Sub

    ''' <summary>The first photo of the selected line's product, when "Mostrar Imagen" is ticked.</summary>
    Private Sub MostrarFoto()
        Dim fotos = FotosLineaSeleccionada()
        ' Visible is set before Image on purpose. The image expression indexes fotos(0) only when
        ' Visible is True, which already requires a non-empty list. Unticking the box therefore
        ' also clears the image.
        pbxFoto.Visible = chkFoto.Checked AndAlso fotos.Count > 0
        pbxFoto.Image = If(pbxFoto.Visible, FuncUtiles.Bytes2Image(fotos(0).foto), Nothing)
    End Sub

    Private Function FotosLineaSeleccionada() As List(Of foto)
        ' A line with producto_id 0 has no product and so no photos. An empty list keeps the
        ' callers' fotos(0) out of reach.
        If dgvFacturaLineas.CurrentRow Is Nothing OrElse ClsFV.FacturaLinea.producto_id = 0 Then Return New List(Of foto)
        ' Photos with no bytes, or with a single byte or fewer, are dropped. The order of lst_Foto
        ' is kept, so "first" means the product's first usable photo.
        Return ClsFV.FacturaLinea.Producto.lst_Foto.FindAll(Function(x) x.foto IsNot Nothing AndAlso x.foto.Length > 1)
    End Function

    Private Sub chkFoto_CheckedChanged(sender As Object, e As EventArgs) Handles chkFoto.CheckedChanged
        MostrarFoto()
    End Sub

    Private Sub pbxFoto_Click(sender As Object, e As EventArgs) Handles pbxFoto.Click
        ' This builds the same filtered list that MostrarFoto used. The viewer gets all of the
        ' line's usable photos, starting from the one shown in the box.
        Dim fotos = FotosLineaSeleccionada()
        If fotos.Count = 0 Then Exit Sub
        Dim frm As New modImagenes.FrmImagen(fotos, fotos(0), True, True)
        frm.ShowDialog()
    End Sub

#End Region

#Region "Menús"

    Private Sub cmsFacturas_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsFacturas.Opening
        Dim fac = FacturaSeleccionada()
        ' All items of the menu's own Items collection are first enabled or disabled by whether a
        ' row is selected. The rules below then narrow this only when an invoice exists.
        For Each it As ToolStripItem In cmsFacturas.Items
            it.Enabled = fac IsNot Nothing
        Next
        If fac Is Nothing Then Exit Sub

        ' Items not tested against anulado keep the enabled state from the loop. Example: an
        ' annulled, conciliated sale still has its contract item enabled when it has a
        ' current-account payment.
        Dim anulada = fac.anulado > 0
        Dim esVenta = fac.tipo_factura = "VENTA"
        ' A return credit note needs a conciliated VENTA. The pre-note needs only a VENTA,
        ' conciliated or not.
        btnFacNotaCredDevol.Enabled = Not anulada AndAlso esVenta AndAlso fac.conciliado
        btnPreNotaDeCreditoPorDevolucion.Enabled = Not anulada AndAlso esVenta
        btnFacNotaCredConc.Enabled = Not anulada AndAlso fac.conciliado
        btnFacNotaDebito.Enabled = Not anulada AndAlso fac.conciliado
        ' The test variants are the mirror of the items above them. A conciliated invoice enables
        ' the official credit and debit notes and disables the test notes and test conciliation,
        ' and an unconciliated one does the reverse.
        btnNotaDeCreditoPorConceptoPrueba.Enabled = Not anulada AndAlso Not fac.conciliado
        btnNotaDeDebitoPrueba.Enabled = Not anulada AndAlso Not fac.conciliado
        btnConciliarPrueba.Enabled = Not anulada AndAlso Not fac.conciliado
        btnAnularFactura.Enabled = Not anulada
        ' Sending to the fiscal printer also needs the invoice's point of sale to be a fiscal
        ' printer.
        btnEnviarFiscal.Enabled = Not anulada AndAlso fac.conciliado AndAlso fac.Pto_vta.vEsImpresoraFiscal
        ' Only a manual invoice (a point of sale neither fiscal nor electronic) is converted to an electronic one.
        btnConvertirAFacturaElect.Enabled = Not anulada AndAlso fac.conciliado AndAlso Not fac.Pto_vta.vEsFiscal AndAlso Not fac.Pto_vta.v_FEWebService

        Dim motivo = ""
        ' sePuedeActualizarPrecios fills motivo by reference. Whatever text it leaves becomes the
        ' item's tooltip, whether or not the item is enabled.
        btnActualizarPrecios.Enabled = Not anulada AndAlso ClsFV.sePuedeActualizarPrecios(fac, motivo)
        btnActualizarPrecios.ToolTipText = motivo

        btnImprimirContratoCredito.Visible = cfg_Configuracion.Param_USA_CONTRATO_CTA_CTE
        ' The contract item's visibility comes from configuration. It is enabled by the presence
        ' of a "CTA CTE" payment, even on an annulled invoice.
        btnImprimirContratoCredito.Enabled = fac.lst_Pago.Exists(Function(x) x.Forma_pago.tipo = "CTA CTE")
        btnDistBelvitix.Visible = Instancia.cfg.proyecto = cfg_Configuracion.cfg_proyecto.DIST_BELVITIX
    End Sub

    Private Sub cmsFacturaLinea_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsFacturaLinea.Opening
        ' ClsFV.FacturaLinea is the line that dgvFacturaLineas_SelectionChanged stored. Lines
        ' without a product (id 0) have no lots to show.
        btnVerVencimientosFL.Enabled = dgvFacturaLineas.CurrentRow IsNot Nothing AndAlso ClsFV.FacturaLinea.producto_id > 0
    End Sub

    Private Sub cmsFormaPago_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsFormaPago.Opening
        Dim p = If(dgvPagos.CurrentRow Is Nothing, Nothing, TryCast(dgvPagos.CurrentRow.DataBoundItem, pago))
        ' Only current-account payments have a PagoCtaCte due date to change.
        ' CambiarVencimientoToolStripMenuItem_Click repeats this test on click.
        CambiarVencimientoToolStripMenuItem.Enabled = p IsNot Nothing AndAlso p.Forma_pago.tipo = "CTA CTE"
    End Sub

#End Region

#Region "Nuevos comprobantes"

    ''' <summary>Opens a sales or note screen modally and reloads the list when it is accepted.</summary>
    Private Sub AbrirComprobante(frm As Form)
        ' loadForm's return value replaces frm, so the form shown is the one it hands back.
        frm = ClsPermisos.loadForm(frm, True)
        ' MdiParent is cleared because WinForms refuses to show an MDI child with ShowDialog.
        frm.MdiParent = Nothing
        ' Only an accepted dialog reloads the list and raises NUEVO_COMPROBANTE. A cancelled one
        ' leaves the grid as it was.
        If frm.ShowDialog() = DialogResult.OK Then Refrescar(ClsEnumerados.MotivoRefresh.NUEVO_COMPROBANTE)
    End Sub

    Private Sub btnNuevaFac_Click(sender As Object, e As EventArgs) Handles btnNuevaFac.Click
        ' The third argument is True here and False for the test invoice button. btnFicticia_Click
        ' sets it the same way, True only for btnFiscal.
        AbrirComprobante(New FrmFacturaExistencia("FACTURA", True, True, ClsFV.Cliente.Entidad))
    End Sub

    Private Sub btnFacturaPrueba_Click(sender As Object, e As EventArgs) Handles btnFacturaPrueba.Click
        AbrirComprobante(New FrmFacturaExistencia("FACTURA", True, False, ClsFV.Cliente.Entidad))
    End Sub

    ''' <summary>A fictitious invoice (not real): the list paints it blue.</summary>
    Private Sub btnFacturaAzul_Click(sender As Object, e As EventArgs) Handles btnFacturaAzul.Click
        AbrirComprobante(New FrmFacturaExistencia("FACTURA", True, True, ClsFV.Cliente.Entidad, False))
    End Sub

    Private Sub btnFicticia_Click(sender As Object, e As EventArgs) Handles btnFiscal.Click, btnPrueba.Click
        Dim fac = FacturaSeleccionada()
        ' The new invoice is for the selected invoice's customer. With no row selected, it falls
        ' back to ClsFV.Cliente.Entidad.
        Dim ent = If(fac Is Nothing, ClsFV.Cliente.Entidad, fac.Entidad)
        AbrirComprobante(New FrmFacturaExistencia("FACTURA", True, sender Is btnFiscal, ent, False))
    End Sub

    Private Sub btnNotaDeCreditoPrueba_Click(sender As Object, e As EventArgs) Handles btnNotaDeCreditoPrueba.Click
        ' The note is opened for ClsFV.Cliente.Entidad, with no source invoice (Nothing).
        AbrirComprobante(New FrmNotaCD("CREDITO", ClsFV.Cliente.Entidad, False, Nothing, False))
    End Sub

    ''' <summary>A debit note to the customer that returns a rejected cheque.</summary>
    Private Sub btnDevolverChequeRechazado_Click(sender As Object, e As EventArgs) Handles btnDevolverChequeRechazado.Click
        AbrirComprobante(New FrmNotaCD("DEBITO", ClsFV.Cliente.Entidad, True, Nothing, True))
    End Sub

    ''' <summary>
    ''' A credit note returning what is left of the invoice's lines, on the screen that makes returns
    ''' (as the quick sale's return of the last sale does); FrmNotaCD makes notes by concept. The screen
    ''' turns the invoice's payments into the note's, so it gets the invoice read anew, as the quick sale
    ''' reads its last sale: a discarded return leaves the list's invoice with its own payments.
    ''' </summary>
    Private Sub btnFacNotaCredDevol_Click(sender As Object, e As EventArgs) Handles btnFacNotaCredDevol.Click
        Dim fac = FacturaSeleccionada()
        ' FacturaLeida hands the screen a separate object, so changes it makes never reach the
        ' grid's invoice unless the list is refreshed.
        If fac IsNot Nothing Then AbrirComprobante(New FrmVentaAgilProdCant(FacturaLeida(fac)))
    End Sub

    ''' <summary>The invoice read anew, for the screens that change the invoice they are given before it is saved.</summary>
    Private Function FacturaLeida(fac As factura) As factura
        ' The copy is filled by id on the session connection with no transaction, so it reflects
        ' what is saved, not any unsaved state of the grid's object.
        Dim leida As New factura
        leida.Fill(fac.id, Instancia.getConn)
        Return leida
    End Function

    Private Sub btnPreNotaDeCreditoPorDevolucion_Click(sender As Object, e As EventArgs) Handles btnPreNotaDeCreditoPorDevolucion.Click
        Dim fac = FacturaSeleccionada()
        ' Unlike the return note, the pre-note screen receives the grid's own invoice object.
        If fac IsNot Nothing Then AbrirComprobante(New FrmPreNotaCD("CREDITO", fac))
    End Sub

    Private Sub btnNotaCredConcepto_Click(sender As Object, e As EventArgs) Handles btnFacNotaCredConc.Click, btnNotaDeCreditoPorConceptoPrueba.Click
        Dim fac = FacturaSeleccionada()
        ' The third argument is True only for the conciliated variant. It follows the menu rules:
        ' btnFacNotaCredConc needs a conciliated invoice, and the test item needs an unconciliated
        ' one.
        If fac IsNot Nothing Then AbrirComprobante(New FrmNotaCD("CREDITO", fac.Entidad, sender Is btnFacNotaCredConc, Nothing, False))
    End Sub

    Private Sub btnNotaDebito_Click(sender As Object, e As EventArgs) Handles btnFacNotaDebito.Click, btnNotaDeDebitoPrueba.Click
        Dim fac = FacturaSeleccionada()
        ' CType to Boolean? selects FrmNotaCD's constructor that takes the invoice and a nullable
        ' flag. The flag is True for the official debit note and False for the test one.
        If fac IsNot Nothing Then AbrirComprobante(New FrmNotaCD(fac, CType(sender Is btnFacNotaDebito, Boolean?)))
    End Sub

#End Region

#Region "Impresión y envío"

    Private Sub btnImprimirFactura_Click(sender As Object, e As EventArgs) Handles btnImprimirFactura.Click
        ' No invoice is passed to these print calls. The selected row only gates them, and the
        ' printed voucher is the one ClsFV holds.
        If FacturaSeleccionada() IsNot Nothing Then ClsFV.ImprimirReporteComprobanteVenta(False, True, False, True)
    End Sub

    Private Sub btnImprimirFacturaA4_Click(sender As Object, e As EventArgs) Handles btnImprimirFacturaA4.Click
        ' The same call as plain printing, with the report type forced to "FE A4".
        If FacturaSeleccionada() IsNot Nothing Then ClsFV.ImprimirReporteComprobanteVenta(False, True, False, True, tipoReporteForzado:="FE A4")
    End Sub

    Private Sub btnFirmarFactura_Click(sender As Object, e As EventArgs) Handles btnFirmarFactura.Click
        If FacturaSeleccionada() IsNot Nothing Then ClsFV.ImprimirReporteComprobanteVenta(False, True, True, True)
    End Sub

    Private Sub btnEnviarMailFactura_Click(sender As Object, e As EventArgs) Handles btnEnviarMailFactura.Click
        If FacturaSeleccionada() IsNot Nothing Then ClsFV.ImprimirReporteComprobanteVenta(True, True, False, True)
    End Sub

    Private Sub btnFacImprimirCopia_Click(sender As Object, e As EventArgs) Handles btnFacImprimirCopia.Click
        If FacturaSeleccionada() IsNot Nothing Then ClsFV.ImprimirCopiaFacturaVenta()
    End Sub

    Private Sub btnImprimirSinGarantia_Click(sender As Object, e As EventArgs) Handles btnImprimirSinGarantia.Click
        If FacturaSeleccionada() IsNot Nothing Then ClsFV.ImprimirComprobanteSinGarantia(FacturaSeleccionada)
    End Sub

    Private Sub btnImprimirContratoCredito_Click(sender As Object, e As EventArgs) Handles btnImprimirContratoCredito.Click
        ' The selected invoice is passed to the named contract report. The menu enables this item
        ' only when the invoice has a current-account payment.
        If FacturaSeleccionada() IsNot Nothing Then ClsFV.ImprimirContrato("CONTRATO TALRIRIO CONFORT", FacturaSeleccionada)
    End Sub

    Private Sub btnImprimirGiftCard_Click(sender As Object, e As EventArgs) Handles btnImprimirGiftCard.Click
        Dim fac = FacturaSeleccionada()
        If fac Is Nothing Then Exit Sub
        ' Gift cards are read with one query per invoice line and flattened into
        ' ClsFV.lstGiftCardsEmitidas. This list must be set before MostrarGiftCardsEmitidas, which
        ' takes no argument.
        ClsFV.lstGiftCardsEmitidas = fac.lst_FacturaLinea.SelectMany(Function(l) gift_card.FillListByFacturaLinea(l.id, Instancia.getConn)).ToList
        If ClsFV.lstGiftCardsEmitidas.Count = 0 Then
            MessageBox.Show("La factura no tiene Gift Cards emitidas.", "Atención")
        Else
            ClsFV.MostrarGiftCardsEmitidas()
        End If
    End Sub

    ''' <summary>The sales voucher without amounts (rptComprobanteVenta without values).</summary>
    Private Sub btnImprimirSinPrecios_Click(sender As Object, e As EventArgs) Handles btnImprimirSinPrecios.Click, btnCzImprimirRemitoSinValor.Click
        MostrarComprobanteVenta(True)
    End Sub

    Private Sub btnCzImprimirRemito_Click(sender As Object, e As EventArgs) Handles btnCzImprimirRemito.Click
        MostrarComprobanteVenta(False)
    End Sub

    ''' <summary>
    ''' Both remito buttons end here, and sinValor chooses the copy without amounts. The report is
    ''' loaded before it is given to the viewer, and the form opens non-modally, so several can stay
    ''' open.
    ''' </summary>
    Private Sub MostrarComprobanteVenta(sinValor As Boolean)
        If FacturaSeleccionada() Is Nothing Then Exit Sub
        Dim frm As New FrmConsultaReports
        Dim rpt As New rptComprobanteVenta(Instancia)
        rpt.CargarDatos(FacturaSeleccionada, sinValor, Nothing)
        frm.ReportViewer1.Report = rpt
        frm.ReportViewer1.RefreshReport()
        frm.Show()
    End Sub

    Private Sub btnCzImprimirRemitoFactura_Click(sender As Object, e As EventArgs) Handles btnCzImprimirRemitoFactura.Click
        Dim lst = FacturasSeleccionadas()
        ' Every selected invoice goes into one print job. The point of sale of the first invoice
        ' in SelectedRows is used for all of them, and an empty selection prints nothing.
        If lst.Count > 0 Then ClsFV.ImprimirFacturasBelvitix(lst, lst(0).Pto_vta, "")
    End Sub

    ''' <summary>One coupon per instalment of the selected invoice's current-account payments.</summary>
    Private Sub btnCzImprimirChequera_Click(sender As Object, e As EventArgs) Handles btnCzImprimirChequera.Click
        Dim fac = FacturaSeleccionada()
        If fac Is Nothing Then Exit Sub
        ' The coupons are built as HTML text, a heading plus one paragraph per coupon, and shown
        ' through rptHtml. An invoice with no current-account payment shows only the heading.
        Dim cupones As New Text.StringBuilder($"<h1>Chequera {fac.v_PrefijoTipoNro} - {fac.vEntidadApeYNom}</h1>")
        For Each p In fac.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")
            ' Math.Max turns 0 or a negative instalment count into one coupon for the whole
            ' amount.
            Dim cuotas = Math.Max(p.PagoCtaCte.cuotas, 1)
            For i = 1 To cuotas
                ' Coupon i is due i−1 months after the payment's due date, and each coupon shows
                ' the amount divided by cuotas and rounded to 2 decimals. Example: 1000 in 3
                ' instalments gives three coupons of 333.33, totalling 999.99.
                cupones.Append($"<p>Cuota {i}/{cuotas} - Vence {p.PagoCtaCte.vencimiento.AddMonths(i - 1):d} - Importe {Math.Round(p.importe / cuotas, 2):N2}</p>")
            Next
        Next
        Dim frm As New FrmConsultaReports
        Dim rpt As New rptHtml
        rpt.CargarDatos(cupones.ToString)
        frm.ReportViewer1.Report = rpt
        frm.ReportViewer1.RefreshReport()
        frm.Show()
    End Sub

    Private Function FacturasSeleccionadas() As List(Of factura)
        ' Rows whose bound item is not a factura are skipped, so the list may be shorter than the
        ' selection.
        Return dgvFacturas.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) TryCast(r.DataBoundItem, factura)).Where(Function(f) f IsNot Nothing).ToList
    End Function

    Private Sub btnImprimirComanda_Click(sender As Object, e As EventArgs) Handles btnImprimirComanda.Click
        If FacturaSeleccionada() IsNot Nothing Then ClsFV.ImprimirComanda(FacturaSeleccionada)
    End Sub

    Private Sub btnComanda_Click(sender As Object, e As EventArgs) Handles btnComanda.Click
        ' Only the selection is checked here. ImprimirFacturaPruebaComanda takes no invoice and
        ' works on what ClsFV holds.
        If FacturaSeleccionada() IsNot Nothing Then ClsFV.ImprimirFacturaPruebaComanda()
    End Sub

#End Region

#Region "Modificaciones"

    Private Sub btnModificarNro_Click(sender As Object, e As EventArgs) Handles btnModificarNro.Click
        ' Each Modificar call on ClsFV returns whether something was saved. The list refreshes
        ' only on True.
        If FacturaSeleccionada() IsNot Nothing AndAlso ClsFV.ModificarNroFactura() Then Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
    End Sub

    Private Sub btnModificarVencimiento_Click(sender As Object, e As EventArgs) Handles btnModificarVencimiento.Click
        If FacturaSeleccionada() IsNot Nothing AndAlso ClsFV.ModificarVencimientoFactura() Then Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
    End Sub

    ''' <summary>
    ''' Changes the due date of the current-account payment chosen in the payments grid, and of its instalments'
    ''' entries in the journal, where the accrual of penalty interest and the bank debit files read the debt's due dates.
    ''' </summary>
    Private Sub CambiarVencimientoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CambiarVencimientoToolStripMenuItem.Click
        ' The payment is read again from the payments grid and the current-account test repeated,
        ' so the change runs only on a valid payment however the item was reached.
        Dim p = If(dgvPagos.CurrentRow Is Nothing, Nothing, TryCast(dgvPagos.CurrentRow.DataBoundItem, pago))
        If p Is Nothing OrElse p.Forma_pago.tipo <> "CTA CTE" Then Exit Sub
        ' The input dialog is a date field ("F"c) prefilled with the payment's current due date.
        ' The accepted value comes back in frm.Tag.
        Dim frm As New FrmIngresar("Indique el vencimiento del pago:", "Vencimiento", p.PagoCtaCte.vencimiento.ToShortDateString, "F"c, 0, True, False)
        If frm.ShowDialog() <> DialogResult.OK Then Exit Sub
        p.PagoCtaCte.vencimiento = CDate(frm.Tag)
        ' Each Update here and in the loop runs without a transaction (Nothing). A failure
        ' part-way leaves the payment and any earlier entries already changed.
        p.PagoCtaCte.Update(Instancia.getConn, Nothing)
        ' Only instalment entries (cuota > 0) of the selected invoice's process are changed, and
        ' only those whose "pago_id" extra value equals this payment's id as text.
        For Each ld In libro_diario.FillListByProceso(FacturaSeleccionada.proceso_id, Instancia.getConn).Where(Function(l) l.cuota > 0 AndAlso l.getAdicional("pago_id") = CStr(p.id))
            ' The schedule is the coupon book's: instalment n falls n−1 months after the new date.
            ' Example: new date 10 March and cuota 3 give 10 May.
            ld.vencimiento = p.PagoCtaCte.vencimiento.AddMonths(ld.cuota - 1)
            ld.Update(Instancia.getConn, Nothing)
        Next
        Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
    End Sub

    Private Sub btnModificarObservacion_Click(sender As Object, e As EventArgs) Handles btnModificarObservacion.Click
        If FacturaSeleccionada() IsNot Nothing AndAlso ClsFV.ModificarObservacionFactura() Then Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
    End Sub

    Private Sub btnModifFormaPago_Click(sender As Object, e As EventArgs) Handles btnModifFormaPago.Click
        If FacturaSeleccionada() IsNot Nothing AndAlso ClsVentaAgilProdCant.ModificarPagosFactura(FacturaSeleccionada) Then Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
    End Sub

    Private Sub btnFacModificarVendedor_Click(sender As Object, e As EventArgs) Handles btnFacModificarVendedor.Click
        Dim fac = FacturaSeleccionada()
        If fac Is Nothing Then Exit Sub
        ' The vendor picker lists the session's vendors, preselects the invoice's current
        ' usuario_id as text, and returns the chosen usuario in Tag.
        Dim frm As New FrmIngresar("Indique el vendedor de la factura:", "Vendedor", ClsEnumerados.Instancia.lstVendedor, "id", "ApeyNom", CStr(fac.usuario_id), "Vendedor")
        If frm.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim anterior = fac.usuario_id
        fac.usuario_id = CType(frm.Tag, usuario).id
        ' If the save fails, the old vendor is put back on the grid's object so it does not show a
        ' value that was never stored.
        If GuardarEncabezado(fac) Then Refrescar(ClsEnumerados.MotivoRefresh.Modificado) Else fac.usuario_id = anterior
    End Sub

    ''' <summary>The legajo of the Cz items is kept in ticket_proforma (the Legajo column shows it).</summary>
    Private Sub btnCzModificarLegajo_Click(sender As Object, e As EventArgs) Handles btnCzModificarLegajo.Click
        Dim fac = FacturaSeleccionada()
        If fac Is Nothing Then Exit Sub
        ' This is a text input ("S"c) prefilled with the current legajo. The answer is trimmed,
        ' and the old value is restored if the save fails.
        Dim frm As New FrmIngresar("Indique el legajo:", "Legajo", fac.ticket_proforma, "S"c, 0, True, False)
        If frm.ShowDialog() <> DialogResult.OK Then Exit Sub
        Dim anterior = fac.ticket_proforma
        fac.ticket_proforma = CStr(frm.Tag).Trim
        If GuardarEncabezado(fac) Then Refrescar(ClsEnumerados.MotivoRefresh.Modificado) Else fac.ticket_proforma = anterior
    End Sub

    ''' <summary>
    ''' ClsFV.Factura is set before the transaction starts because PersistirEncabFactura takes no
    ''' argument and saves that invoice. It stays set after the save. Any exception rolls back,
    ''' shows the message and returns False, which callers use to undo their change.
    ''' </summary>
    Private Function GuardarEncabezado(fac As factura) As Boolean
        ClsFV.Factura = fac
        ClsFV.IniciarTrn()
        Try
            ClsFV.PersistirEncabFactura()
            ClsFV.gettrn.Commit()
            Return True
        Catch ex As Exception
            ClsFV.gettrn.Rollback()
            MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try
    End Function

    Private Sub btnCzModificarFecha_Click(sender As Object, e As EventArgs) Handles btnCzModificarFecha.Click
        ' The date change works on the whole multi-selection. It needs at least one selected row,
        ' and the prefilled date is ClsMain.FechaHoy.
        If dgvFacturas.SelectedRows.Count = 0 Then Exit Sub
        Dim frm As New FrmIngresar("Indique la nueva fecha de las facturas seleccionadas:", "Fecha", ClsMain.FechaHoy.ToShortDateString, "F"c, 0, True, False)
        If frm.ShowDialog() <> DialogResult.OK Then Exit Sub
        ClsFV.ModificarFechaFactura(dgvFacturas.SelectedRows, CDate(frm.Tag))
        ' ModificarFechaFactura returns nothing here, so the list is refreshed even if no date was
        ' changed.
        Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
    End Sub

    Private Sub btnEnviarFiscal_Click(sender As Object, e As EventArgs) Handles btnEnviarFiscal.Click
        ' enviarAFiscal's own True result triggers the refresh. Exceptions land in the Catch block
        ' below.
        Try
            If FacturaSeleccionada() IsNot Nothing AndAlso ClsFV.enviarAFiscal() Then Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
        Catch ex As Exception
            ' No controller or no open fiscal lot: the send's transaction is undone and the reason shown.
            ClsVariablesSesion.Instancia.getTrnActiva?.Rollback()
            MessageBox.Show(ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnConvertirAFacturaElect_Click(sender As Object, e As EventArgs) Handles btnConvertirAFacturaElect.Click
        If FacturaSeleccionada() IsNot Nothing AndAlso ClsFV.convertirAFE() Then Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
    End Sub

    Private Sub btnFacReasiento_Click(sender As Object, e As EventArgs) Handles btnFacReasiento.Click
        ' ReAsiento takes no invoice. The commit covers everything it writes, and any exception
        ' rolls all of it back.
        If FacturaSeleccionada() Is Nothing Then Exit Sub
        ClsFV.IniciarTrn()
        Try
            ClsFV.ReAsiento()
            ClsFV.gettrn.Commit()
            MessageBox.Show("El asiento de la factura se generó nuevamente.", "Éxito")
        Catch ex As Exception
            ClsFV.gettrn.Rollback()
            MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnActualizarPrecios_Click(sender As Object, e As EventArgs) Handles btnActualizarPrecios.Click
        Dim fac = FacturaSeleccionada()
        Dim motivo = ""
        If fac Is Nothing Then Exit Sub
        ' The menu already disabled this item when prices cannot be updated. The test runs again
        ' on click and shows the reason as text.
        If Not ClsFV.sePuedeActualizarPrecios(fac, motivo) Then
            MessageBox.Show(motivo, "Atención")
            Exit Sub
        End If
        ' ActualizarPreciosFacturaVta works on lists. A one-element list is passed, and any
        ' invoice it cannot update comes back in lstError.
        Dim lst As New List(Of factura) From {fac}
        Dim lstError As New List(Of factura)
        ClsFV.ActualizarPreciosFacturaVta(lst, lstError)
        If lstError.Count > 0 Then
            MessageBox.Show("No se pudieron actualizar los precios de la factura " & fac.v_PrefijoTipoNro, "Atención")
        Else
            Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
        End If
    End Sub

    ''' <summary>Sends the web-shop points that a credit note returns: each item runs the update its name says.</summary>
    Private Sub btnActualizarDelicoins_Click(sender As Object, e As EventArgs) Handles btnActualizarDelicoins.Click, btnActualizarElvafen.Click
        Dim fac = FacturaSeleccionada()
        ' Only credit notes return points. Other invoice types leave silently.
        If fac Is Nothing OrElse fac.tipo_factura <> "NOTA DE CREDITO" Then Exit Sub
        Dim errores = ""
        ClsFV.IniciarTrn()
        Try
            ' The callee appends its problems to errores. Those problems do not stop the commit;
            ' only an exception rolls back, and its message is appended too.
            If sender Is btnActualizarElvafen Then ClsFV.actualizarElvafenSimpleCommerce(fac, errores) Else ClsFV.actualizarDelicoinsSimpleCommerce(fac, errores)
            ClsFV.gettrn.Commit()
        Catch ex As Exception
            ClsFV.gettrn.Rollback()
            errores &= ex.Message
        End Try
        ' An empty errores string means success, so any text collected from the callee or the
        ' exception is shown instead of the success message.
        MessageBox.Show(If(errores = "", "Los puntos se actualizaron correctamente.", errores), "Delicoins")
    End Sub

    Private Sub btnVerVencimientos_Click(sender As Object, e As EventArgs) Handles btnVerVencimientos.Click, btnVerVencimientosFL.Click
        Dim fac = FacturaSeleccionada()
        If fac Is Nothing Then Exit Sub
        ' The line-menu button asks only for the selected line's product. The other button
        ' collects the invoice's distinct product ids, skipping lines without a product.
        Dim ids = If(sender Is btnVerVencimientosFL, New List(Of Integer) From {ClsFV.FacturaLinea.producto_id},
                     fac.lst_FacturaLinea.Where(Function(l) l.producto_id > 0).Select(Function(l) l.producto_id).Distinct.ToList)
        ' One lot query runs per product id, with the same date and zero arguments each time, and
        ' the results are flattened into one list.
        Dim lotes = ids.SelectMany(Function(id) producto_lote.FillListByParameters(Instancia.getConn, Date.MinValue, Date.MinValue, id, 0)).ToList
        If lotes.Count = 0 Then
            MessageBox.Show("No hay lotes con vencimiento para los productos de la factura.", "Vencimientos")
        Else
            Dim frm As New FrmGrillaConBuscador(lotes, "Vencimiento de Lotes", True)
            frm.ShowDialog()
        End If
    End Sub

#End Region

#Region "Anulación y conciliación"

    Private Sub btnAnularFactura_Click(sender As Object, e As EventArgs) Handles btnAnularFactura.Click
        Dim fac = FacturaSeleccionada()
        If fac Is Nothing Then Exit Sub
        ' An annulled invoice is refused here as well as in the menu, because this handler can be
        ' reached without the menu.
        If fac.anulado > 0 Then
            MessageBox.Show($"La factura {fac.v_PrefijoTipoNro} ya está anulada.", "Atención")
            Exit Sub
        End If
        ' Button2 makes "No" the default answer, so pressing Enter does not annul.
        If MessageBox.Show($"¿Está seguro de que desea anular la factura {fac.v_PrefijoTipoNro}?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            If ClsFV.AnularFacturaControles(fac) Then Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
        End If
    End Sub

    Private Sub btnEliminarFactura_Click(sender As Object, e As EventArgs) Handles btnEliminarFactura.Click
        Dim fac = FacturaSeleccionada()
        If fac Is Nothing Then Exit Sub
        ' The confirmation defaults to "No". Only "Yes" continues.
        If MessageBox.Show($"¿Está seguro de que desea eliminar la factura {fac.v_PrefijoTipoNro}?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
        ' As in GuardarEncabezado, EliminarFactura works on ClsFV.Factura, so it is set before the
        ' transaction.
        ClsFV.Factura = fac
        ClsFV.IniciarTrn()
        Try
            If ClsFV.EliminarFactura() Then
                ClsFV.gettrn.Commit()
                Refrescar(ClsEnumerados.MotivoRefresh.Eliminado)
            Else
                ' A False result rolls back with no message of its own here. Only an exception
                ' shows the error text.
                ClsFV.gettrn.Rollback()
            End If
        Catch ex As Exception
            ClsFV.gettrn.Rollback()
            MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub btnConciliarPrueba_Click(sender As Object, e As EventArgs) Handles btnConciliarPrueba.Click
        Dim fac = FacturaSeleccionada()
        If fac Is Nothing Then Exit Sub
        ' The menu disables test conciliation for conciliated invoices; this guard covers other
        ' ways of reaching the handler.
        If fac.conciliado Then
            MessageBox.Show($"El comprobante {fac.v_PrefijoTipoNro} ya ha sido conciliado.", "Atención")
            Exit Sub
        End If
        ' The screen marks the invoice it is given official on the chosen point of sale as it proposes the number, so it
        ' gets the invoice read anew: a cancelled conciliation leaves the list's invoice a test one.
        Dim frm = ClsPermisos.loadForm(New FrmConciliarPrueba(FacturaLeida(fac), True), True)
        ' The form is shown modally like the voucher screens, so its MdiParent is cleared. Only an
        ' accepted conciliation refreshes the list.
        frm.MdiParent = Nothing
        If frm.ShowDialog() = DialogResult.OK Then Refrescar(ClsEnumerados.MotivoRefresh.Modificado)
    End Sub

#End Region

End Class
