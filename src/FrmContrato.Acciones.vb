' Runs the contract screen for the session's branch. It loads contracts into Cls.lstContratos and
' binds them through bgsContratos. The selected contract is kept in Cls.Contrato and used to
' refill the service, product, entity and invoice grids. Most action buttons check a permission
' and open a modal dialog; on OK they clear Cls.Cliente.lst_Contrato and call FiltrarContratos,
' then actualizarGrillaServicios, to redraw. Shared state lives in Cls, and most handlers first
' require a valid bgsContratos position. Option Compare Text makes string comparisons in this
' file, such as the numero and EstadoFila tests, case-insensitive.
Option Compare Text

Imports modEntidad
Imports modEntities
Imports modPermisos
Imports modTesoreria

Partial Public Class FrmContrato
    Inherits Form

    ''' <summary>
    ''' Rebuilds Cls.lstContratos and rebinds the contract grid. A non-empty lstContratoAMostrar is
    ''' shown as it is. Otherwise contracts are loaded for the session's branch and the current
    ''' client, and the date range is applied only while pnlFechas is visible.
    ''' </summary>
    Private Sub FiltrarContratos()
        ' Clearing first means a skipped load or an exception during the query does not leave the
        ' previous list in Cls.
        Cls.lstContratos = Nothing
        If lstContratoAMostrar IsNot Nothing AndAlso lstContratoAMostrar.Any Then
            Cls.lstContratos = lstContratoAMostrar
        Else
            Dim fDesde As Date = dtpDesde.Value
            Dim fHasta As Date = dtpHasta.Value
            Dim vigente As Boolean? = Nothing
            ' The two visited links act as a tri-state. Both visited gives Nothing, so there is no
            ' validity filter. Only lklNoVigentes visited gives True, and only lklVigentes visited
            ' gives False. The value goes unchanged to FillListByPropiasBySucursal.
            If lklNoVigentes.LinkVisited AndAlso lklVigentes.LinkVisited Then
                vigente = Nothing
            ElseIf lklNoVigentes.LinkVisited Then
                vigente = True
            ElseIf lklVigentes.LinkVisited Then
                vigente = False
            Else
                ' With neither link visited, nothing is queried. The grids are emptied and
                ' SelectionChanged is called directly so the lower grids clear too. The method
                ' then returns before the numero check below, which would otherwise read a Nothing
                ' list.
                Cls.lstContratos = Nothing
                dgvContratos.DataSource = Nothing
                bgsContratos.DataSource = Nothing
                bgsContratos.ResetBindings(False)
                dgvContratos.DataSource = bgsContratos
                dgvContratos_SelectionChanged(dgvContratos, EventArgs.Empty)
                Exit Sub
            End If
            ' With pnlFechas hidden, each date bound is replaced by dbCOLUMNS.getDefaultValue for
            ' Date. IIf evaluates both branches and returns Object, so both values are always
            ' computed.
            Cls.lstContratos = contrato.FillListByPropiasBySucursal(ClsVariablesSesion.Instancia.Sucursal.id, Cls.Cliente.id, IIf(pnlFechas.Visible, fDesde, dbCOLUMNS.getDefaultValue(fDesde.GetType)), IIf(pnlFechas.Visible, fHasta, dbCOLUMNS.getDefaultValue(fHasta.GetType)), vigente)
        End If
        ' La grilla se suelta mientras cambia la lista: Mono le avisa del cambio antes de llevar la posición a la lista nueva.
        dgvContratos.DataSource = Nothing
        bgsContratos.DataSource = Cls.lstContratos
        bgsContratos.ResetBindings(False)
        dgvContratos.DataSource = bgsContratos
        ' Mono raises no SelectionChanged for an empty list: the lower grids are cleared here.
        If bgsContratos.Count = 0 Then dgvContratos_SelectionChanged(dgvContratos, EventArgs.Empty)
        ' The contract-number column shows only if at least one contract has a non-empty numero.
        ' An empty list makes Exists return False, so the column is hidden.
        If Not Cls.lstContratos.Exists(Function(c) c.numero <> "") Then
            colNroContrato.Visible = False
        Else
            colNroContrato.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' If no client is selected (Nothing or id 0), a client picker runs first, and cancelling it
    ''' aborts. A client picked here is held in Cls.Cliente only for this call, tracked by hizoAlta.
    ''' FrmContratoServicio then creates the contract, and on OK it becomes Cls.Contrato and the
    ''' grids are refreshed.
    ''' </summary>
    Private Sub btnNuevoContrato_Click(sender As Object, e As EventArgs) Handles btnNuevoContrato.Click
        Dim frm As Form
        Dim hizoAlta As Boolean = False
        If Cls.Cliente Is Nothing OrElse Cls.Cliente.id = 0 Then
            frm = ClsPermisos.loadForm(New DlgCliente, True)
            ' WinForms cannot show a form that has an MDI parent through ShowDialog, so the parent
            ' is removed.
            frm.MdiParent = Nothing
            ' ShowDialog fails on a form that is already visible, so a visible instance is closed
            ' and a fresh one is loaded.
            If frm.Visible Then
                frm.Close()
                frm = ClsPermisos.loadForm(New DlgCliente, True)
            End If
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                Cls.Cliente = CType(frm.Tag, cliente)
                hizoAlta = True
            Else
                Exit Sub
            End If
        End If
        Dim _contrato As Form
        Dim refrescarGrilla As Boolean = False
        _contrato = ClsPermisos.loadForm(New FrmContratoServicio(Cls.Cliente, ClsVariablesSesion.Instancia), True)
        If _contrato.ShowDialog = Windows.Forms.DialogResult.OK Then
            refrescarGrilla = True
            Cls.Contrato = CType(_contrato.Tag, contrato)
        End If
        If refrescarGrilla Then
            ' The client's contract list is cleared after any change so it does not keep the list
            ' from before the change.
            Cls.Cliente.lst_Contrato = Nothing
            ' A client picked in this call is released again. The same reset below covers the path
            ' where the contract dialog was cancelled.
            If hizoAlta Then
                Cls.Cliente = Nothing
            End If
            FiltrarContratos()
            actualizarGrillaServicios()
        End If
        If hizoAlta Then
            Cls.Cliente = Nothing
        End If
    End Sub
    ''' <summary>
    ''' With a valid position, the bound contract becomes Cls.Contrato and both detail areas are
    ''' refilled. Position -1, an empty list, clears the service, product, entity and delivery
    ''' grids. FiltrarContratos and the checkbox filters also call this handler directly with
    ''' EventArgs.Empty.
    ''' </summary>
    Private Sub dgvContratos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvContratos.SelectionChanged
        If bgsContratos.Position > -1 Then
            Cls.Contrato = CType(bgsContratos.Item(bgsContratos.Position), contrato)
            actualizarGrillaServicios()
            actualizarGrillaFacturas()
        Else
            dgvContratoServicios.DataSource = Nothing
            dgvProductos.DataSource = Nothing
            dgvEntidades.DataSource = Nothing
            dgvEntrega.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Refills the detail grids from Cls.Contrato, which must already be set. All services are
    ''' listed, and the dias_carencia column appears only when some service has a nonzero value
    ''' there.
    ''' </summary>
    Private Sub actualizarGrillaServicios()
        dgvContratoServicios.DataSource = Cls.Contrato.lstContratoServicio
        colServDiasCarencia.Visible = Cls.Contrato.lstContratoServicio.Exists(Function(x) x.dias_carencia <> 0)
        ' Product and entity rows whose EstadoFila is "D" are left out. Entities also exclude the
        ' contract client's own entity and any entity flagged baja.
        dgvProductos.DataSource = Cls.Contrato.lstContratoProductoStk.FindAll(Function(x) x.EstadoFila <> "D")
        ' The caption carries the visible count: three products give "Productos 3".
        tabProducto.Text = $"Productos {dgvProductos.RowCount}"
        dgvEntidades.DataSource = Cls.Contrato.lstContratoEntidad.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.entidad_id <> Cls.Contrato.Cliente.entidad_id AndAlso Not x.Entidad.baja)
        ' The lower panel collapses only when the product, delivery and entity grids are all
        ' empty. dgvEntrega is not refilled here, so its current row count is used.
        spcServicios.Panel2Collapsed = (dgvProductos.RowCount = 0 AndAlso dgvEntrega.RowCount = 0 AndAlso dgvEntidades.RowCount = 0)
    End Sub
    ''' <summary>
    ''' Invoices are queried only while Panel2 of spcTodo is expanded; otherwise the grid is
    ''' unbound. Ids from the contract's invoice lines are deduplicated, so lines with factura_id 5,
    ''' 5, 8 fetch invoices 5 and 8 once each.
    ''' </summary>
    Private Sub actualizarGrillaFacturas()
        If Not spcTodo.Panel2Collapsed Then
            Dim ids As List(Of Integer) = Cls.Contrato.lstFacturaLinea.Select(Function(x) x.factura_id).Distinct.ToList
            Dim lstFactura As List(Of factura) = factura.FillListByIds(ids, ClsVariablesSesion.Instancia.getConn)
            dgvFacturas.DataSource = lstFactura
        Else
            dgvFacturas.DataSource = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Prints the invoice in the current row of dgvFacturas, and does nothing when no row is
    ''' current.
    ''' </summary>
    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        If dgvFacturas.CurrentRow IsNot Nothing Then
            Dim clsFVta As New ClsFacturaVta
            clsFVta.Factura = CType(dgvFacturas.CurrentRow.DataBoundItem, factura)
            clsFVta.ImprimirReporteComprobanteVenta(False, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Runs after every rebind of the contract grid to set row colors and the guarantee icon. The
    ''' setting is read with default "1", but here it is only checked to be numeric. Coloring and
    ''' icons both apply only while pnlFiltrosVencimiento is visible.
    ''' </summary>
    Private Sub dgvContratos_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvContratos.DataBindingComplete
        Dim diasAviso As String = parametro.GetValor("DIAS AVISO VENCIMIENTO CONTRATO", "1", "Días previos al vencimiento del contrato para indicar o alertar del mismo.")
        If IsNumeric(diasAviso) AndAlso pnlFiltrosVencimiento.Visible Then
            For Each r As DataGridViewRow In dgvContratos.Rows
                Dim c As contrato = CType(r.DataBoundItem, contrato)
                ' Rows of contracts with a baja keep their style. The rest go by priority: near
                ' expiry first, then unpaid installments, else the default colors. A contract that
                ' is both near expiry and unpaid gets the near-expiry color. Setting
                ' SelectionBackColor keeps the color on selected rows.
                If Not c.vBaja(Date.MinValue) Then
                    If c.vProximoAVencer Then
                        r.DefaultCellStyle.BackColor = colorProximoAVencer
                        r.DefaultCellStyle.SelectionBackColor = colorProximoAVencer
                    ElseIf c.vTieneCuotasImpagas(Date.MinValue) Then
                        r.DefaultCellStyle.BackColor = colorCuotasImpagas
                        r.DefaultCellStyle.SelectionBackColor = colorCuotasImpagas
                    Else
                        r.DefaultCellStyle.BackColor = colBack
                        r.DefaultCellStyle.SelectionBackColor = colSelBack
                    End If
                End If
                ' A facturada guarantee wins over a prefacturada one. Otherwise the vacio image is
                ' set, so every row's cell gets a value.
                If c.vTieneGarantiaFacturada Then
                    r.Cells(colGarantia.Index).Value = My.Resources.Resources.garantia_verde
                ElseIf c.vTieneGarantiaPrefacturada Then
                    r.Cells(colGarantia.Index).Value = My.Resources.Resources.garantia_cli
                Else
                    r.Cells(colGarantia.Index).Value = My.Resources.Resources.vacio
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Checking narrows whatever Cls.lstContratos currently holds, so it stacks with the
    ''' unpaid-installment filter. Unchecking reruns the search through btnContrBuscar_Click, which
    ''' discards the narrowing. An empty result calls SelectionChanged directly to clear the lower
    ''' grids.
    ''' </summary>
    Private Sub chkProximosVencer_CheckedChanged(sender As Object, e As EventArgs) Handles chkProximosVencer.CheckedChanged
        If chkProximosVencer.Checked Then
            Cls.lstContratos = Cls.lstContratos.FindAll(Function(x) x.vProximoAVencer)
            dgvContratos.DataSource = Nothing
            bgsContratos.DataSource = Cls.lstContratos
            dgvContratos.DataSource = bgsContratos
            If bgsContratos.Count = 0 Then dgvContratos_SelectionChanged(dgvContratos, EventArgs.Empty)
        Else
            btnContrBuscar_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the near-expiry filter. Here vTieneCuotasImpagas is called
    ''' without the date argument passed elsewhere in this file.
    ''' </summary>
    Private Sub chkCuotasImpagas_CheckedChanged(sender As Object, e As EventArgs) Handles chkCuotasImpagas.CheckedChanged
        If chkCuotasImpagas.Checked Then
            Cls.lstContratos = Cls.lstContratos.FindAll(Function(x) x.vTieneCuotasImpagas)
            dgvContratos.DataSource = Nothing
            bgsContratos.DataSource = Cls.lstContratos
            dgvContratos.DataSource = bgsContratos
            If bgsContratos.Count = 0 Then dgvContratos_SelectionChanged(dgvContratos, EventArgs.Empty)
        Else
            btnContrBuscar_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Requires a selected contract, the FINALIZAR CONTRATO permission, a contract not yet ended,
    ''' and confirmation. Unpaid installments must first be either invoiced or written off. The
    ''' contract is then re-read from the database before fecha_baja is set to today and saved.
    ''' </summary>
    Private Sub btnFinalizarContrato_Click(sender As Object, e As EventArgs) Handles btnFinalizarContrato.Click
        If bgsContratos.Position > -1 Then
            If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "FINALIZAR CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
                ' A default fecha_baja counts as open, and a future one still allows early
                ' finalization. A fecha_baja of today or earlier stops the method silently.
                If Cls.Contrato.fecha_baja = dbCOLUMNS.getDefaultValue(GetType(Date)) OrElse Cls.Contrato.fecha_baja.Date > ClsVariablesSesion.Instancia.FechaHoy.Date Then
                    If MessageBox.Show("¿Esta seguro que desea Finalizar el Contrato?", "Atención", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                        Dim puedeFinalizar As Boolean = False

                        If Not Cls.Contrato.vTieneCuotasImpagas(Date.MinValue) Then
                            puedeFinalizar = True
                        Else
                            ' El contrato tiene cuotas impagas. Se ofrecen dos caminos:
                            ' 1) Facturar las cuotas pendientes en el momento (genera movimiento en caja).
                            ' 2) Cancelar la deuda como INCOBRABLE (sin movimiento de caja).
                            Dim rta As DialogResult = MessageBox.Show("El contrato tiene cuotas impagas." & vbCrLf & vbCrLf & "SÍ = Facturar las cuotas pendientes (genera ingreso en caja)." & vbCrLf & "NO = Cancelar la deuda del cliente como INCOBRABLE (sin movimiento de caja)." & vbCrLf & "CANCELAR = Volver sin finalizar.", "Finalizar contrato con deuda", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                            If rta = Windows.Forms.DialogResult.Yes Then
                                ' Pending installments are those due by now minus those paid: 12
                                ' due and 9 paid gives 3, which is passed to FrmFacturaExistencia.
                                ' puedeFinalizar becomes True only if that form returns OK.
                                Dim cantCuotasNoPagas As Integer = Cls.Contrato.vCantCuotasHoy(Date.MinValue) - Cls.Contrato.vCantCuotasPagadas
                                Dim frm As Form
                                frm = ClsPermisos.loadForm(New FrmFacturaExistencia(Cls.Contrato, True, "FACTURA", True, False, True, cantCuotasNoPagas), False)
                                frm.MdiParent = Nothing
                                If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                                    puedeFinalizar = True
                                End If

                            ElseIf rta = Windows.Forms.DialogResult.No Then
                                ' Requiere permiso explícito para dar de baja a un cliente con deuda.
                                If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "BAJA CLIENTE CON DEUDA", True, "Cliente: " & Cls.Contrato.Cliente.ApeyNom & " | Contrato Id: " & Cls.Contrato.id, "Permite dar de baja a un cliente aunque tenga deuda, cancelándola como incobrable (sin movimiento de caja).") Then
                                    Dim mError As String = ""
                                    Dim objCob As New modTesoreria.ClsCobranzas
                                    objCob.descripcionLog = "Cancelación de deuda por finalización de contrato. Autorizado."

                                    ' A failed write-off is reported through mError, and
                                    ' puedeFinalizar stays False so the contract is not ended.
                                    ' Choosing Cancel in the question dialog also leaves it False.
                                    If objCob.CancelarDeudaPorBaja(Cls.Contrato.Cliente, mError) Then
                                        puedeFinalizar = True
                                    Else
                                        MessageBox.Show("No se pudo cancelar la deuda del cliente." & vbCrLf & mError, _
                                                        "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End If
                                End If
                            End If
                        End If

                        If puedeFinalizar Then
                            With Cls.Contrato
                                Dim tCON As New contrato
                                ' A fresh copy from the database repeats the end-date check, so a
                                ' contract ended elsewhere since the grid loaded is reported
                                ' instead of being ended again.
                                tCON.FillBycontrato(.id, ClsVariablesSesion.Instancia.getConn)
                                If tCON.fecha_baja = dbCOLUMNS.getDefaultValue(GetType(Date)) OrElse tCON.fecha_baja.Date > ClsVariablesSesion.Instancia.FechaHoy.Date Then
                                    ' Only fecha_baja is changed on the in-memory Cls.Contrato
                                    ' before PersistirContrato saves it. A False result shows no
                                    ' message here.
                                    .fecha_baja = ClsVariablesSesion.Instancia.FechaHoy

                                    If Cls.PersistirContrato(True, False) Then
                                        MessageBox.Show("El Contrato se ha Finalizado con éxito.", "Confirmación", MessageBoxButtons.OK)
                                    End If
                                Else
                                    MessageBox.Show("El Contrato ya fue Finalizado con anterioridad.", "Atención", MessageBoxButtons.OK)
                                End If
                            End With
                            ' The refresh runs whether the save succeeded, failed or found the
                            ' contract already ended.
                            Cls.Cliente.lst_Contrato = Nothing
                            FiltrarContratos()
                            actualizarGrillaServicios()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same gating as finalization, with the RENOVAR CONTRATO permission. Unpaid
    ''' installments must be invoiced through FrmFacturaExistencia with OK. Then FrmContratoServicio
    ''' opens on the clone with flags True, False. OK refreshes the grids, while any other result
    ''' reruns the search. This method writes no fecha_baja itself.
    ''' </summary>
    Private Sub btnRenovar_Click(sender As Object, e As EventArgs) Handles btnRenovar.Click
        If bgsContratos.Position > -1 Then
            If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "RENOVAR CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
                If Cls.Contrato.fecha_baja = dbCOLUMNS.getDefaultValue(GetType(Date)) OrElse Cls.Contrato.fecha_baja.Date > ClsVariablesSesion.Instancia.FechaHoy.Date Then
                    Dim tCont As New contrato
                    ' The clone is taken before any invoicing, and only the clone is handed to the
                    ' renewal dialog. FrmFacturaExistencia receives Cls.Contrato.
                    tCont = Cls.Contrato.Clone
                    Dim hizoBaja As Boolean = False
                    If Cls.Contrato.vTieneCuotasImpagas(Date.MinValue) Then
                        ' Pending count is computed as in finalization, for example 12 due minus 9
                        ' paid gives 3.
                        Dim cantCuotasNoPagas As Integer = Cls.Contrato.vCantCuotasHoy(Date.MinValue) - Cls.Contrato.vCantCuotasPagadas
                        Dim frm As Form
                        frm = ClsPermisos.loadForm(New FrmFacturaExistencia(Cls.Contrato, True, "FACTURA", True, False, True, cantCuotasNoPagas), False)
                        frm.MdiParent = Nothing
                        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                            hizoBaja = True
                        End If
                    Else
                        hizoBaja = True
                    End If
                    If hizoBaja Then
                        With Cls.Contrato
                            Dim _contrato As Form
                            _contrato = ClsPermisos.loadForm(New FrmContratoServicio(tCont, ClsVariablesSesion.Instancia, True, False), True)
                            If _contrato.ShowDialog = Windows.Forms.DialogResult.OK Then
                                Cls.Cliente.lst_Contrato = Nothing
                                FiltrarContratos()
                                actualizarGrillaServicios()
                            Else
                                btnContrBuscar_Click(Nothing, Nothing)
                            End If
                        End With

                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Requires a current row. It prints using the comprobante of the selected contract's point of
    ''' sale, which relies on Cls.Contrato having been set by SelectionChanged.
    ''' </summary>
    Private Sub btnReimprimirContrato_Click(sender As Object, e As EventArgs) Handles btnReimprimirContrato.Click
        If dgvContratos.CurrentRow IsNot Nothing Then
            Cls.ImprimirContrato(Cls.Contrato.Pto_Vta.vComprobanteContratoAdic)
        End If
    End Sub

    ''' <summary>
    ''' Opens FrmContratoServicio on the selected contract with flags False, False, behind the
    ''' MODIFICAR CONTRATO permission.
    ''' </summary>
    Private Sub btnModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        If bgsContratos.Position > -1 Then
            If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
                Dim _contrato As Form
                _contrato = ClsPermisos.loadForm(New FrmContratoServicio(Cls.Contrato, ClsVariablesSesion.Instancia, False, False), True)
                If _contrato.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Cls.Cliente.lst_Contrato = Nothing
                    FiltrarContratos()
                    actualizarGrillaServicios()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Differs from btnModificar_Click only in its permission name and in passing True as the last
    ''' FrmContratoServicio flag.
    ''' </summary>
    Private Sub btnModificarImportes_Click(sender As Object, e As EventArgs) Handles btnModificarImportes.Click
        If bgsContratos.Position > -1 Then
            If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR PRECIO EN CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
                Dim _contrato As Form
                _contrato = ClsPermisos.loadForm(New FrmContratoServicio(Cls.Contrato, ClsVariablesSesion.Instancia, False, True), True)
                If _contrato.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Cls.Cliente.lst_Contrato = Nothing
                    FiltrarContratos()
                    actualizarGrillaServicios()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changes the holder of the selected contract. The chosen client must have a zero balance. In
    ''' one transaction, mails, phones and category rows are exchanged between the two entities and
    ''' a log row is written. The two client ids are then swapped and both clients updated, and the
    ''' log text states the contract keeps the previous holder's id.
    ''' </summary>
    Private Sub btnModificarTitular_Click(sender As Object, e As EventArgs) Handles btnModificarTitular.Click
        If bgsContratos.Position > -1 Then
            If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR TITULAR EN CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
                Dim frm As New Form
                Dim cliNuevo As cliente
                frm = ClsPermisos.loadForm(New DlgCliente, True)
                frm.MdiParent = Nothing
                If frm.Visible Then
                    frm.Close()
                    frm = ClsPermisos.loadForm(New DlgCliente, True)
                End If
                If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                    cliNuevo = New cliente
                    cliNuevo = CType(frm.Tag, cliente)
                    ' The balance is taken up to Date.MaxValue, and only exactly 0 is accepted.
                    ' Any nonzero balance, positive or negative, is refused below.
                    Dim Saldo As Decimal = cliNuevo.Saldo(Date.MaxValue, Nothing, Nothing, Date.MinValue)
                    If Saldo = 0 Then
                        Dim ok As Boolean = False
                        ' The transaction is opened before Try, and every write passes getTrn, so
                        ' all writes commit or roll back together.
                        Cls.IniciarTrn()
                        Try
                            'Cliente_Viejo
                            Dim cliViejo As cliente = Cls.Contrato.Cliente

                            'Actualizo los Mail de la entidad anterior.
                            For Each mail As mail In cliViejo.lstMail
                                ' The old entity's mails move to the new client's entity id.
                                mail.entidad_id = cliNuevo.Entidad.id
                                mail.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            Next
                            'Actualizo los Telefono de la entidad anterior.
                            For Each tel As telefono In cliViejo.lst_Telefono
                                tel.entidad_id = cliNuevo.Entidad.id
                                tel.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            Next
                            'Copio los datos a una lista y los elimino
                            Dim lstCliCatViejo As New List(Of cliente_cliente_cat)
                            ' Category rows are kept in a list as they are deleted so their
                            ' category ids can be re-inserted. Both sides are deleted before any
                            ' insert.
                            For Each ccat In cliViejo.lst_ClienteClienteCat
                                lstCliCatViejo.Add(ccat)
                                ccat.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            Next


                            'Cliente_Nuevo
                            'Actualizo los Mail de la entidad nueva.
                            For Each mail As mail In cliNuevo.lstMail
                                ' Cls.Contrato.Cliente is the same object as cliViejo, so the new
                                ' client's mails move to the old entity id. Mails are therefore
                                ' exchanged, and phones follow the same pattern.
                                mail.entidad_id = Cls.Contrato.Cliente.Entidad.id
                                mail.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            Next
                            'Actualizo los Telefono de la entidad nueva.
                            For Each tel As telefono In cliNuevo.lst_Telefono
                                tel.entidad_id = Cls.Contrato.Cliente.Entidad.id
                                tel.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            Next
                            'Copio los datos a una lista y los elimino
                            Dim lstCliCatNuevo As New List(Of cliente_cliente_cat)
                            For Each ccat In cliNuevo.lst_ClienteClienteCat
                                lstCliCatNuevo.Add(ccat)
                                ccat.Delete(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            Next
                            'Intercambio las categorias entre ambos clientes
                            For Each ccat In lstCliCatViejo
                                ' Fresh rows carry each category id to the opposite entity. If the
                                ' old client had A and B and the new one had C, the new entity
                                ' ends with A and B and the old one with C.
                                Dim nCliCat As New cliente_cliente_cat
                                nCliCat.cliente_categoria_id = ccat.cliente_categoria_id
                                nCliCat.entidad_id = cliNuevo.Entidad.id
                                nCliCat.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            Next

                            For Each ccat In lstCliCatNuevo
                                Dim nCliCat As New cliente_cliente_cat
                                nCliCat.cliente_categoria_id = ccat.cliente_categoria_id
                                nCliCat.entidad_id = cliViejo.Entidad.id
                                nCliCat.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            Next


                            ' The log text is built before the id swap, so it records each
                            ' client's original id.
                            Dim cadena As String = $"MODIFICACION TITULAR CONTRATO {Cls.Contrato.numero}. Fecha {ClsVariablesSesion.Instancia.FechaHora}. Datos Titular Anterior {cliViejo.ApeyNom} (id={cliViejo.id}). Datos Titular Actual {cliNuevo.ApeyNom} (id={cliNuevo.id}). Aclaración: El Contrato mantiene el id del Titular Anterior"

                            Dim log As New log("MODIFICACION TITULAR CONTRATO", "contrato", Cls.Contrato.id, cadena)
                            log.setAdicional("contrato_id", CStr(Cls.Contrato.id))
                            log.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                            'hago el update del nuevo Titular y asigno el id del titular anterior a este, tomando en cuenta el cambio de todos los movimientos relacionados
                            Dim titLocal As Integer = cliNuevo.id
                            ' Ids are swapped through titLocal: old 10 and new 25 become
                            ' cliNuevo.id 10 and cliViejo.id 25. Each object is then updated under
                            ' its swapped id.
                            cliNuevo.id = cliViejo.id
                            cliViejo.id = titLocal
                            cliNuevo.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            cliViejo.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                            ' Commit happens only after every write. Any exception rolls back all
                            ' writes, shows the message and leaves ok False.
                            Cls.gettrn.Commit()
                            ok = True
                        Catch ex As Exception
                            Cls.gettrn.Rollback()
                            MessageBox.Show("Ha ocurrido un error." & vbCrLf & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                        If ok Then
                            MessageBox.Show("Los cambios se guardaron con éxito." & vbCrLf, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)

                            ' On success, Cls.Contrato is cleared and Cls.Cliente becomes
                            ' cliNuevo, which now carries the previous holder's id, before the
                            ' grids are refreshed.
                            Cls.Cliente.lst_Contrato = Nothing
                            Cls.Contrato = Nothing
                            Cls.Cliente = cliNuevo
                            FiltrarContratos()
                            actualizarGrillaServicios()
                        End If
                    Else
                        ' A client with a nonzero balance is refused before any transaction
                        ' starts, so nothing is written.
                        MessageBox.Show($"No es posible seleccionar el cliente {cliNuevo.ApeyNom} ya que posee deuda. Debe seleccionar otro cliente." & vbCrLf, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If
                Else
                    Exit Sub
                End If
            End If
        End If
    End Sub

End Class
