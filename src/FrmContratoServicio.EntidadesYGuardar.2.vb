' Saves a service contract and handles the edits made on its services and entities grids. Saving
' validates the contract and asks for confirmation, then copies the form values into Cls.Contrato.
' When renewing, it closes and persists the replaced contract before persisting the new one, and
' finally it prints. The context-menu handlers change the current contract_servicio row (bonus,
' description, amount) and refresh the grid through bgsServicios. The soloImportes and Renovar
' flags decide which fields are rewritten and which menu items stay available. Option Compare Text
' makes every string comparison here case-insensitive, including the "EVENTUAL", "PORCENTAJE" and
' "IMPORTE" checks.
Option Compare Text

Imports modEntities
Imports Telerik.WinControls.UI.EffectModes
Imports modFunciones
Imports modPermisos
Imports modFunciones.FuncUtiles
Imports modEstilos
Imports modEcom

Partial Public Class FrmContratoServicio
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Nothing is written to the contract until ValidarContrato passes and the user confirms; the
    ''' No button is the default, so pressing Enter cancels the save.
    ''' </summary>
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        If Not ValidarContrato() Then Exit Sub
        If MessageBox.Show("¿Desea guardar el contrato?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            With Cls.Contrato
                ' The number is rebuilt only when its panel is shown and the form is not in
                ' amounts-only mode; otherwise the existing numero and pto_vta_id are kept.
                If pnlNroComprobante.Visible AndAlso Not soloImportes Then
                    ' The number is padded to eight digits, so with a point of sale shown as
                    ' "0002", entering "45" gives "00000045" and numero "0002-00000045".
                    If txtNroComprobante.Text.Length < 8 Then txtNroComprobante.Text = CerosAIzq(txtNroComprobante.Text, 8, "0", True)
                    .numero = cbxPtoVta.Text + "-" + txtNroComprobante.Text
                    ' A new contract with an editable number is rejected for a repeated number or
                    ' all zeros; renewals and locked numbers are checked only for all zeros.
                    If Not Renovar AndAlso txtNroComprobante.Enabled Then
                        If .nroRepetido OrElse txtNroComprobante.Text = "00000000" Then
                            ErrorProvider1.SetError(txtNroComprobante, "Indique un número de comprobante válido") : Exit Sub
                        Else
                            ErrorProvider1.SetError(txtNroComprobante, Nothing)
                        End If
                    Else
                        If txtNroComprobante.Text = "00000000" Then
                            ErrorProvider1.SetError(txtNroComprobante, "Indique un número de comprobante válido") : Exit Sub
                        Else
                            ErrorProvider1.SetError(txtNroComprobante, Nothing)
                        End If
                    End If
                    .pto_vta_id = cbxPtoVta.SelectedValue
                End If

                .observacion = txtObservacion.Text

                ' On renewal the new contract starts at the picker date, and its legend quotes
                ' that date. The replaced contract (vContratoRenovado) is wrapped in its own
                ' ClsContrato, given today's session date as fecha_baja and persisted before the
                ' new contract.
                If Renovar Then
                    .fecha_inicio = dtpFechaInicio.Value
                    .vAdicLeyendaContratoRenovado = String.Format("El presente contrato reemplaza y anula cualquier otro hecho con anterioridad a la fecha {0}", Format(.fecha_inicio, "dd/MM/yyyy"))
                    Dim Cls2 As New ClsContrato
                    Cls2.Contrato = Cls.Contrato.vContratoRenovado
                    Cls2.Contrato.fecha_baja = ClsVariablesSesion.Instancia.FechaHoy
                    Cls2.PersistirContrato(True, False)
                End If

                .conciliado = chkConciliado.Checked
                .cliente_id = CType(Cls.Cliente, entidad).id
                .forma_de_pago_id = cbxFormaPago.SelectedValue
                .fecha_a_pagar = Convert.ToInt32(nudDiaCobro.Value)

                ' 1900-01-01 marks an unset date, so the picker value is used only when no start
                ' date was assigned earlier.
                If .fecha_inicio = CDate("1900-01-01 00:00:00") Then .fecha_inicio = dtpFechaInicio.Value

                ' The same 1900-01-01 marker is stored as fecha_baja when the contract has no end
                ' date.
                If chkFechaFin.Checked Then .fecha_baja = dtpFechaFin.Value Else .fecha_baja = CDate("1900-01-01 00:00:00")

                .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id

                ' On a successful save, DialogResult OK and Tag hand the saved contract back to
                ' the caller, and the contract is printed with its point of sale's additional
                ' voucher.
                If Cls.PersistirContrato(False, soloImportes) Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    MessageBox.Show("El Contrato se ha guardado con éxito", "Confirmación", MessageBoxButtons.OK)
                    Me.Tag = Cls.Contrato
                    Me.Close()
                    Cls.ImprimirContrato(Cls.Contrato.Pto_Vta.vComprobanteContratoAdic)
                End If
            End With
        End If
    End Sub
    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub cbxTipoPago_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipoPago.SelectedIndexChanged
        ' With Option Compare Text, "eventual" in any casing also disables the day list.
        If cbxTipoPago.Text = "EVENTUAL" Then
            clbDias.Enabled = False
        Else
            clbDias.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Behind a permission check, the item toggles: a row that already has a promotion line loses
    ''' it, and any other row gets one chosen.
    ''' </summary>
    Private Sub BonificacionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BonificacionToolStripMenuItem.Click
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "AGREGAR BONIFICACION SERVICIO CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
            With CType(dgvServicios.CurrentRow.DataBoundItem, contrato_servicio)
                If .promocion_linea_id > 0 Then
                    QuitarPromo()
                Else
                    BuscarPromo()
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Clears the amount, the id and the navigation object together so the row no longer counts as
    ''' promoted, then refreshes the grid.
    ''' </summary>
    Private Sub QuitarPromo()
        With CType(dgvServicios.CurrentRow.DataBoundItem, contrato_servicio)
            .bonificacion = 0
            .promocion_linea_id = 0
            .Promocion_linea = Nothing
        End With
        bgsServicios.ResetBindings(False)
    End Sub
    Private Sub BuscarPromo()
        Dim Frm As Form
        With CType(dgvServicios.CurrentRow.DataBoundItem, contrato_servicio)
            ' The promotion dialog receives the client's entity and the line amount; the chosen
            ' promocion_linea comes back in the dialog's Tag.
            Frm = loadForm(New DlgPromocion(Cls.Contrato.Cliente.Entidad, .importe, ClsVariablesSesion.Instancia, ""), True)
            Frm.MdiParent = Nothing
            If Frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                .Promocion_linea = New promocion_linea
                .Promocion_linea = CType(Frm.Tag, promocion_linea)
                .promocion_linea_id = .Promocion_linea.id
                ' A percentage discount is applied to the line amount, for example 1500 at 10
                ' gives 150.00, rounded to two decimals. An amount discount is copied as is. Any
                ' other tipo leaves bonificacion unchanged.
                If .Promocion_linea.tipo = "PORCENTAJE" Then
                    .bonificacion = (.importe * .Promocion_linea.descuento) / 100
                    .bonificacion = Math.Round(.bonificacion, 2)
                ElseIf .Promocion_linea.tipo = "IMPORTE" Then
                    .bonificacion = .Promocion_linea.descuento
                End If
                bgsServicios.ResetBindings(False)
            End If
        End With

    End Sub

    Private Sub ModificarDescripcionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ModificarDescripcionToolStripMenuItem.Click
        ' Editing is allowed only with exactly one selected row.
        If dgvServicios.SelectedRows.Count <> 1 Then Exit Sub
        With CType(dgvServicios.CurrentRow.DataBoundItem, contrato_servicio)
            ' The input dialog is prefilled with the service's name (vServicio), and the new text
            ' is read from its Tag.
            Dim Frm As Form = loadForm(New FrmIngresar("Ingrese la nueva descripción:", "Descripción", .vServicio, "S"c, 0D, True, True), True)
            If Frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                .descripcion = Frm.Tag
                bgsServicios.ResetBindings(False)
            End If
        End With
    End Sub


#Region "Selecciona Texto"

    Private Sub txtNroComprobante_Enter(sender As Object, e As EventArgs) Handles txtNroComprobante.Enter
        txtNroComprobante.SelectAll()
    End Sub

    Private Sub txtNroComprobante_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNroComprobante.KeyPress
        If Char.IsLetter(e.KeyChar) Or IsNumeric(e.KeyChar) Then
            e.KeyChar = e.KeyChar
        End If
    End Sub

    ''' <summary>
    ''' Re-pads on leaving the box, so "7" shows as "00000007" before saving.
    ''' </summary>
    Private Sub txtNroComprobante_Leave(sender As Object, e As EventArgs) Handles txtNroComprobante.Leave
        txtNroComprobante.Text = CerosAIzq(txtNroComprobante.Text, 8, "0", True)
    End Sub

    Private Sub btnModificarImporte_Click(sender As Object, e As EventArgs) Handles btnModificarImporte.Click
        ' Requires the price-change permission; the decimal-type input dialog starts with the
        ' current importe and its Tag is converted with CDec.
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR PRECIO EN CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
            With CType(dgvServicios.CurrentRow.DataBoundItem, contrato_servicio)
                Dim Frm As New FrmIngresar(String.Format("Indique el Importe para: {0}", CType(.descripcion, Object)), "Importe", CType(.importe, String), "D"c, 0D, True, False)
                ClsEstilo.AplicarEstilo(Frm, ClsVariablesSesion.Instancia)
                If Frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim precio As Object = Frm.Tag
                    .importe = CDec(precio)
                    bgsServicios.ResetBindings(False)
                End If
            End With
        End If
    End Sub

#End Region

#Region "Menu Entidades"

    ''' <summary>
    ''' With no selected row every item is disabled. Otherwise all are enabled except removal, which
    ''' stays disabled when the current row's entity is the contract client's own entity.
    ''' </summary>
    Private Sub cmsEntidades_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsEntidades.Opening
        If dgvEntidad.SelectedRows.Count = 0 Then
            For Each mnu As ToolStripItem In cmsEntidades.Items
                mnu.Enabled = False
            Next
        Else
            For Each mnu As ToolStripItem In cmsEntidades.Items
                mnu.Enabled = True
            Next
            If CType(dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).Entidad.id = Cls.Contrato.Cliente.entidad_id Then btnQuitarEntidad.Enabled = False
        End If

    End Sub

#End Region

#Region "Fecha Inicio"
    Private Sub btnModificarFechaInicio_Click(sender As Object, e As EventArgs) Handles btnModificarFechaInicio.Click
        ' The start date picker becomes editable only for users with this permission.
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR FECHA INICIO CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then dtpFechaInicio.Enabled = True
    End Sub

#End Region

    Private Sub cmsServicios_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsServicios.Opening
        ' The bonus item's caption follows the current row: "Quitar Bonificación" when a promotion
        ' line is set.
        If dgvServicios.SelectedRows.Count > 0 Then
            For Each mnu As ToolStripItem In cmsServicios.Items
                mnu.Enabled = True
            Next
            With CType(dgvServicios.CurrentRow.DataBoundItem, contrato_servicio)
                If .promocion_linea_id > 0 Then
                    BonificacionToolStripMenuItem.Text = "Quitar Bonificación"
                Else
                    BonificacionToolStripMenuItem.Text = "Bonificación"
                End If
                ' In amounts-only mode every item is disabled again except the amount change.
                If soloImportes Then
                    For Each mnu As ToolStripItem In cmsServicios.Items
                        mnu.Enabled = False
                    Next
                    btnModificarImporte.Enabled = True
                End If
            End With
        Else
            For Each mnu As ToolStripItem In cmsServicios.Items
                mnu.Enabled = False
            Next
        End If
    End Sub

End Class
