' Runs the header of a customer invoice form: the point of sale, invoice type and fiscal record
' choices decide the next invoice number, the open fiscal batch and which fiscal controls are
' enabled. Load applies styles, binds vendors and payments, then CargarTipoYPtoVta fills types and
' points of sale and calls the shared selection handler directly. If no customer is set, a timer
' asks for one once the form is shown. The context menus of the lines and payments grids enable
' their actions from Cls.FacturaLinea and Cls.Pago. Validating handlers flag header fields through
' erpError.
Option Compare Text
Option Explicit On

Imports System.ComponentModel
Imports modEntities
Imports modFunciones
Imports modFiscal
Imports modPermisos
Imports modEstilos
Imports modServicios

Partial Public Class FrmFacturaCliente
    Inherits Form

    ''' <summary>
    ''' True only while the selection handler is itself moving cbxPtoVta to another point of sale.
    ''' Changing SelectedIndex raises the handler again at once, and this flag stops that inner call
    ''' from moving the selection a second time, so a failed printer check causes at most one hop.
    ''' </summary>
    Private cambiandoPtoVta As Boolean

#Region "Formulario"
    ''' <summary>
    ''' Runs when focus leaves the box, so a typed number gets the same 8-wide zero-padded form that
    ''' BuscarNumeroFc writes.
    ''' </summary>
    Private Sub txtNroFact_Leave(sender As Object, e As EventArgs) Handles txtNroFact.Leave
        txtNroFact.Text = CerosAIzq(txtNroFact.Text, 8, "0", True) 'Me aseguro que al salir del campo se agreguen los ceros
    End Sub

    ''' <summary>
    ''' With toda set, this also resets both totals to a zero currency amount and clears the number
    ''' and observation. Otherwise only the product code and service entry boxes are emptied.
    ''' </summary>
    Private Sub LimpiarFactura(toda As Boolean)
        If toda Then
            lblTotalFactura.Text = String.Format("Total: {0:c}", 0)
            lblTotalPago.Text = String.Format("Total Pesos: {0:c}", 0)
            txtNroFact.Text = ""
            txtObservacion.Text = ""
        End If
        txtCodigoProducto.Text = ""
        txtServicio.Text = ""
    End Sub

    ''' <summary>
    ''' Shared by the type, fiscal and point-of-sale combos. CargarTipoYPtoVta also calls it with
    ''' cbxPtoVta as sender and no event args. The sender decides whether the fiscal list is
    ''' rebound.
    ''' </summary>
    Private Sub cbxTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipo.SelectedIndexChanged, cbxFiscal.SelectedIndexChanged, cbxPtoVta.SelectedIndexChanged
        If cbxPtoVta.SelectedItem IsNot Nothing Then
            With CType(cbxPtoVta.SelectedItem, pto_vta)
                chkObservaciones.Checked = .VObservaciones
                ' The fiscal panel shows for type "T", or for a fiscal point of sale that does not
                ' use the web service.
                pnlFiscal.Visible = cbxTipo.Text = "T" OrElse (.VEsFiscal = True And Not (.v_FEWebService)) '(Facturas Web)

                ' The printer connection is checked only for fiscal points of sale linked to a
                ' fiscal point (pto_vta_id above zero).
                If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                    If Not Cls.iFiscal.controlarSiTieneFiscal(.PtoVtaFiscal) Then
                        MessageBox.Show("No se pudo establecer la comunicacion con la impresora Fiscal" & vbNewLine &
                                      Cls.iFiscal.oFiscalElectronica.Errmensaje, "Error Comunicacion",
                                     MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' When the printer cannot be reached, the selection moves once to a
                        ' neighbouring point of sale. With only one point of sale, the failing one
                        ' stays selected and nothing else in this method runs.
                        If cbxPtoVta.Items.Count > 1 AndAlso Not cambiandoPtoVta Then
                            cambiandoPtoVta = True
                            Try
                                If cbxPtoVta.SelectedIndex = 0 Then
                                    cbxPtoVta.SelectedIndex += 1
                                Else
                                    cbxPtoVta.SelectedIndex -= 1
                                End If
                            Finally
                                cambiandoPtoVta = False
                            End Try
                        End If
                        ' Leaving here also skips the number lookup and the final validation. When
                        ' the selection was moved, the re-entrant call made by that change has
                        ' already run them for the new point of sale.
                        Exit Sub
                    Else
                        ' With the printer reachable, type "T" is moved to a neighbouring type
                        ' when one exists. That change raises this handler again through cbxTipo.
                        If cbxTipo.Text = "T" And cbxTipo.Items.Count > 1 Then
                            If cbxTipo.SelectedIndex = 0 Then
                                cbxTipo.SelectedIndex += 1
                            Else
                                cbxTipo.SelectedIndex -= 1
                            End If

                        End If
                    End If
                End If
            End With

            ' When the user picked a fiscal record, the list is not rebound, so the pick is not
            ' replaced by the first item.
            If sender IsNot cbxFiscal Then
                ' Keeps fiscal records that are not marked baja and that belong to the selected
                ' point of sale (cbxPtoVta's value is its id).
                cbxFiscal.DataSource =
                    ClsEnumerados.Instancia.lst_Fiscal.
                    Where(Function(f) Not f.baja And f.pto_vta_id = cbxPtoVta.SelectedValue).ToList
                cbxAjustaAncho(cbxFiscal)
            End If

            If cbxFiscal.SelectedItem IsNot Nothing Then
                Cls.Fiscal = CType(cbxFiscal.SelectedItem, Fiscal)
                ' The label shows the most recent open batch, or stays empty when none is open.
                If Cls.Fiscal.LotesAbiertos.Count > 0 Then
                    lblNroLoteFiscal.Text = Cls.Fiscal.LotesAbiertos.Last.nro_lote
                Else
                    lblNroLoteFiscal.Text = ""
                End If

                ' The working batch number is the last Z close plus one. For example, a last close
                ' of 41 looks for batch 42 among the open batches. If it is missing,
                ' Cls.FiscalLote is filled with that number, the session user, the current time
                ' and this fiscal id, then appended.
                If Cls.Fiscal.Pto_vta.VEsFiscal AndAlso Cls.iFiscal.controlarSiTieneFiscal(Cls.Fiscal.Pto_vta.PtoVtaFiscal) Then
                    Dim nro As Integer = Cls.iFiscal.getUltimoCierreZ + 1
                    If Cls.Fiscal.LotesAbiertos.Find(Function(x) x.nro_lote = nro) Is Nothing Then
                        With Cls.FiscalLote
                            .nro_lote = nro
                            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            .fecha_apertura = ClsMain.FechaHora
                            .fiscal_id = Cls.Fiscal.Id
                        End With
                        Cls.Fiscal.lotesAbiertos.Add(Cls.FiscalLote)
                    End If

                    With cbxLoteFiscal
                        ' The data source is cleared before the members are set and the list is
                        ' bound again, so the combo shows the list as it is now, including a batch
                        ' that was just added.
                        .DataSource = Nothing
                        .ValueMember = "id"
                        .DisplayMember = "nro_lote"
                        .DataSource = Cls.Fiscal.LotesAbiertos
                        .SelectedItem = Cls.Fiscal.LotesAbiertos.Find(Function(x) x.nro_lote = nro)
                        lblNroLoteFiscal.Text = .Text
                    End With
                End If
            Else
                ' No fiscal record for this point of sale: the shared fiscal reference and the
                ' batch list are both cleared.
                Cls.Fiscal = Nothing
                cbxLoteFiscal.DataSource = Nothing
                lblNroLoteFiscal.Text = ""
            End If

            ' Runs for every point-of-sale selection that passed the printer check, and also when
            ' none was needed.
            BuscarNumeroFc()
            adecuarConsumidorFinal()
        Else
            lblNroLoteFiscal.Text = ""
        End If

        ' Called directly so the error icon updates even without a focus change. The fresh
        ' CancelEventArgs is discarded, so a failure here does not block anything.
        cbxFiscal_Validating(cbxFiscal, New CancelEventArgs)
    End Sub

    Private Sub chkObservaciones_CheckedChanged(sender As Object, e As EventArgs) Handles chkObservaciones.CheckedChanged
        lblObservPie.Visible = chkObservaciones.Checked
    End Sub

    ''' <summary>
    ''' Copies the type and point of sale into Cls.Factura before asking for a number. A fiscal
    ''' point takes the device's last number plus one and locks the box. For example, 1234 becomes
    ''' "00001235". Other points take ReturnLastNro's value as returned and leave the box editable.
    ''' </summary>
    Private Sub BuscarNumeroFc()
        Cls.Factura.Tipo = cbxTipo.Text
        Cls.Factura.Pto_vta = CType(cbxPtoVta.SelectedItem, pto_vta)
        With Cls.Factura.Pto_vta
            If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                txtNroFact.Text = CerosAIzq(Cls.iFiscal.getUltimoNroFactura(Cls.Factura) + 1, 8, "0", True)
                cbxFiscal.Text = .PtoVtaFiscal.nombre
                txtNroFact.Enabled = False
            Else
                txtNroFact.Enabled = True
                txtNroFact.Text = CerosAIzq(Cls.Factura.ReturnLastNro(Cls.Factura.sucursal_id, cbxTipo.Text, Cls.Factura.conciliado, cbxPtoVta.SelectedValue), 8, "0", True)

                ' Conciliated invoices of type "T" get their fiscal controls enabled here. The
                ' check below disables them for every other type.
                If Cls.Factura.conciliado And Cls.Factura.Tipo = "T" Then
                    cbxFiscal.Enabled = True
                    cbxLoteFiscal.Enabled = True
                    btnNuevoLoteFiscal.Enabled = True
                    lblNroLoteFiscal.Visible = True
                End If
            End If
            If Cls.Factura.Tipo <> "T" Then
                cbxFiscal.Enabled = False
                cbxLoteFiscal.Enabled = False
                btnNuevoLoteFiscal.Enabled = False
                lblNroLoteFiscal.Enabled = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Confirmation is asked only while the main panel is enabled. Otherwise the form closes
    ''' straight away.
    ''' </summary>
    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        If PrincipalPanel.Enabled Then
            If MessageBox.Show("¿Esta seguro que desea salir?", "Atencion, ¿Salir?",
                            MessageBoxButtons.YesNo,
                            MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Every menu item is disabled first, then items are enabled again by the rules below. These
    ''' rules read Cls.FacturaLinea, and for several selected rows they use each row's line in turn.
    ''' </summary>
    Private Sub cmsLinea_Opening(sender As Object, e As CancelEventArgs) Handles cmsLinea.Opening
        For Each child As Object In Me.cmsLinea.Items
            child.enabled = False
        Next
        ' The price change is shown or hidden below, never disabled.
        btnModificarImporte.Enabled = True
        ' Advances can be added only to invoices of type "VENTA".
        btnAgregarAnticipo.Enabled = Cls.Factura.Tipo_factura = "VENTA"

        ' The captions are reset on each opening and switched to "Quitar" below only for promotion
        ' lines.
        btnDescuento.Text = "Agregar Descuento"
        btnRecargo.Text = "Agregar Recargo"

        If dgvLineas.SelectedRows.Count = 1 Then
            btnVerAgrupacion.Enabled = Cls.FacturaLinea.Producto_stk_id > 0 And
                modEntities.usuario_autorizado.EstaAutorizado("MODIFICAR_PROPIEDADES_STK", ClsVariablesSesion.Instancia.Usuario.id)
            Dim SoloUnaLinea As Boolean = dgvLineas.SelectedRows.Count = 1

            ' Lines with no order (orden_id zero) follow these rules. Lines tied to an order
            ' follow the Else branch.
            If Cls.FacturaLinea.orden_id = 0 Then
                ' Quantity can be changed for service lines other than the deposit service, and
                ' for product lines that have no stock item.
                btnModificarCantidad.Enabled = (SoloUnaLinea _
                                                   And
                                                    ((Cls.FacturaLinea.Servicio_id > 0 And
                                                        Cls.FacturaLinea.Servicio_id <> Cls.ServicioSenia.id) _
                                                        Or
                                                    (Cls.FacturaLinea.Producto_id > 0 And
                                                        Cls.FacturaLinea.Producto_stk_id = 0)))

                btnEliminarLinea.Enabled = SoloUnaLinea And Cls.FacturaLinea.Producto_stk_id > 0

                If Cls.Factura.Tipo_factura <> "NOTA DE CREDITO" Then
                    If SoloUnaLinea Then
                        btnAgregarDesc.Enabled = True
                        If Cls.FacturaLinea.Producto_id > 0 Or Cls.FacturaLinea.producto_stk_id > 0 Then
                            btnDescuento.Enabled = True
                            btnRecargo.Enabled = True

                            ' The product is taken from the stock item when the line has one,
                            ' otherwise from the line itself. The price option is shown only when
                            ' ClsPresupuesto reports that product as modifiable.
                            If ClsPresupuesto.ProductoModificable(IIf(Cls.FacturaLinea.Producto_stk_id > 0, Cls.FacturaLinea.Producto_stk.Producto, Cls.FacturaLinea.Producto)) Then
                                btnModificarImporte.Visible = True
                            Else
                                btnModificarImporte.Visible = False
                            End If

                            ' Promotion lines switch the buttons to removal. A positive
                            ' bonificacion with a positive price allows removing the discount, and
                            ' a negative one allows removing the surcharge. For example,
                            ' bonificacion 10 at price 100 enables only "Quitar Descuento".
                            If Cls.FacturaLinea.promocion_linea_id > 0 Then
                                btnDescuento.Text = "Quitar Descuento"
                                btnRecargo.Text = "Quitar Recargo"
                                btnDescuento.Enabled = Cls.FacturaLinea.bonificacion > 0 And Cls.FacturaLinea.precio > 0
                                btnRecargo.Enabled = Cls.FacturaLinea.bonificacion < 0 And Cls.FacturaLinea.precio > 0
                            End If
                        Else
                            ' Lines without a product or stock item show the price option only
                            ' when they are service lines.
                            btnModificarImporte.Visible = Cls.FacturaLinea.Servicio_id > 0
                        End If
                    End If
                Else
                    ' In credit notes, only the discount of promotion lines can be modified from
                    ' this menu.
                    btnModificarDescuento.Enabled = Cls.FacturaLinea.vEsLineaPromocion
                End If

            Else
                ' Lines tied to an order always allow discount and surcharge. They can be deleted
                ' only inside a credit note.
                btnAgregarDesc.Enabled = True
                btnDescuento.Enabled = True
                btnRecargo.Enabled = True
                btnModificarImporte.Visible = (Cls.FacturaLinea.Producto_id > 0 Or Cls.FacturaLinea.producto_stk_id > 0) _
                                                AndAlso ClsPresupuesto.ProductoModificable(IIf(Cls.FacturaLinea.producto_stk_id > 0, Cls.FacturaLinea.Producto_stk.Producto, Cls.FacturaLinea.Producto))
                btnEliminarLinea.Enabled = Cls.Factura.Tipo_factura = "NOTA DE CREDITO"

                If Cls.FacturaLinea.promocion_linea_id > 0 Then
                    btnDescuento.Text = "Quitar Descuento"
                    btnRecargo.Text = "Quitar Recargo"
                    btnDescuento.Enabled = Cls.FacturaLinea.bonificacion > 0
                    btnRecargo.Enabled = Cls.FacturaLinea.bonificacion < 0
                End If
            End If

        Else
            ' With several rows selected, the price option stays visible only if every line is a
            ' modifiable product. The first line that fails hides it and stops the loop.
            ' Cls.FacturaLinea ends up as the last line examined. With no row selected, the option
            ' keeps its previous visibility.
            For Each row As DataGridViewRow In dgvLineas.SelectedRows
                Cls.FacturaLinea = row.Cells(colFacturaLinea.Index).Value
                If (Cls.FacturaLinea.Producto_id > 0 Or Cls.FacturaLinea.producto_stk_id > 0) _
                    AndAlso ClsPresupuesto.ProductoModificable(IIf(Cls.FacturaLinea.producto_stk_id > 0, Cls.FacturaLinea.Producto_stk.Producto, Cls.FacturaLinea.Producto)) Then
                    btnModificarImporte.Visible = True
                Else
                    btnModificarImporte.Visible = False
                    Exit For
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Add is always enabled. The other actions depend on whether a payment row is current, and
    ''' Cls.Pago is set from that row by dgvPago_SelectionChanged.
    ''' </summary>
    Private Sub cmsPagos_Opening(sender As Object, e As CancelEventArgs) Handles cmsPagos.Opening
        btnAgregarPago.Enabled = True
        btnVuelto.Enabled = False
        btnAnularCupon.Visible = False

        If dgvPago.CurrentRow IsNot Nothing Then
            btnEliminarPago.Enabled = True
            btnModificarPago.Enabled = True
            ' This replaces the value just set: a credit note paid through "CTA CTE" cannot have
            ' that payment modified.
            btnModificarPago.Enabled = Not (Cls.Factura.tipo_factura.Trim.ToUpper = "NOTA DE CREDITO" And Cls.Pago.Forma_pago.Tipo.Trim.ToUpper = "CTA CTE")

            ' The change option is enabled only when CalcularDiferencia returns a negative value.
            If CalcularDiferencia() < 0 Then btnVuelto.Enabled = True

            ' Cancelling a coupon is offered when the payment has a coupon, its linked card
            ' payment has none, and no payment in the invoice already links to that coupon number.
            btnAnularCupon.Visible = Cls.Pago.PagoTarjeta.cupon <> 0 And
                                    Cls.Pago.PagoTarjeta.Pago_tarjeta.cupon = 0 And
                                    Not Cls.Factura.lst_Pago.Exists(Function(x) x.PagoTarjeta.Pago_tarjeta.cupon = Cls.Pago.PagoTarjeta.cupon)

        Else
            btnEliminarPago.Enabled = False
            btnModificarPago.Enabled = False
        End If

        ' The cheque option follows the customer's "CHEQUE TERCERO" setting, but only when a
        ' customer is set and the "CLIENTE.OPERA CON" characteristic exists. Otherwise it keeps
        ' its previous state.
        If Cls.Factura.Cliente.id > 0 AndAlso
            ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "CLIENTE.OPERA CON") Then
            btnCheques.Enabled = Cls.Factura.Cliente.get_OperaCon("CHEQUE TERCERO")
        End If

    End Sub

    ''' <summary>
    ''' Save is enabled as soon as any line row exists. Removing the last row disables it again.
    ''' </summary>
    Private Sub dgvLineas_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles dgvLineas.RowsAdded
        btnGuardar.Enabled = True
    End Sub

    Private Sub dgvLineas_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvLineas.RowsRemoved
        If dgvLineas.RowCount = 0 Then btnGuardar.Enabled = False
    End Sub

    Private Sub dgvLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvLineas.DataBindingComplete
        ' Every row gets the default colours captured in Load, which undoes any per-row colouring
        ' left from the previous binding.
        For Each row As DataGridViewRow In dgvLineas.Rows
            row.DefaultCellStyle.ForeColor = colorFore
            row.DefaultCellStyle.BackColor = colorBack
            row.DefaultCellStyle.SelectionForeColor = colorSelFore
            row.DefaultCellStyle.SelectionBackColor = colorSelBack
        Next

        btnPromocion.Enabled = dgvLineas.SelectedRows.Count <> 0

        ' For credit notes not in payment-only mode, the credit payments are rebuilt from the
        ' lines when there is no prefactura, and the payment totals are recomputed after each
        ' rebinding of the lines.
        If Cls.Factura.tipo_factura = "NOTA DE CREDITO" And Not soloPagos Then
            If Cls.Factura.prefactura_id = 0 Then
                Cls.ActualizarPagosCredito(True, False)
                bgsPagos.ResetBindings(False)
            End If
            bgsPagos.ResetBindings(False)
            CalcularTotalPago()
        End If

        CalcularTotalFactura()
        adecuarConsumidorFinal()
        ' The interest column is shown only while some line whose EstadoFila is not "D" carries a
        ' non-zero interest.
        colInteres.Visible =
            Cls.Factura.lst_FacturaLinea.Exists(Function(x) CType(x.EstadoFila, Char) <> "D" And x.interes <> 0)

    End Sub

    ''' <summary>
    ''' Cerrar no espera a las validaciones (AutoValidate EnableAllowFocusChange): en Mono el cierre valida todos los
    ''' controles, y el de Consumidor Final sin un cliente con CUIT lo cancelaría.
    ''' </summary>
    Private Sub FrmFacturaCliente_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = False
    End Sub

    Private Sub FrmFacturaCliente_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ClsEnumerados.Instancia.lst_Posnet = Nothing
    End Sub

    Private Sub dgvPago_SelectionChanged(sender As Object, e As System.EventArgs) Handles dgvPago.SelectionChanged
        If dgvPago.CurrentRow IsNot Nothing Then
            ' Cls.Pago follows the binding source position, and the payments menu reads it. It is
            ' cleared when no row is current.
            Cls.Pago = CType(bgsPagos(bgsPagos.Position), pago)
        Else
            Cls.Pago = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Toggles vendor editing. Clicking while the vendor combo is enabled locks it. Otherwise it is
    ''' unlocked if the session user holds the permission, or if the authorization dialog returns
    ''' OK.
    ''' </summary>
    Private Sub pbxAutorizarVendedor_Click(sender As Object, e As EventArgs) Handles pbxAutorizarVendedor.Click
        If cbxVendedor.Enabled = True Then
            cbxVendedor.Enabled = False
        Else
            Const accion As String = "INDICAR VENDEDOR FACTURA"
            Dim frmPermiso As New FrmAutorizar(modEntities.ClsVariablesSesion.Instancia, accion, "")

            If usuario_autorizado.EstaAutorizado(accion, 0) Then
                cbxVendedor.Enabled = True
            Else
                If frmPermiso.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    'tiene acceso
                    cbxVendedor.Enabled = True
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Gathers lines already in this invoice that carry a journal entry (v_LibroDiario id above
    ''' zero), plus the lines of non-conciliated invoices used as payments here. These are handed to
    ''' the advance dialog together with the customer.
    ''' </summary>
    Private Sub btnAgregarAnticipo_Click(sender As Object, e As EventArgs) Handles btnAgregarAnticipo.Click
        Dim lstAnticipos As List(Of factura_linea) = Cls.Factura.lst_FacturaLinea.FindAll(Function(x) x.v_LibroDiario.id > 0).ToList
        Dim iva As Nullable(Of Boolean)
        Dim frm As DlgAnticiposCliente


        ' The filter yields invoices only when the current invoice is conciliated.
        For Each f As factura In Cls.Factura.lst_Pago.Where(Function(p) Cls.Factura.conciliado And Not p.Factura.conciliado).Select(Function(p) p.Factura).ToList
            lstAnticipos.AddRange(f.lst_FacturaLinea)
        Next

        ' iva stays Nothing for conciliated invoices. A pre-invoice takes it from its negative
        ' deposit line (True when that line has IVA), and a non-conciliated invoice forces False.
        iva = Nothing
        If Cls.Factura.v_isPreFactura Then
            If Cls.ServicioSenia.id > 0 Then
                Dim linea As factura_linea = Cls.Factura.lst_FacturaLinea.Find(Function(x) x.servicio_id = Cls.ServicioSenia.id And x.precio < 0)

                If linea IsNot Nothing Then iva = linea.iva > 0
            End If

        ElseIf Not Cls.Factura.conciliado Then
            iva = False
        End If

        frm = New DlgAnticiposCliente(Cls.Factura.Cliente, iva, lstAnticipos)

        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            For Each linea In CType(frm.Tag, List(Of factura_linea))
                Cls.FacturaLinea = linea
                With Cls.FacturaLinea
                    ' Advances with the same conciliation, or any advance on a pre-invoice, become
                    ' new lines with the sign flipped (an advance of 500 is added at -500). The
                    ' others enter as a payment built by NotaCreditoDeAnticipo.
                    If .Factura.conciliado = Cls.Factura.conciliado Or Cls.Factura.v_isPreFactura Then
                        .EstadoFila = "N"
                        .precio *= -1

                        Cls.Factura.lst_FacturaLinea.Add(Cls.FacturaLinea)
                    Else
                        Cls.Factura.lst_Pago.Add(Cls.NotaCreditoDeAnticipo(Cls.FacturaLinea))
                    End If
                End With
            Next

            bgsPagos.ResetBindings(False)
            ActualizarLineas()
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a single selected line that has a description.
    ''' </summary>
    Private Sub btnModificarDescuento_Click(sender As Object, e As EventArgs) Handles btnModificarDescuento.Click
        Dim frm As FrmIngresar

        If dgvLineas.SelectedRows.Count <> 1 Then Exit Sub
        If Cls.FacturaLinea.descripcion.Trim.Length = 0 Then Exit Sub

        With Cls.FacturaLinea
            frm = New modFunciones.FrmIngresar("Modificar descuento de: " & .Descripcion, "Importe", .bonificacion, "D", 0, True, True)
            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)

            If frm.ShowDialog = DialogResult.OK Then
                ' The entered amount is always stored as a negative value, so entering 150 or -150
                ' both give -150. Non-numeric input leaves bonificacion as it was, but the lines
                ' are still refreshed.
                If IsNumeric(frm.Tag) Then .bonificacion = Math.Abs(CDec(frm.Tag)) * -1
                ActualizarLineas()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Lines carrying a journal entry (advances) go to ModificarAnticipo. For any other line, the
    ''' new price is written to the first N unit lines grouped under the row, where N comes from
    ''' getCantidad. For example, a row grouping 5 units with the answer 2 changes only the first
    ''' two.
    ''' </summary>
    Private Sub btnModificarImporte_Click(sender As Object, e As EventArgs) Handles btnModificarImporte.Click
        Dim frm As FrmIngresar
        Dim almacenLineas As List(Of factura_linea)

        If dgvLineas.SelectedRows.Count = 1 Then
            If Cls.FacturaLinea.descripcion.Trim.Length = 0 Then Exit Sub

            With Cls.FacturaLinea

                If .v_LibroDiario.id > 0 Then
                    ModificarAnticipo()
                Else
                    frm = New modFunciones.FrmIngresar("Modificar importe de: " & .Descripcion, "Importe", .precio, "D", 0, False, False)
                    ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
                    If frm.ShowDialog = DialogResult.OK Then
                        almacenLineas = CType(dgvLineas.CurrentRow.Cells(colLstLineas.Index).Value, List(Of factura_linea))
                        For i As Integer = 1 To ClsFacturaVta.getCantidad(almacenLineas,
                                                                          "Modificar Importe",
                                                                          "Indique a cuántas unidades de la línea " &
                                                                           "desea asignar este importe.")
                            almacenLineas(i - 1).precio = CDec(frm.Tag)
                        Next
                        ActualizarLineas()
                    End If
                End If
            End With
        Else
            ' For several rows, one price starting at 0 is asked for once, and the unit count is
            ' asked row by row.
            frm = New modFunciones.FrmIngresar("Modificar importe de: " & dgvLineas.SelectedRows.Count & " Lineas", "Importe", 0, "D", 0, False, False)
            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
            If frm.ShowDialog = DialogResult.OK Then
                For Each row As DataGridViewRow In dgvLineas.SelectedRows
                    Cls.FacturaLinea = row.Cells(colFacturaLinea.Index).Value
                    almacenLineas = CType(row.Cells(colLstLineas.Index).Value, List(Of factura_linea))
                    For i As Integer = 1 To ClsFacturaVta.getCantidad(almacenLineas,
                                                                      "Modificar Importe",
                                                                      "Indique a cuántas unidades de la línea " &
                                                                       "desea asignar este importe.")
                        almacenLineas(i - 1).precio = CDec(frm.Tag)
                    Next
                Next
                ActualizarLineas()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Styles are applied before the default grid colours are captured, so DataBindingComplete
    ''' restores the styled colours. The DisplayMember of cbxFiscal is set before CargarTipoYPtoVta
    ''' binds that combo. The vendor combo starts locked until pbxAutorizarVendedor unlocks it.
    ''' </summary>
    Private Sub FrmFacturaCliente_Load(sender As Object, e As EventArgs) Handles Me.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        colorFore = dgvLineas.DefaultCellStyle.ForeColor
        colorBack = dgvLineas.DefaultCellStyle.BackColor
        colorSelFore = dgvLineas.DefaultCellStyle.SelectionForeColor
        colorSelBack = dgvLineas.DefaultCellStyle.SelectionBackColor

        lblTitulo.Text = Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(Cls.Factura.tipo_factura.ToLower)
        dtpFecha.Value = ClsMain.FechaHoy

        With cbxVendedor
            .DisplayMember = "ApeyNom"
            .ValueMember = "id"
            .DataSource = ClsEnumerados.Instancia.lst_UsuariosSucursalActivos
            .SelectedValue = Cls.Factura.usuario_id
            .Enabled = False
        End With
        cbxAjustaAncho(cbxVendedor)

        dgvLineas.AutoGenerateColumns = False
        dgvPago.AutoGenerateColumns = False
        bgsPagos.DataSource = Cls.Factura.lst_Pago
        dgvPago.DataSource = bgsPagos

        cbxFiscal.DisplayMember = "nombre"
        CargarTipoYPtoVta()
        ActualizarLineas()
        'habilito y cargo controles
        PrincipalPanel.Enabled = True

        ' Sin cliente (la pantalla abierta desde el menú), se lo pide apenas se muestra.
        If Cls.Factura.entidad_id = 0 Then tmrAbrir.Start()
    End Sub

    ''' <summary>
    ''' Conciliated invoices list the types that fit the company's and the entity's IVA conditions.
    ''' Other invoices offer only "X". Points of sale are limited to those with the same
    ''' conciliation. The handler is then called with cbxPtoVta as sender, so the fiscal list is
    ''' rebound.
    ''' </summary>
    Private Sub CargarTipoYPtoVta()
        If Cls.Factura.conciliado Then
            cbxTipo.DataSource = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva,
                                                          Cls.Factura.Entidad.iva, Cls.Factura.tipo_factura = "VENTA",
                                                          False, True, True, True)
        Else
            ' The DataSource must be cleared before Items is changed, because WinForms does not
            ' allow editing Items on a bound ComboBox.
            cbxTipo.DataSource = Nothing
            cbxTipo.Items.Clear()
            cbxTipo.Items.Add("X")
            cbxTipo.SelectedIndex = 0
        End If

        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vNro"
            .DataSource = ClsEnumerados.Instancia.lstPtoVtaSucursal.FindAll(Function(pv) pv.conciliado = Cls.Factura.conciliado)
            cbxAjustaAncho(cbxPtoVta)
        End With
        cbxTipo_SelectedIndexChanged(cbxPtoVta, Nothing)
    End Sub

    ''' <summary>
    ''' The timer is stopped first so the customer dialog opens only once. The chosen customer is
    ''' set as both Cliente and Entidad, and the types are reloaded because they depend on the
    ''' entity's IVA. Cancelling the dialog closes the form.
    ''' </summary>
    Private Sub tmrAbrir_Tick(sender As Object, e As EventArgs) Handles tmrAbrir.Tick
        tmrAbrir.Stop()
        Dim frm As Form = ClsPermisos.loadForm(New modEntidad.DlgCliente, True)
        If frm.ShowDialog = DialogResult.OK Then
            Dim cli As cliente = frm.Tag
            With Cls.Factura
                .Cliente = cli
                .Entidad = cli
                .entidad_id = cli.id
            End With
            Text = lblTitulo.Text & " - " & cli.ApeyNom
            CargarTipoYPtoVta()
            btnModificarCliente_Validating(btnModificarCliente, Nothing)
        Else
            Close()
        End If
    End Sub

    ''' <summary>
    ''' An empty point of sale blocks leaving the combo until one is chosen.
    ''' </summary>
    Private Sub cbxPtoVta_Validating(sender As Object, e As CancelEventArgs) Handles cbxPtoVta.Validating
        If cbxPtoVta.SelectedItem Is Nothing Then
            erpError.SetError(cbxPtoVta, "Debe indicar el Punto de Venta")
            e.Cancel = True
        Else
            erpError.SetError(cbxPtoVta, Nothing)
        End If
    End Sub

    Private Sub cbxTipo_Validating(sender As Object, e As CancelEventArgs) Handles cbxTipo.Validating
        ' Las facturas A necesitan el CUIT válido del cliente.
        If cbxTipo.Text = "" Then
            erpError.SetError(cbxTipo, "Debe indicar el tipo de comprobante")
            e.Cancel = True
        ElseIf cbxTipo.Text = "A" AndAlso Not FuncUtiles.CuitValido(Cls.Factura.Cliente.cuil) Then
            erpError.SetError(cbxTipo, "El cliente tiene un CUIT no valido")
            e.Cancel = True
        Else
            erpError.SetError(cbxTipo, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Only the date parts are compared, so any time of day today is accepted and only later dates
    ''' are rejected.
    ''' </summary>
    Private Sub dtpFecha_Validating(sender As Object, e As CancelEventArgs) Handles dtpFecha.Validating
        If dtpFecha.Value.Date > ClsMain.FechaHoy.Date Then
            erpError.SetError(dtpFecha, "La fecha del comprobante no puede ser superior a hoy")
            e.Cancel = True
        Else
            erpError.SetError(dtpFecha, Nothing)
        End If
    End Sub

    Private Sub txtNroFact_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNroFact.KeyPress
        ' Sólo dígitos.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Once saving has been attempted, a non-numeric number or one equal to zero, such as
    ''' "00000000", is rejected.
    ''' </summary>
    Private Sub txtNroFact_Validating(sender As Object, e As CancelEventArgs) Handles txtNroFact.Validating
        ' El número se exige una vez que se intentó guardar: antes se puede dejar el campo libremente.
        If intentaGuardar AndAlso (Not IsNumeric(txtNroFact.Text) OrElse CLng(txtNroFact.Text) = 0) Then
            erpError.SetError(txtNroFact, "Indique el número del comprobante")
            e.Cancel = True
        Else
            erpError.SetError(txtNroFact, Nothing)
        End If
    End Sub
#End Region

End Class
