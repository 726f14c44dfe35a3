' Loads and edits a customer's contract in a Windows Forms screen: filling the lookup combos,
' binding the service, product, delivery and entity grids to the lists of Cls.Contrato, and
' keeping those lists in step with the grids. The form's Load runs refrescarCombo and then
' cargarContrato, optionally turns the loaded contract into an unsaved renewal, and then sets the
' start date and the locks that depend on the resulting id. Child rows carry an EstadoFila flag
' ("N", "U", "D"), and the grids show only rows not flagged "D". The validation helpers call the
' Validating handlers directly so that a save can check every section at once. Option Compare Text
' makes every = and <> string test below case-insensitive, including the EstadoFila checks and the
' point-of-sale lookup.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modPermisos
Imports modEstilos
Imports System.ComponentModel
Imports System.Linq

Partial Public Class FrmContratoServicio
    Inherits System.Windows.Forms.Form

    Private Sub FrmContratoServicio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        lblCliente.Text = Cls.Cliente.AyN
        BonificacionToolStripMenuItem.Image = My.Resources.Resources.lock
        ModificarDescripcionToolStripMenuItem.Image = My.Resources.Resources.lock
        dgvServicios.AutoGenerateColumns = False
        dgvContratoEntrega.AutoGenerateColumns = False
        dgvProductos.AutoGenerateColumns = False
        dgvEntidad.AutoGenerateColumns = False
        dgvServicios.DataSource = bgsServicios
        dgvProductos.DataSource = bgsProductos
        Dim autHasTransAut As String
        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vNro"
            Dim lstpto As New List(Of pto_vta)
            ' Offers only the branch's points of sale whose extra data links them to contract
            ' vouchers, in their configured order. When none qualify, the whole voucher-number
            ' panel is hidden.
            lstpto = ClsEnumerados.Instancia.lstPtoVtaSucursal.OrderBy(Function(pt) pt.orden).Where(Function(pt) pt.hasAdicional(
                                                                                                                       "COMPROBANTE",
                                                                                                                        "CONTRATO")).ToList

                .DataSource = lstpto

            If lstpto.Count = 0 Then
                pnlNroComprobante.Visible = False
            End If

            ' A single remaining point of sale is locked in place because there is nothing else to
            ' choose.
            If .DataSource.Count = 1 Then
                .Enabled = False
            End If
        End With

        With cbxIva
            .ValueMember = "id"
            .DisplayMember = ""
            .DataSource = ClsEnumerados.Instancia.lst_iva()
        End With

        With cbxTipoServicio
            .ValueMember = "id"
            .DisplayMember = "descripcion"
            .DataSource = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.aplicable.ToUpper.Contains("CLIENTE") And x.tipo.ToUpper.Contains(
                                                                          "CONTRATO")).ToList
        End With
        With cbxFormaPago
            .ValueMember = "id"
            .DisplayMember = "nombre"
            ' Payment methods must be enabled for the session's branch, apply to customers and be
            ' linked to contracts, sorted by their order field.
            .DataSource =
                ClsEnumerados.Instancia.Formas_Pago.Where(
                    Function(f) f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id =
                                                                             ClsVariablesSesion.Instancia.Sucursal.id) AndAlso
                                f.aplicable.ToLower.Contains("cliente") AndAlso f.hasAdicional("comprobante", "CONTRATO")).OrderBy(
                    Function(f) f.orden).ToList
        End With
        With cbxMoneda
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsEnumerados.Instancia.lst_Moneda
        End With
        cbxTipoPago.DataSource = ClsEnumerados.Instancia.lst_tipo_pago
        ' The billing day comes from a parameter that defaults to "1". A stored value of 0 means
        ' "today's day", so a value of 0 read on the 17th gives a billing day of 17.
        autHasTransAut = parametro.GetValor("DIA COBRO CONTRATO", "1",
                                                     "Día del mes que debe abonarse la cuota del contrato.")
        If CInt(autHasTransAut) = 0 Then
            autHasTransAut = ClsVariablesSesion.Instancia.FechaHoy.Day
        End If
        nudDiaCobro.Value = CInt(autHasTransAut)
        cbxTipoRelacion.DataSource = ClsEnumerados.Instancia.lst_Relacion
        refrescarCombo()

        ' cargarContrato can remove tabs, so it must run before the empty-tab check further down
        ' that collapses the lower panel.
        cargarContrato()

        ' Renewal keeps the first contract of a renewal chain as contrato_original_id and the
        ' current one as contrato_renovado_id. For example, renewing contract 50 whose original is
        ' 30 stores 30 and 50, while renewing 30 (original 0) stores 30 and 30. Zeroing the ids
        ' and marking every row "N" makes the whole contract save as new records.
        If Renovar Then
            Cls.Contrato.setAdicional("contrato_original_id",
                                      If(
                                          Cls.Contrato.vAdicContratoOriginalId <> 0, Cls.Contrato.vAdicContratoOriginalId, Cls.Contrato.id
                                      ))
            Cls.Contrato.setAdicional("contrato_renovado_id", Cls.Contrato.id)
            Cls.Contrato.id = 0
            Cls.Contrato.EstadoFila = "N"

            For Each contratoEntidad In Cls.Contrato.lstContratoEntidad
                contratoEntidad.EstadoFila = "N"
                contratoEntidad.id = 0
            Next

            For Each contratoProductoStk In Cls.Contrato.lstContratoProductoStk
                contratoProductoStk.EstadoFila = "N"
                contratoProductoStk.id = 0
            Next

            For Each contratoEntrega In Cls.Contrato.lstContratoEntrega
                contratoEntrega.EstadoFila = "N"
                contratoEntrega.id = 0
            Next

            For Each contratoServicio In Cls.Contrato.lstContratoServicio
                contratoServicio.EstadoFila = "N"
                contratoServicio.id = 0
            Next

        End If

        ' A renewed contract also has id 0 at this point, so it takes today as its start date and
        ' cannot start earlier. An existing contract keeps its stored start date and stays locked.
        If Cls.Contrato.id = 0 Then
            dtpFechaInicio.Value = ClsVariablesSesion.Instancia.FechaHoy
            dtpFechaInicio.MinDate = ClsVariablesSesion.Instancia.FechaHoy
        Else
            dtpFechaInicio.Value = Cls.Contrato.fecha_inicio
            dtpFechaInicio.Enabled = False
            btnModificarFechaInicio.Enabled = False
        End If

        If tbcContrato.TabPages.Count = 0 Then
            spcTodo.Panel2Collapsed = True
        End If

        If Not ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR FECHA INICIO CONTRATO") Then
            dtpFechaInicio.Enabled = False
        End If

        If Me.soloImportes Then
            Me.soloHabilitarModificacionImportes()
        End If

        lblDiasCarenciaServ.Visible = cfg_Configuracion.Param_CONTRATOS_DE_ENTIDADES
        nudDiasCarenciaServ.Visible = lblDiasCarenciaServ.Visible

        ' With at most one currency there is nothing to pick, so the currency combo is hidden and
        ' the amount box is resized.
        If ClsEnumerados.Instancia.lst_Moneda.Count <= 1 Then
            cbxMoneda.Visible = False
            txtImporteServ.Size = New Size(90, 20)
        End If
    End Sub

    ''' <summary>
    ''' Fills the form from Cls.Contrato for a saved contract, or proposes the next voucher number
    ''' for a new one. It then removes the product, entity and delivery tabs according to parameters
    ''' and configuration.
    ''' </summary>
    Public Sub cargarContrato()
        If Cls.Contrato.id > 0 Then
            With Cls.Contrato
                bgsServicios.DataSource =
                    .lstContratoServicio.Where(Function(cs) cs.EstadoFila <> "D").ToList
                bgsProductos.DataSource = .lstContratoProductoStk.FindAll(Function(x) x.EstadoFila <> "D")
                txtObservacion.Text = .observacion
                chkConciliado.Checked = .conciliado
                ' The end date defaults to one year from today and is only replaced when the
                ' contract has a real end date.
                dtpFechaFin.Value = ClsMain.FechaHoy.AddYears(1)

                ' 01/01/1900 is used as the "no end date" value, which leaves the end-date
                ' checkbox unticked.
                If .fecha_baja = #01/01/1900# Then
                    chkFechaFin.Checked = False
                Else
                    chkFechaFin.Checked = True
                    dtpFechaFin.Value = .fecha_baja
                End If
                dgvContratoEntrega.DataSource = .lstContratoEntrega.FindAll(Function(x) x.EstadoFila <> "D")
                If .forma_de_pago_id > 0 Then
                    cbxFormaPago.SelectedValue = .forma_de_pago_id
                    ' The stored payment day is applied only if it is not below the spinner's
                    ' minimum, so that the Value setter does not receive an out-of-range number.
                    If .fecha_a_pagar >= nudDiaCobro.Minimum Then
                        nudDiaCobro.Value = .fecha_a_pagar
                    End If
                End If
                dgvEntidad.DataSource = .lstContratoEntidad.FindAll(Function(x) x.EstadoFila <> "D")

                ' The stored number is split at its first "-" into point of sale and sequence. For
                ' example, "0003-152" gives "0003" and "152", and the sequence is shown through
                ' CerosAIzq with width 8. A number without "-" leaves the voucher fields as they
                ' are.
                Dim nro As String = .numero

                Dim nroPos As Integer = nro.IndexOf("-")

                If nroPos > -1 Then
                    Dim pto As String = nro.Substring(0, nroPos)
                    Dim nroControl As String = nro.Substring(nroPos + 1)

                    txtNroComprobante.Text = FuncUtiles.CerosAIzq(nroControl, 8)

                    ' If the point-of-sale prefix matches a listed vNro, that entry is selected
                    ' and locked. Otherwise the combo stays editable so the user can choose one.
                    Dim ptos = From ptovta As pto_vta In cbxPtoVta.Items Where ptovta.vNro = pto

                    If ptos IsNot Nothing AndAlso ptos.Any Then
                        cbxPtoVta.SelectedValue = ptos.First.id
                        cbxPtoVta.Enabled = False
                    Else
                        cbxPtoVta.Enabled = True
                    End If

                    txtNroComprobante.Enabled = False
                End If
            End With

        Else
            ' A new contract gets the next number for the session's branch and the selected point
            ' of sale. This happens when the panel is visible and the number is blank, or when the
            ' number is all zeros.
            If (pnlNroComprobante.Visible AndAlso txtNroComprobante.Text = "") OrElse txtNroComprobante.Text = "00000000" Then

                Dim ultimoNro = Cls.Contrato.ReturnLastNro(ClsVariablesSesion.Instancia.Sucursal.id, CType(cbxPtoVta.SelectedItem, pto_vta).id)

                txtNroComprobante.Text = FuncUtiles.CerosAIzq(ultimoNro, 8)

            End If

            chkConciliado.Checked = cfg_Configuracion.Param_CONTRATO_CONCILIADO_DEFECTO
        End If

        ' Each feature parameter defaults to "0", which means disabled, and a disabled feature has
        ' its tab removed from the tab control.
        Dim SeUsanProductos As Boolean = parametro.GetValor("CONTRATOS DE PRODUCTOS", "0",
                                                     "Si se permite cargar productos en un contrato o no.")

        If Not SeUsanProductos Then
            tbcContrato.TabPages.Remove(tabProducto)
        End If

        If Not cfg_Configuracion.Param_CONTRATOS_DE_ENTIDADES Then
            tbcContrato.TabPages.Remove(tabEntidad)
        Else
            PrecargarTitularEnEntidad()
        End If

        Dim SeUsanEntregas As Boolean = parametro.GetValor("USA ENTREGA EN CONTRATO", "0",
                                                     "Si usa entrega en un contrato o no.")

        If Not SeUsanEntregas Then
            tbcContrato.TabPages.Remove(tabEntrega)
        Else

            Dim EsObligatoriaEntrega As Boolean = parametro.GetValor("ENTREGA DE CONTRATO OBLIGATORIA", "0",
                                                     "Si es obligatorio cargar la modalidad de entrega para un contrato, o no.")

            ' The flag is stored on the form. When delivery is optional, the grid's Validating
            ' handler is detached so that an empty delivery grid does not hold focus.
            Me.EntregaObligatoria = EsObligatoriaEntrega

            If Not EsObligatoriaEntrega Then
                RemoveHandler dgvContratoEntrega.Validating, AddressOf dgvContratoEntrega_Validating

            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the branch-address list shown in cbxClienteSuc. A "Retira en el local" pickup entry
    ''' is placed first, followed by the customer's own branches.
    ''' </summary>
    Public Sub refrescarCombo()
        cbxClienteSuc.DataSource = Nothing
        Cls.Cliente.lst_Cliente_sucursal = Nothing
        Cls.ClienteSucursal = Nothing

        Cls.lstClienteSucursal = Nothing
        Cls.ClienteSucursal.direccion = "Retira en el local"
        Cls.lstClienteSucursal.Add(Cls.ClienteSucursal.Clone)

        Cls.lstClienteSucursal.AddRange(Cls.Cliente.lst_Cliente_sucursal)

        With cbxClienteSuc
            .ValueMember = "id"
            .DisplayMember = "v_NombreDireccion"
            .DataSource = Cls.lstClienteSucursal
        End With

        ' Because the pickup entry occupies index 0, the index equal to the branch count selects
        ' the last branch. With 2 branches the list has 3 entries and index 2 is chosen. With no
        ' branches, the pickup entry stays selected.
        If Cls.Cliente.lst_Cliente_sucursal.Count > 0 Then
            cbxClienteSuc.SelectedIndex = Cls.Cliente.lst_Cliente_sucursal.Count
        End If

    End Sub

    ''' <summary>
    ''' Deshabilita los controles cuando solo pueden modificarse los importes.
    ''' </summary>
    Private Sub soloHabilitarModificacionImportes()
        Me.pnlNroComprobante.Enabled = False
        Me.Panel1.Enabled = False
        Me.tbcContrato.Enabled = False
        Me.cbxFormaPago.Enabled = False
        Me.nudDiaCobro.Enabled = False
        Me.chkConciliado.Enabled = False
        Me.chkFechaFin.Enabled = False
        Me.dtpFechaFin.Enabled = False
        Me.txtObservacion.Enabled = False
        Me.dtpFechaInicio.Enabled = False
        Me.btnModificarFechaInicio.Enabled = False
        ' Records the current service prices before anything is edited, so they remain available
        ' while only amounts can change.
        Me.resguardarPreciosAnteriores()
    End Sub

    Private Sub chkFechaFin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFechaFin.CheckedChanged
        dtpFechaFin.Enabled = chkFechaFin.Checked
    End Sub

    Private Sub txtImporte_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtImporteServ.KeyPress, txtImporteEntr.KeyPress
        ' Each typed character is replaced by whatever contDecimal returns. Both amount boxes
        ' share this handler.
        e.KeyChar = FuncUtiles.contDecimal(sender, e.KeyChar, False)
    End Sub

    Private Sub Total()
        lblTotal.Text = String.Format("Total: {0:c}", Cls.Contrato.vTotalImporteContrato)
    End Sub

    ''' <summary>
    ''' The three Validating handlers are called with fresh arguments. Or, unlike OrElse, does not
    ''' short-circuit, so every handler runs and sets its error icon even when an earlier section
    ''' has already failed.
    ''' </summary>
    Private Function ValidarContrato() As Boolean
        Dim ea1 As New CancelEventArgs     'Simula el evento Validating para los Servicios
        Dim ea2 As New CancelEventArgs     'Simula el evento Validating para la Entrega
        Dim ea3 As New CancelEventArgs     'Simula el evento Validating para la Entidad
        dgvServicios_Validating(dgvServicios, ea1)
        dgvContratoEntrega_Validating(dgvContratoEntrega, ea2)
        dgvEntidad_Validating(dgvEntidad, ea3)
        Return Not (ea1.Cancel Or ea2.Cancel Or ea3.Cancel) 'No hay errores, graba el contrato
    End Function

    Private Sub cbxTipoServicio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipoServicio.SelectedIndexChanged
        If cbxTipoServicio.SelectedItem IsNot Nothing Then
            ' The selected service becomes Cls.Servicio, which btnAgregarServicio_Click later uses
            ' to find a matching line. The price is editable when the service has no set price or
            ' when the user holds the price-change permission.
            Cls.Servicio = CType(cbxTipoServicio.SelectedItem, servicio)
            txtImporteServ.Text = Cls.Servicio.importe
            If Cls.Servicio.importe = 0 OrElse ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR PRECIO EN CONTRATO") Then
                txtImporteServ.Enabled = True
            Else
                txtImporteServ.Enabled = False
            End If
            nudDiasCarenciaServ.Value = Cls.Servicio.vDiasCarenciaAdic
        End If
    End Sub

    ''' <summary>
    ''' Outside update mode, an existing line with the same service id and description is merged,
    ''' otherwise a new line is appended. In update mode ("U") the selected line is overwritten with
    ''' the entered values.
    ''' </summary>
    Private Sub btnAgregarServicio_Click(sender As Object, e As EventArgs) Handles btnAgregarServicio.Click
        If cbxTipoServicio.SelectedItem IsNot Nothing Then
            If Cls.ContratoServicio.EstadoFila <> "U" Then
                Cls.ContratoServicio = Cls.Contrato.lstContratoServicio.Find(Function(x) x.servicio_id = Cls.Servicio.id And x.descripcion =
                                                                                         Cls.Servicio.descripcion)
                With Cls.ContratoServicio
                    .importe = CDec(txtImporteServ.Text)
                    .iva = CDec(cbxIva.Text)
                    .moneda_id = cbxMoneda.SelectedValue
                    If Cls.ContratoServicio.descripcion.Length > 0 Then
                        .descripcion = Cls.ContratoServicio.descripcion
                    Else
                        .descripcion = Cls.Servicio.descripcion
                    End If

                    ' A found line that had been deleted ("D") is revived with the entered
                    ' quantity. A live line accumulates instead, so an existing quantity of 2 plus
                    ' an entered 3 gives 5.
                    If .servicio_id <> 0 Then
                        If .EstadoFila = "D" Then
                            .EstadoFila = "N"
                            .cantidad = nudCant.Value
                        Else
                            .cantidad += nudCant.Value
                        End If
                    Else
                        .Servicio = CType(cbxTipoServicio.SelectedItem, servicio)
                        .servicio_id = cbxTipoServicio.SelectedValue
                        .cantidad = nudCant.Value
                        .EstadoFila = "N"
                        Cls.Contrato.lstContratoServicio.Add(Cls.ContratoServicio)
                    End If
                    .dias_carencia = nudDiasCarenciaServ.Value
                End With
            Else 'Estado Update
                With Cls.ContratoServicio
                    .importe = CDec(txtImporteServ.Text)
                    .Servicio.importe = CDec(txtImporteServ.Text)
                    .iva = CDec(cbxIva.Text)
                    .cantidad = nudCant.Value
                    .servicio_id = cbxTipoServicio.SelectedValue
                    .dias_carencia = nudDiasCarenciaServ.Value

                End With
            End If

            ' This final state overrides the "N" set above, so a revived line that already has id
            ' 12 ends as "U", and only lines never saved stay "N".
            Cls.ContratoServicio.EstadoFila = If(Cls.ContratoServicio.id = 0, "N", "U")
            nudCant.Value = 1
            txtImporteServ.Text = Cls.Servicio.importe
        End If
        ' Revalidation clears or sets the "at least one service" error right away. The grid is
        ' then rebound to a freshly filtered copy, because the binding source does not track the
        ' underlying list.
        dgvServicios_Validating(dgvServicios, New CancelEventArgs)
        bgsServicios.DataSource =
            Cls.Contrato.lstContratoServicio.FindAll(Function(x) x.EstadoFila <> "D").ToList

        bgsServicios.ResetBindings(False)
    End Sub

    Private Sub dgvServicios_SelectionChanged(sender As Object, e As EventArgs) Handles dgvServicios.SelectionChanged

        ' Position is -1 when the grid is empty. In that case no current line is kept, which
        ' leaves the other handlers nothing to edit.
        If bgsServicios.Position > -1 Then
            Cls.ContratoServicio = CType(bgsServicios.Item(bgsServicios.Position), contrato_servicio)
        Else
            Cls.ContratoServicio = Nothing
        End If
    End Sub

    Private Sub btnQuitarServicio_Click(sender As Object, e As EventArgs) Handles btnQuitarServicio.Click
        If bgsServicios.Position > -1 Then
            ' A line that was never saved is simply dropped from the list, while a saved line is
            ' flagged "D" so that the deletion can be persisted. Either way, the line disappears
            ' from the rebound grid.
            If Cls.ContratoServicio.EstadoFila = "N" Then
                Cls.Contrato.lstContratoServicio.Remove(Cls.ContratoServicio)
            Else
                Cls.ContratoServicio.EstadoFila = "D"
            End If
            bgsServicios.DataSource =
                Cls.Contrato.lstContratoServicio.FindAll(Function(x) x.EstadoFila <> "D").ToList

            bgsServicios.ResetBindings(False)
        End If
    End Sub

    ''' <summary>
    ''' At least one service that is not flagged "D" is required. The error is shown next to the add
    ''' button, and cancelling keeps focus in the grid.
    ''' </summary>
    Private Sub dgvServicios_Validating(sender As Object, e As CancelEventArgs) Handles dgvServicios.Validating
        If Cls.Contrato.lstContratoServicio.FindAll(Function(
                                                        x) x.EstadoFila <> "D").Count = 0 Then
            ErrorProvider1.SetError(btnAgregarServicio, "Agregue al menos un servicio")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(btnAgregarServicio, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The total label is recalculated after every rebinding, so adding or removing a line updates
    ''' it automatically.
    ''' </summary>
    Private Sub dgvServicios_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles _
        dgvServicios.DataBindingComplete
        Total()
    End Sub

    ''' <summary>
    ''' Each service line keeps its current amount in vPrecioAntAux, which preserves the previous
    ''' prices before edits in amounts-only mode.
    ''' </summary>
    Private Sub resguardarPreciosAnteriores()
        With Cls.Contrato
            For Each contratoServicio In .lstContratoServicio
                contratoServicio.vPrecioAntAux = contratoServicio.importe
            Next
        End With
    End Sub

    Private Sub dgvContratoEntrega_SelectionChanged(sender As Object, e As EventArgs) Handles dgvContratoEntrega.SelectionChanged
        If dgvContratoEntrega.CurrentRow IsNot Nothing Then
            ' The delivery row being edited is tracked through the row's bound object rather than
            ' a binding-source position.
            Cls.ContratoEntrega = CType(dgvContratoEntrega.CurrentRow.DataBoundItem, contrato_entrega)
        Else
            Cls.ContratoEntrega = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Checks the pickup branch, payment type and days together in the same way as ValidarContrato,
    ''' and Or again lets all three handlers run.
    ''' </summary>
    Private Function ValidarEntrega() As Boolean
        Dim ea1 As New CancelEventArgs     'Simula el evento Validating para el cliente
        Dim ea2 As New CancelEventArgs     'Simula el evento Validating para el tipo de pago
        Dim ea3 As New CancelEventArgs     'Simula el evento Validating para los días
        cbxClienteSuc_Validating(cbxClienteSuc, ea1)
        cbxTipoPago_Validating(cbxTipoPago, ea2)
        clbDias_Validating(clbDias, ea3)
        Return Not (ea1.Cancel Or ea2.Cancel Or ea3.Cancel)
    End Function
End Class
