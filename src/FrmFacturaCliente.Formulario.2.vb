' Drives the customer invoice screen: changing the ticket type, point of sale or fiscal combo
' rebinds the fiscal printer and its lot, fetches the next invoice number and adjusts
' consumer-final settings. Context menus for lines and payments enable their actions from the line
' or payment last stored in the FacturaLinea and Pago fields, and grid events keep the save
' button, styles and totals in step with the bound lists. Dialog-driven handlers add advances and
' change discounts or prices on Factura's lines, then call ActualizarLines/ActualizarLineas to
' refresh. Option Compare Text makes every string comparison here case-insensitive, so a ticket
' type "t" also matches "T".
Option Compare Text

Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms.Control
Imports modCuentas
Imports modEntities
Imports modEstilos.ClsEstilo
Imports modFunciones
Imports modFunciones.FuncUtiles
Imports modFunciones.FuncionesVarias
Imports modImagenes
Imports modPermisos
Imports modRecursos
Imports modReportes
Imports modServicios
Imports modTesoreria


Partial Public Class FrmFacturaCliente
    Inherits Form

    ''' <summary>
    ''' Re-entrancy guard: moving cbxPtoVta.SelectedIndex inside the selection handler raises the
    ''' same handler again, and while this flag is True the nested run will not jump again, so a
    ''' failed printer moves the selection at most one step.
    ''' </summary>
    Private bSaltandoPtoVtaSinFiscal As Boolean


    ''' <summary>
    ''' With toda True it also resets totals, invoice number and observation; with False only the
    ''' product and service entry boxes are cleared.
    ''' </summary>
    Private Sub LimpiarFactura(ByVal toda As Boolean)

        If toda Then
            ' The "c" format uses the current culture's currency symbol and decimals.
            lblTotalFactura.Text = String.Format("Total: {0:c}", 0)
            lblTotalPago.Text = String.Format("Total Pesos: {0:c}", 0)
            txtNroFact.Text = ""
            txtObservacion.Text = ""
        End If

        txtCodigoProducto.Text = ""
        txtServicio.Text = ""

    End Sub

    ''' <summary>
    ''' Shared by the type, fiscal and point-of-sale combos; the sender tells which one changed, and
    ''' only a change outside cbxFiscal rebinds the fiscal list.
    ''' </summary>
    Private Sub cbxTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipo.SelectedIndexChanged, cbxFiscal.SelectedIndexChanged, cbxPtoVta.SelectedIndexChanged

        If Not cbxPtoVta.SelectedItem Is Nothing Then

            With CType(cbxPtoVta.SelectedItem, pto_vta)

                chkObservaciones.Checked = .vObservaciones

                ' The fiscal panel shows for ticket type "T", or for a fiscal point of sale that
                ' does not use the web service flag.
                pnlFiscal.Visible = (cbxTipo.Text = "T" OrElse (.vEsFiscal And Not .v_FEWebService))

                ' Verifico si la impresora Fiscal del Pto Vta, esta predeterminada
                If (.vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0) Then

                    'Obtengo el estado del pto Fiscal
                    If (Not iFiscal.ControlarSiTieneFiscal(.PtoVtaFiscal)) Then
                        ' Si no tengo comunicacion con la impresora,salgo de la rutina
                        MessageBox.Show("No se pudo establecer la comunicacion con la impresora Fiscal" & vbCrLf & iFiscal.oFiscalElectronica.Errmensaje, "Error Comunicacion", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' On a failed printer, steps to a neighbouring point of sale: index 0 goes
                        ' to 1, any other index goes one back, e.g. 2 of 3 goes to 1; this
                        ' recursive run handles the new selection fully.
                        If cbxPtoVta.Items.Count > 1 AndAlso Not bSaltandoPtoVtaSinFiscal Then
                            bSaltandoPtoVtaSinFiscal = True
                            If cbxPtoVta.SelectedIndex = 0 Then
                                cbxPtoVta.SelectedIndex += 1
                            Else
                                cbxPtoVta.SelectedIndex -= 1
                            End If
                            bSaltandoPtoVtaSinFiscal = False
                        End If
                        ' Leaving here also skips the lot, number and validation steps below for
                        ' the failing point of sale.
                        Exit Sub
                    End If

                    'Si el tipo de comprobante es T(Ticket Fiscal) , voy hacia el otro Tipo
                    If (cbxTipo.Text = "T" And cbxTipo.Items.Count > 1) Then
                        ' A fiscal point of sale moves type "T" to the adjacent type; that
                        ' assignment raises this handler again with cbxTipo as sender.
                        If cbxTipo.SelectedIndex = 0 Then
                            cbxTipo.SelectedIndex += 1
                        Else
                            cbxTipo.SelectedIndex -= 1
                        End If
                    End If
                End If

            End With

            'si el combobox es otro que el de Fiscal, cargo este combo
            If Not sender Is cbxFiscal Then
                ' Only fiscal records not marked baja and belonging to the selected point of sale
                ' are listed; rebinding the DataSource can itself raise
                ' cbxFiscal.SelectedIndexChanged.
                cbxFiscal.DataSource = ClsEnumerados.Instancia.lst_Fiscal.Where(Function(f) (Not f.baja) And (f.pto_vta_id = cbxPtoVta.SelectedValue)).ToList
                cbxAjustaAncho(cbxFiscal)
            End If

            If (Not cbxFiscal.SelectedItem Is Nothing) Then

                ' Fiscal is the form-level record read by the lot logic below and cleared when no
                ' fiscal item is selected.
                Fiscal = cbxFiscal.SelectedItem

                'Si es Ticket Fiscal con Lote
                If Fiscal.LotesAbiertos.Count > 0 Then
                    ' Shows the number of the last open lot in the list, before any printer check.
                    lblNroLoteFiscal.Text = Fiscal.LotesAbiertos.Last.nro_lote
                Else
                    lblNroLoteFiscal.Text = ""
                End If

                If (Fiscal.Pto_vta.vEsFiscal AndAlso iFiscal.ControlarSiTieneFiscal(Fiscal.Pto_vta.PtoVtaFiscal)) Then
                    ' The current lot is one past the printer's last Z close, e.g. last Z 57 gives
                    ' lot 58; if no open lot has that number, FiscalLote is filled with it, the
                    ' session user and the current time, and appended.
                    Dim NroUltimoZ As Integer = iFiscal.getUltimoCierreZ() + 1
                    ' lLote es el existente , si no existe creo el registro
                    If (Fiscal.LotesAbiertos.Find(Function(x) x.nro_lote = NroUltimoZ) Is Nothing) Then
                        With FiscalLote
                            .nro_lote = NroUltimoZ
                            .usuario_id = CType(ClsVariablesSesion.Instancia.Usuario, entidad).id
                            .fecha_apertura = FechaHora
                            .fiscal_id = Fiscal.id
                        End With
                        Fiscal.LotesAbiertos.Add(FiscalLote)
                    End If

                    With cbxLoteFiscal
                        ' Clearing DataSource first lets ValueMember and DisplayMember be set
                        ' before binding and makes the combo reread the lot list even when it is
                        ' the same list object.
                        .DataSource = Nothing
                        .ValueMember = "id"
                        .DisplayMember = "nro_lote"
                        .DataSource = Fiscal.LotesAbiertos
                        .SelectedItem = Fiscal.LotesAbiertos.Find(Function(x) x.nro_lote = NroUltimoZ)
                        ' The label mirrors the combo text, which is the selected lot's nro_lote.
                        lblNroLoteFiscal.Text = .Text
                    End With
                End If

            Else
                ' Cuando selecciono el item "Sin fiscal"->ninguno
                Fiscal = Nothing
                ' With no fiscal record there is no lot to offer, so the lot combo is unbound.
                cbxLoteFiscal.DataSource = Nothing
                lblNroLoteFiscal.Text = ""
            End If

            ' The number lookup runs after Fiscal is settled, then the consumer-final adjustment.
            BuscarNumeroFc()

            adecuarConsumidorFinal()

        Else
            ' Without a point of sale only the lot label is cleared; the other fields keep their
            ' values.
            lblNroLoteFiscal.Text = ""
        End If

        ' Called directly with a fresh CancelEventArgs, so any Cancel it sets is not acted on
        ' here.
        cbxFiscal_Validating(cbxFiscal, New CancelEventArgs)

    End Sub

    Private Sub chkObservaciones_CheckedChanged(sender As Object, e As EventArgs) Handles chkObservaciones.CheckedChanged
        ' Cuando obligo a ingresar las observaciones en el Punto de Venta
        ' qeda habilitado para el ingreso
        lblObservPie.Visible = chkObservaciones.Checked
    End Sub

    ''' <summary>
    ''' Copies type and point of sale into Factura, then fills the number padded to 8 digits: a
    ''' fiscal point reads the printer's last number plus one (last 41 gives "00000042"), any other
    ''' uses ReturnLastNro padded as returned.
    ''' </summary>
    Private Sub BuscarNumeroFc()
        Factura.tipo = cbxTipo.Text
        Factura.Pto_vta = cbxPtoVta.SelectedItem

        With Factura.Pto_vta

            ' Si el Pto de Venta es Fiscal, obtengo el Nro de Comprobante de la Instalacion anterior
            If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                'Función que trae el # FIscal
                txtNroFact.Text = CerosAIzq(iFiscal.getUltimoNroFactura(Factura) + 1, 8, "0", True)
                cbxFiscal.Text = .PtoVtaFiscal.nombre

                ' The printer owns the number, so manual entry is locked.
                txtNroFact.Enabled = False
            Else
                txtNroFact.Enabled = True
                txtNroFact.Text = CerosAIzq(Factura.ReturnLastNro(Factura.sucursal_id, cbxTipo.Text, Factura.conciliado, cbxPtoVta.SelectedValue), 8, "0", True)

                ' A conciliated ticket on a non-fiscal point of sale enables choosing the fiscal
                ' printer and lot by hand.
                If (Factura.conciliado And Factura.tipo = "T") Then
                    cbxFiscal.Enabled = True
                    cbxLoteFiscal.Enabled = True
                    btnNuevoLoteFiscal.Enabled = True
                    lblNroLoteFiscal.Visible = True
                End If

            End If

        End With

        ' Any type other than "T" disables the fiscal controls; for "T" they keep whatever state
        ' the branches above left.
        If (Factura.tipo <> "T") Then
            cbxFiscal.Enabled = False
            cbxLoteFiscal.Enabled = False
            btnNuevoLoteFiscal.Enabled = False
            lblNroLoteFiscal.Enabled = False


        End If

    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        ' Confirmation is asked only while the main panel is enabled; otherwise the form closes at
        ' once.
        If PrincipalPanel.Enabled Then
            If (MessageBox.Show("¿Esta seguro que desea salir?", "Atencion, ¿Salir?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Every item is disabled first and then re-enabled case by case; the single-row branch relies
    ''' on FacturaLinea already holding the selected line.
    ''' </summary>
    Private Sub cmsLinea_Opening(sender As Object, e As CancelEventArgs) Handles cmsLinea.Opening

        For Each oItem In cmsLinea.Items
            oItem.enabled = False
        Next
        ' The price change is shown or hidden below, never disabled.
        btnModificarImporte.Enabled = True
        ' Advances can be added only to invoices whose tipo_factura is "VENTA".
        btnAgregarAnticipo.Enabled = Factura.tipo_factura = "VENTA"

        btnDescuento.Text = "Agregar Descuento"
        btnRecargo.Text = "Agregar Recargo"

        If dgvLineas.SelectedRows.Count = 1 Then

            ' Viewing the grouping needs a stock item and the MODIFICAR_PROPIEDADES_STK permission
            ' for the session user.
            btnVerAgrupacion.Enabled = FacturaLinea.producto_stk_id > 0 And usuario_autorizado.EstaAutorizado("MODIFICAR_PROPIEDADES_STK", CType(ClsVariablesSesion.Instancia.Usuario, entidad).id)

            ' Inside this branch exactly one row is selected, so this is True.
            Dim lineaSeleccionada = dgvLineas.SelectedRows.Count = 1

            ' orden_id 0 means the line does not come from an order.
            If FacturaLinea.orden_id = 0 Then

                ' Quantity is editable for services other than the deposit service, or for
                ' products without a stock item.
                btnModificarCantidad.Enabled = lineaSeleccionada And ((FacturaLinea.servicio_id > 0 And FacturaLinea.servicio_id <> ServicioSenia.id) Or (FacturaLinea.producto_id > 0 And FacturaLinea.producto_stk_id = 0))
                btnEliminarLinea.Enabled = lineaSeleccionada And FacturaLinea.producto_stk_id > 0

                If (Factura.tipo_factura <> "NOTA DE CREDITO") Then
                    If (lineaSeleccionada) Then
                        btnAgregarDesc.Enabled = True

                        If (FacturaLinea.producto_id > 0 Or FacturaLinea.producto_stk_id > 0) Then

                            btnDescuento.Enabled = True
                            btnRecargo.Enabled = True

                            ' The product is taken from the stock item when producto_stk_id is
                            ' set, otherwise from the line.
                            btnModificarImporte.Visible = ClsPresupuesto.ProductoModificable(IIf(FacturaLinea.producto_stk_id > 0, FacturaLinea.Producto_stk.Producto, FacturaLinea.Producto))

                            ' A promotion line turns both buttons into removal; discount removal
                            ' needs a positive bonificacion and recargo removal a negative one,
                            ' both with a positive price.
                            If (FacturaLinea.promocion_linea_id > 0) Then
                                btnDescuento.Text = "Quitar Descuento"
                                btnRecargo.Text = "Quitar Recargo"
                                btnDescuento.Enabled = FacturaLinea.bonificacion > 0 And FacturaLinea.precio > 0
                                btnRecargo.Enabled = FacturaLinea.bonificacion < 0 And FacturaLinea.precio > 0
                            End If
                        Else
                            btnModificarImporte.Visible = FacturaLinea.servicio_id > 0
                        End If
                    End If
                Else
                    ' On a credit note only promotion lines allow changing the discount.
                    btnModificarDescuento.Enabled = FacturaLinea.vEsLineaPromocion
                End If
            Else

                ' Lines from an order always allow description, discount and recargo.
                btnAgregarDesc.Enabled = True
                btnDescuento.Enabled = True
                btnRecargo.Enabled = True

                btnModificarImporte.Visible = (FacturaLinea.producto_id > 0 Or FacturaLinea.producto_stk_id > 0) AndAlso _
                    ClsPresupuesto.ProductoModificable(IIf(FacturaLinea.producto_stk_id > 0, FacturaLinea.Producto_stk.Producto, FacturaLinea.Producto))

                ' Order lines can be deleted only on a credit note.
                btnEliminarLinea.Enabled = (Factura.tipo_factura = "NOTA DE CREDITO")

                If (FacturaLinea.promocion_linea_id > 0) Then
                    btnDescuento.Text = "Quitar Descuento"
                    btnRecargo.Text = "Quitar Recargo"
                    btnDescuento.Enabled = FacturaLinea.bonificacion > 0
                    btnRecargo.Enabled = FacturaLinea.bonificacion < 0
                End If

            End If
        Else

            ' With several rows the price change stays visible only if every row is a modifiable
            ' product; the first failing row hides it and stops, leaving FacturaLinea on the last
            ' row examined.
            For Each oRow As DataGridViewRow In dgvLineas.SelectedRows
                FacturaLinea = oRow.Cells(colFacturaLinea.Index).Value

                If ((FacturaLinea.producto_id > 0 Or FacturaLinea.producto_stk_id > 0) AndAlso _
                    ClsPresupuesto.ProductoModificable(IIf(FacturaLinea.producto_stk_id > 0, FacturaLinea.Producto_stk.Producto, FacturaLinea.Producto))) Then

                    btnModificarImporte.Visible = True

                Else
                    btnModificarImporte.Visible = False
                    Exit For
                End If
            Next

        End If

    End Sub

    Private Sub cmsPagos_Opening(sender As Object, e As CancelEventArgs) Handles cmsPagos.Opening

        btnAgregarPago.Enabled = True
        ' Change (vuelto) starts disabled and is enabled only when CalcularDiferencia returns a
        ' negative value.
        btnVuelto.Enabled = False


        btnAnularCupon.Visible = False

        If dgvPago.CurrentRow Is Nothing Then
            btnEliminarPago.Enabled = False
            btnModificarPago.Enabled = False
        Else
            btnEliminarPago.Enabled = True
            btnModificarPago.Enabled = True

            ' Trim and ToUpper make both tests ignore padding; a current-account payment on a
            ' credit note cannot be modified.
            btnModificarPago.Enabled = Not (Factura.tipo_factura.Trim.ToUpper = "NOTA DE CREDITO" And Pago.Forma_pago.tipo.Trim.ToUpper = "CTA CTE")

            If CalcularDiferencia() < 0 Then
                btnVuelto.Enabled = True
            End If
            ' Coupon annulment shows when the payment has a coupon, is not itself tied to another
            ' card coupon, and no payment already refers to this coupon.
            btnAnularCupon.Visible = Pago.PagoTarjeta.cupon <> 0 And Pago.PagoTarjeta.Pago_Tarjeta.cupon = 0 And Not Factura.lst_Pago.Exists(Function(x) x.PagoTarjeta.Pago_Tarjeta.cupon = Pago.PagoTarjeta.cupon)
        End If

        ' Cheques need a saved client, the "CLIENTE.OPERA CON" characteristic defined, and the
        ' client operating with third-party cheques.
        btnCheques.Enabled = (Factura.Cliente.id > 0 AndAlso ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON") AndAlso Factura.Cliente.OperaCon("CHEQUE TERCERO"))

    End Sub

    Private Sub dgvLineas_RowsAdded(ByVal sender As Object, ByVal e As DataGridViewRowsAddedEventArgs) Handles dgvLineas.RowsAdded
        ' Any added row enables saving; removing the last row disables it again.
        btnGuardar.Enabled = True
    End Sub

    Private Sub dgvLineas_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvLineas.RowsRemoved
        If (dgvLineas.RowCount = 0) Then
            btnGuardar.Enabled = False
        End If
    End Sub

    Private Sub dgvLineas_DataBindingComplete(ByVal sender As Object, ByVal e As DataGridViewBindingCompleteEventArgs) Handles dgvLineas.DataBindingComplete
        ' Binding resets row styles, so each row gets the form's colours again.
        For Each oRow As DataGridViewRow In dgvLineas.Rows
            oRow.DefaultCellStyle.ForeColor = colorFore
            oRow.DefaultCellStyle.BackColor = colorBack

            oRow.DefaultCellStyle.SelectionForeColor = colorSelFore
            oRow.DefaultCellStyle.SelectionBackColor = colorSelBack
        Next
        btnPromocion.Enabled = dgvLineas.SelectedRows.Count <> 0

        ' For credit notes outside payment-only mode, credit payments are rebuilt from the lines
        ' when there is no pre-invoice, and the payment total is recalculated.
        If ((Factura.tipo_factura = "NOTA DE CREDITO") And Not soloPagos) Then
            If Factura.prefactura_id = 0 Then
                ActualizarPagosCredito(True, False)
                bgsPagos.ResetBindings(False)
            End If
            bgsPagos.ResetBindings(False)
            CalcularTotalPago()
        End If
        CalcularTotalFactura()
        adecuarConsumidorFinal()

        ' The interest column shows only if some line not in state "D" has non-zero interest.
        colInteres.Visible = Factura.lst_FacturaLinea.Exists(Function(x) x.EstadoFila <> "D" And x.interes <> 0)

    End Sub

    Private Sub FrmFacturaCliente_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The cached Posnet list is dropped when the form closes.
        ClsEnumerados.Instancia.lst_Posnet = Nothing
    End Sub

    Private Sub dgvPago_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPago.SelectionChanged
        If dgvPago.CurrentRow Is Nothing Then
            Pago = Nothing
        Else
            ' Pago follows the binding source position and is Nothing with no current row.
            Pago = CType(bgsPagos.Item(bgsPagos.Position), pago)
        End If
    End Sub

    Private Sub pbxAutorizarVendedor_Click(sender As Object, e As EventArgs) Handles pbxAutorizarVendedor.Click
        ' Clicking toggles the salesperson combo; OrElse shows the authorisation dialog only when
        ' the user lacks the permission.
        If cbxVendedor.Enabled Then
            cbxVendedor.Enabled = False
        Else
            Dim frmAutorizacion As New FrmAutorizar(ClsVariablesSesion.Instancia, "INDICAR VENDEDOR FACTURA", "")
            If usuario_autorizado.EstaAutorizado("INDICAR VENDEDOR FACTURA", 0) OrElse
                frmAutorizacion.ShowDialog = Windows.Forms.DialogResult.OK Then

                cbxVendedor.Enabled = True

            End If

        End If

    End Sub

    Private Sub btnAgregarAnticipo_Click(sender As Object, e As EventArgs) Handles btnAgregarAnticipo.Click

        ' Starts with lines already tied to a journal entry, so the dialog can mark those advances
        ' as applied.
        Dim lstPagosAplicables = Factura.lst_FacturaLinea.FindAll(Function(x) x.v_LibroDiario.id > 0).ToList

        ' Facturas con Lineas que son anticipos anteriores, Para que sean marcadas como aplicables en el formulario de salida
        For Each oFactura In (From p In Factura.lst_Pago
                              Where (Factura.conciliado And Not p.Factura.conciliado)
                              Select p.Factura).ToList
            ' For a conciliated invoice, all lines of non-conciliated invoices used as payments
            ' are added too.
            lstPagosAplicables.AddRange(oFactura.lst_FacturaLinea)
        Next

        ' Si la Factura es Conciliada, podra aplicar cualquier anticipo fiscal o no fiscal
        ' Si la factura es NO conciliada, solo podra aplicar los anticipos NO fiscales

        Dim ServicioSeniaFiscal As Boolean?

        ' ServicioSeniaFiscal stays Nothing (no restriction) for a conciliated invoice; a
        ' pre-invoice takes it from its negative deposit line, fiscal when iva is above 0; a
        ' non-conciliated invoice gets False.
        If Factura.v_isPreFactura Then

            If ServicioSenia.id > 0 Then

                Dim LineaServSenia = Factura.lst_FacturaLinea.Find(Function(x) x.servicio_id = ServicioSenia.id And x.precio < 0)

                If LineaServSenia IsNot Nothing Then
                    ServicioSeniaFiscal = LineaServSenia.iva > 0
                End If

            End If

        Else
            If (Not Factura.conciliado) Then ServicioSeniaFiscal = False
        End If

        Dim frm As New DlgAnticiposCliente(Factura.Cliente, ServicioSeniaFiscal, lstPagosAplicables)

        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Las lineas de anticipo de la prefactura

            For Each oLinea As factura_linea In CType(frm.Tag, List(Of factura_linea))
                FacturaLinea = oLinea
                With FacturaLinea
                    ' An advance with the same conciliation, or any advance on a pre-invoice,
                    ' becomes a new negated line (500 becomes -500); otherwise it is added as a
                    ' credit-note payment.
                    If .Factura.conciliado = Factura.conciliado Or Factura.v_isPreFactura Then
                        .EstadoFila = "N"
                        .precio *= -1
                        Factura.lst_FacturaLinea.Add(FacturaLinea)
                    Else

                        Factura.lst_Pago.Add(NotaCreditoDeAnticipo(FacturaLinea))
                    End If
                End With
            Next
            ' Payments are refreshed before the lines since either list may have grown.
            bgsPagos.ResetBindings(False)
            ActualizarLineas()

        End If

    End Sub

    Private Sub btnModificarDescuento_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnModificarDescuento.Click
        ' Needs exactly one selected row and a line with a non-blank description.
        If dgvLineas.SelectedRows.Count <> 1 OrElse (FacturaLinea.descripcion.Trim.Length = 0) Then Exit Sub

        With FacturaLinea

            Dim frmDialogo As New FrmIngresar("Modificar descuento de: " & .descripcion, "Importe", .bonificacion, "D"c, 0, True, True)
            AplicarEstilo(frmDialogo, ClsVariablesSesion.Instancia)

            If frmDialogo.ShowDialog = Windows.Forms.DialogResult.OK Then
                If IsNumeric(frmDialogo.Tag) Then
                    ' Stored negative whatever sign was typed, so 15 or -15 both give -15; a
                    ' non-numeric Tag leaves bonificacion unchanged but lines are still refreshed.
                    .bonificacion = Math.Abs(CType(frmDialogo.Tag, Decimal)) * -1 ' Cargo el Descuento en negativo
                End If
                ActualizarLineas()
            End If

        End With

    End Sub

    Private Sub btnModificarImporte_Click(sender As Object, e As EventArgs) Handles btnModificarImporte.Click

        If dgvLineas.SelectedRows.Count = 1 Then
            If FacturaLinea.descripcion.Trim.Length = 0 Then Exit Sub

            With FacturaLinea
                ' Lines tied to a journal entry are advances and go through ModificarAnticipo
                ' instead of a price dialog.
                If .v_LibroDiario.id > 0 Then

                    ModificarAnticipo()
                Else

                    Dim frm As New FrmIngresar("Modificar importe de: " & .descripcion, "Importe", .precio, "D"c, 0, False, False)
                    AplicarEstilo(frm, ClsVariablesSesion.Instancia)


                    If frm.ShowDialog = DialogResult.OK Then
                        ' Obtengo la cantidad 
                        Dim lstLineasImporte = CType(dgvLineas.CurrentRow.Cells(colLstLineas.Index).Value, List(Of factura_linea))

                        ' The row groups several unit lines; the user picks how many get the new
                        ' price and the first that many in the list are changed, e.g. 2 of 5.
                        Dim intCantidad As Integer = ClsFacturaVta.getCantidad(lstLineasImporte, "Modificar Importe", "Indique a cuántas unidades de la línea desea asignar este importe.")

                        For n As Integer = 1 To intCantidad
                            Dim oLinea = lstLineasImporte.Item(n - 1)
                            oLinea.precio = frm.Tag
                        Next

                        ActualizarLineas()
                    End If

                End If
            End With
        Else

            ' For several rows one price is asked once, then a unit count per row.
            Dim frm As New FrmIngresar("Modificar importe de: " & dgvLineas.SelectedRows.Count & " Lineas", "Importe", 0, "D"c, 0, False, False)
            AplicarEstilo(frm, ClsVariablesSesion.Instancia)

            If frm.ShowDialog = DialogResult.OK Then
                For Each olineaDGV As DataGridViewRow In dgvLineas.SelectedRows
                    ' FacturaLinea is moved to each row in turn and ends on the last selected row.
                    FacturaLinea = olineaDGV.Cells(colFacturaLinea.Index).Value
                    Dim lstLineasImporte = CType(olineaDGV.Cells(colLstLineas.Index).Value, List(Of factura_linea))

                    Dim intCantidad As Integer = ClsFacturaVta.getCantidad(lstLineasImporte, "Modificar Importe", "Indique a cuántas unidades de la línea desea asignar este importe.")

                    For n As Integer = 1 To intCantidad
                        Dim oLinea = lstLineasImporte.Item(n - 1)
                        oLinea.precio = frm.Tag
                    Next
                Next
                ActualizarLineas()

            End If

        End If

    End Sub

End Class
