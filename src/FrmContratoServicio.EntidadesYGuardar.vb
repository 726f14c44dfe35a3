' Manages the entity list of a service contract, the save flow, and the context menus of the
' services grid. Option Compare Text makes every string comparison here ignore case, including the
' "D" and "N" row flags, "EVENTUAL", "PORCENTAJE" and "00000000". Entity rows are not deleted but
' flagged with EstadoFila "D", and the grid is rebound to a filtered copy of
' Cls.Contrato.lstContratoEntidad. Saving validates, builds the voucher number, persists the
' replaced contract first when renewing, then persists the current one, closes the form and
' prints. Handlers share the Cls contract/client pair and the flags seEstaModificando,
' soloImportes and Renovar.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modEntities.ClsVariablesSesion
Imports modFunciones
Imports modEstilos

Partial Public Class FrmContratoServicio
    Inherits System.Windows.Forms.Form

#Region "propiedades"

#End Region

    ''' <summary>
    ''' Flags the selected contract entity with "D" and cascades that flag to two sets of relations
    ''' still marked "N": the client's relations pointing at this entity, and the entity's own
    ''' relations. The row stays in lstContratoEntidad with its flag; the grid just stops showing
    ''' it.
    ''' </summary>
    Private Sub btnQuitarEntidad_Click(sender As System.Object, e As System.EventArgs) Handles btnQuitarEntidad.Click
        If dgvEntidad.CurrentRow.DataBoundItem IsNot Nothing Then
            Dim ce As contrato_entidad = dgvEntidad.CurrentRow.DataBoundItem
            ce.EstadoFila = "D"
            For Each rel_op As relacion In CType(Cls.Cliente, entidad).lst_Relacion.FindAll(Function(x) x.entidad_id_Destino = DirectCast(dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).entidad_id AndAlso x.EstadoFila = "N")
                rel_op.EstadoFila = "D"
            Next
            For Each rel_op As relacion In DirectCast(dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).Entidad.lst_Relacion.FindAll(Function(x) x.EstadoFila = "N")
                rel_op.EstadoFila = "D"
            Next
            ' FindAll returns a new list, so the grid is bound to a snapshot that excludes flagged
            ' rows rather than to the contract's list itself.
            dgvEntidad.DataSource = Cls.Contrato.lstContratoEntidad.FindAll(Function(x) x.EstadoFila <> "D")
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected entity into the edit controls and sets seEstaModificando; LimpiarEntidad
    ''' is what clears that flag and undoes the control locks applied here.
    ''' </summary>
    Private Sub btnModificarEntidad_Click(sender As System.Object, e As System.EventArgs) Handles btnModificarEntidad.Click
        seEstaModificando = True
        Dim ent As entidad = DirectCast(dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).Entidad
        lblApeYNomEntidad.Tag = ent
        lblApeYNomEntidad.Text = ent.ApeyNom
        ' An empty vRelacionAdic leaves the combo on whatever it already shows.
        If DirectCast(dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).vRelacionAdic <> "" Then cbxTipoRelacion.SelectedItem = DirectCast(dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).vRelacionAdic
        nudDiasCarencia.Value = DirectCast(dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).dias_carencia
        ' The double negative means "the entity is the client". For the client, the relation is
        ' locked to TITULAR by replacing the combo's data source with a one-item list.
        If Not ent.id <> Cls.Cliente.entidad_id Then
            Dim lst As New List(Of String)
            With lst
                .Add("TITULAR")
            End With
            cbxTipoRelacion.DataSource = lst
            cbxTipoRelacion.Enabled = False
        End If
        ' Searching is disabled so the entity being edited cannot be swapped for another one
        ' mid-edit.
        btnBuscarEntidad.Enabled = False
        ErrorProvider1.SetError(btnAgregarEntidad, "Agregue la entidad")
    End Sub

    Private Sub btnCancelarEntidad_Click(sender As System.Object, e As System.EventArgs) Handles btnCancelarEntidad.Click
        LimpiarEntidad()
    End Sub

    ''' <summary>
    ''' Returns the entity editor to its idle state, reversing what btnModificarEntidad_Click and
    ''' PrecargarTitularEnEntidad lock, including restoring the full relation list to the combo.
    ''' </summary>
    Private Sub LimpiarEntidad()
        lblApeYNomEntidad.Tag = Nothing
        lblApeYNomEntidad.Text = ""
        nudDiasCarencia.Value = 0
        ErrorProvider1.SetError(btnAgregarEntidad, "")
        seEstaModificando = False
        cbxTipoRelacion.DataSource = ClsEnumerados.Instancia.lst_Relacion
        btnBuscarEntidad.Enabled = True

        btnCancelarEntidad.Enabled = True
        cbxTipoRelacion.Enabled = True
    End Sub

    ''' <summary>
    ''' Preloads the client as TITULAR only when the client already has an id and the contract is
    ''' new (id 0). Cancel and search are disabled so the titular cannot be discarded before it is
    ''' added.
    ''' </summary>
    Private Sub PrecargarTitularEnEntidad()
        If CType(Cls.Cliente, entidad).id <> 0 AndAlso Cls.Contrato.id = 0 Then
            lblApeYNomEntidad.Tag = Cls.Cliente
            lblApeYNomEntidad.Text = Cls.Cliente.ApeyNom
            Dim lst As New List(Of String)
            With lst
                .Add("TITULAR")
            End With
            cbxTipoRelacion.DataSource = lst
            cbxTipoRelacion.Enabled = False
            btnCancelarEntidad.Enabled = False
            btnBuscarEntidad.Enabled = False
            ErrorProvider1.SetError(btnAgregarEntidad, "Agregue la entidad")
        End If
    End Sub

    ''' <summary>
    ''' With Param_CONTRATOS_DE_ENTIDADES on, focus cannot leave the entity grid until some contract
    ''' entity matches the client's entidad_id.
    ''' </summary>
    Private Sub dgvEntidad_Validating(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles dgvEntidad.Validating
        If modEntities.cfg_Configuracion.Param_CONTRATOS_DE_ENTIDADES Then
            If Not Cls.Contrato.lstContratoEntidad.Exists(Function(x) x.entidad_id = Cls.Cliente.entidad_id) Then
                ErrorProvider1.SetError(btnAgregarEntidad, "Agregue la entidad")
                e.Cancel = True
                Return
            Else
                ErrorProvider1.SetError(btnAgregarEntidad, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing is saved unless ValidarContrato passes and the user answers Yes; the default button
    ''' is No.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As System.Object, e As System.EventArgs) Handles btnGuardar.Click
        If Not ValidarContrato() Then Exit Sub
        If MessageBox.Show("¿Desea guardar el contrato?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            With Cls.Contrato
                ' The voucher number is handled only when its panel is visible and the form is not
                ' limited to editing amounts.
                If pnlNroComprobante.Visible AndAlso Not soloImportes Then
                    If txtNroComprobante.Text.Length < 8 Then
                        txtNroComprobante.Text = FuncUtiles.CerosAIzq(txtNroComprobante.Text, 8, "0", True)
                    End If
                    ' For example, point of sale "0001" and number "00000123" give numero
                    ' "0001-00000123".
                    .numero = cbxPtoVta.Text & "-" & txtNroComprobante.Text
                    ' The repeated-number check applies only to a new, non-renewal contract whose
                    ' number field is editable; every other case rejects only an all-zero number.
                    If Not Renovar AndAlso txtNroComprobante.Enabled Then
                        If .nroRepetido OrElse txtNroComprobante.Text = "00000000" Then
                            ErrorProvider1.SetError(txtNroComprobante, "Indique un número de comprobante válido")
                            Exit Sub
                        Else
                            ErrorProvider1.SetError(txtNroComprobante, Nothing)
                        End If
                    Else
                        If txtNroComprobante.Text = "00000000" Then
                            ErrorProvider1.SetError(txtNroComprobante, "Indique un número de comprobante válido")
                            Exit Sub
                        Else
                            ErrorProvider1.SetError(txtNroComprobante, Nothing)
                        End If
                    End If

                    ' pto_vta_id is assigned only inside this branch, so in amounts-only mode the
                    ' contract keeps its existing point of sale.
                    .pto_vta_id = cbxPtoVta.SelectedValue
                End If
                .observacion = txtObservacion.Text
                ' On renewal, the contract being replaced gets today's session date as fecha_baja
                ' and is persisted through its own ClsContrato before the current contract is. The
                ' legend quotes the new start date as dd/MM/yyyy.
                If Renovar Then
                    .fecha_inicio = dtpFechaInicio.Value
                    .vAdicLeyendaContratoRenovado = String.Format("El presente contrato reemplaza y anula cualquier otro hecho con anterioridad a la fecha {0}", Format(.fecha_inicio, "dd/MM/yyyy"))
                    Dim clase As New ClsContrato
                    clase.Contrato = Cls.Contrato.vContratoRenovado
                    clase.Contrato.fecha_baja = ClsVariablesSesion.Instancia.FechaHoy

                    clase.PersistirContrato(True, False)

                End If
                .conciliado = chkConciliado.Checked
                .cliente_id = CType(Cls.Cliente, entidad).id
                .forma_de_pago_id = cbxFormaPago.SelectedValue
                .fecha_a_pagar = nudDiaCobro.Value
                ' 1900-01-01 acts as the "no date" marker. An unset start date takes the picker
                ' value, and an unchecked end date is stored as that same marker.
                If .fecha_inicio = CDate("1900-01-01 00:00:00") Then .fecha_inicio = dtpFechaInicio.Value
                If chkFechaFin.Checked Then
                    .fecha_baja = dtpFechaFin.Value
                Else
                    .fecha_baja = CDate("1900-01-01 00:00:00") 'sin fecha de baja
                End If
                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                ' Only a successful persist sets DialogResult OK and exposes the contract through
                ' Tag for the caller. The print call follows Close in the same handler.
                If Cls.PersistirContrato(False, soloImportes) Then
                    DialogResult = DialogResult.OK
                    MessageBox.Show("El Contrato se ha guardado con éxito", "Confirmación", MessageBoxButtons.OK)
                    Me.Tag = Cls.Contrato
                    Me.Close()

                    Cls.ImprimirContrato(Cls.Contrato.Pto_Vta.vComprobanteContratoAdic)
                End If
            End With
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As System.Object, e As System.EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub cbxTipoPago_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbxTipoPago.SelectedIndexChanged
        ' Under Option Compare Text, this check matches any casing of EVENTUAL.
        If cbxTipoPago.Text = "EVENTUAL" Then
            clbDias.Enabled = False
        Else
            clbDias.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Requires the permission, then toggles. A row already linked to a promotion line loses it;
    ''' otherwise a promotion is searched. This matches the menu caption set in
    ''' cmsServicios_Opening.
    ''' </summary>
    Private Sub BonificacionToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles BonificacionToolStripMenuItem.Click
        If modPermisos.ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "AGREGAR BONIFICACION SERVICIO CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
            If DirectCast(dgvServicios.CurrentRow.DataBoundItem, contrato_servicio).promocion_linea_id > 0 Then
                QuitarPromo()
            Else
                BuscarPromo()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the bonus together with its link so that no orphan discount remains.
    ''' ResetBindings(False) refreshes the displayed values without rebuilding the columns.
    ''' </summary>
    Private Sub QuitarPromo()
        Dim cs As contrato_servicio = dgvServicios.CurrentRow.DataBoundItem
        cs.bonificacion = 0
        cs.promocion_linea_id = 0
        cs.Promocion_linea = Nothing
        bgsServicios.ResetBindings(False)
    End Sub

    ''' <summary>
    ''' The promotion dialog returns the chosen promotion_linea in Tag. PORCENTAJE takes a share of
    ''' importe rounded to cents, so 1500 at 10 gives 150.00. IMPORTE uses descuento as a fixed
    ''' amount. Any other type leaves bonificacion as it was.
    ''' </summary>
    Private Sub BuscarPromo()
        Dim Cs As contrato_servicio = dgvServicios.CurrentRow.DataBoundItem
        Dim frm As Form = modPermisos.ClsPermisos.loadForm(New modStock.DlgPromocion(Cls.Contrato.Cliente.Entidad, Cs.importe, ClsVariablesSesion.Instancia, ""), True)
        frm.MdiParent = Nothing
        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Cs.Promocion_linea = New promocion_linea
            Cs.Promocion_linea = frm.Tag
            Cs.promocion_linea_id = Cs.Promocion_linea.id
            If Cs.Promocion_linea.tipo = "PORCENTAJE" Then
                Cs.bonificacion = Math.Round(Cs.importe * Cs.Promocion_linea.descuento / 100, 2)
            ElseIf Cs.Promocion_linea.tipo = "IMPORTE" Then
                Cs.bonificacion = Cs.Promocion_linea.descuento
            End If
            bgsServicios.ResetBindings(False)
        End If
    End Sub

    ''' <summary>
    ''' Acts only with exactly one selected row. The dialog is prefilled from vServicio, and the
    ''' text it returns in Tag replaces descripcion.
    ''' </summary>
    Private Sub ModificarDescripcionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ModificarDescripcionToolStripMenuItem.Click
        If dgvServicios.SelectedRows.Count = 1 Then
            Dim contratoServicio As contrato_servicio = dgvServicios.CurrentRow.DataBoundItem
            Dim frm As Form = modPermisos.ClsPermisos.loadForm(New FrmIngresar("Ingrese la nueva descripción:", "Descripción",
                                                                      contratoServicio.vServicio, "S"c, 0D, True, True), True)
            If frm.ShowDialog() = DialogResult.OK Then
                contratoServicio.descripcion = frm.Tag
                bgsServicios.ResetBindings(False)
            End If
        End If
    End Sub

    Private Sub txtNroComprobante_Enter(sender As Object, e As EventArgs) Handles txtNroComprobante.Enter
        txtNroComprobante.SelectAll()
    End Sub

    Private Sub txtNroComprobante_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNroComprobante.KeyPress
        If Char.IsLetter(e.KeyChar) Or IsNumeric(e.KeyChar) Then
            e.KeyChar = e.KeyChar
        End If

    End Sub

    ''' <summary>
    ''' Applies the same eight-character zero padding that btnGuardar_Click applies before building
    ''' numero.
    ''' </summary>
    Private Sub txtNroComprobante_Leave(sender As Object, e As EventArgs) Handles txtNroComprobante.Leave
        txtNroComprobante.Text = FuncUtiles.CerosAIzq(txtNroComprobante.Text, 8, "0", True)
    End Sub

    ''' <summary>
    ''' Requires the permission. The value returned in Tag replaces importe, the grid is refreshed,
    ''' and Total is then called so totals follow the new amount.
    ''' </summary>
    Private Sub btnModificarImporte_Click(sender As Object, e As EventArgs) Handles btnModificarImporte.Click
        If modPermisos.ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR PRECIO EN CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
            Dim contratoServicio As contrato_servicio = dgvServicios.CurrentRow.DataBoundItem
            Dim frm As New modFunciones.FrmIngresar(String.Format("Indique el Importe para: {0}", contratoServicio.descripcion), "Importe",
                                                                      contratoServicio.importe, "D", 0, True, False)
            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
            If frm.ShowDialog() = DialogResult.OK Then
                contratoServicio.importe = frm.Tag
                bgsServicios.ResetBindings(False)
                Total()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Every item is re-enabled first, so the client's own row must be checked afterwards to keep
    ''' the titular from being removed.
    ''' </summary>
    Private Sub cmsEntidades_Opening(sender As Object, e As CancelEventArgs) Handles cmsEntidades.Opening
        If dgvEntidad.SelectedRows.Count = 0 Then
            For Each mi As ToolStripItem In cmsEntidades.Items
                mi.Enabled = False
            Next
        Else
            For Each mi As ToolStripItem In cmsEntidades.Items
                mi.Enabled = True
            Next
            If DirectCast(dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).Entidad.id = Cls.Contrato.Cliente.entidad_id Then
                btnQuitarEntidad.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' The start date picker is enabled only after the permission check succeeds.
    ''' </summary>
    Private Sub btnModificarFechaInicio_Click(sender As Object, e As EventArgs) Handles btnModificarFechaInicio.Click
        If modPermisos.ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR FECHA INICIO CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
            dtpFechaInicio.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The order matters: enable all items, set the bonus caption, then in amounts-only mode
    ''' disable everything and re-enable only the price change. With no selection, every item stays
    ''' disabled.
    ''' </summary>
    Private Sub cmsServicios_Opening(sender As Object, e As CancelEventArgs) Handles cmsServicios.Opening
        If dgvServicios.SelectedRows.Count > 0 Then
            For Each mi As ToolStripItem In cmsServicios.Items
                mi.Enabled = True
            Next
            If DirectCast(dgvServicios.CurrentRow.DataBoundItem, contrato_servicio).promocion_linea_id > 0 Then
                BonificacionToolStripMenuItem.Text = "Quitar Bonificación"
            Else
                BonificacionToolStripMenuItem.Text = "Bonificación"
            End If
            If soloImportes Then
                For Each mi As ToolStripItem In cmsServicios.Items
                    mi.Enabled = False
                Next
                btnModificarImporte.Enabled = True
            End If
        Else
            For Each mi As ToolStripItem In cmsServicios.Items
                mi.Enabled = False
            Next
        End If
    End Sub


End Class
