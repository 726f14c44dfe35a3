' Handles the delivery, product and related-entity sections of the service contract form. Each
' section edits a child list of Me.Cls.Contrato in place and marks rows with EstadoFila: "N" for
' new, "U" for modified and "D" for deleted. After every change the grid or binding source is
' rebound to a FindAll copy that leaves out "D" rows, so deleted rows stay in the list but are no
' longer shown. Option Compare Text makes the = and <> string tests in this file case-insensitive,
' but String.Contains is not affected by it.
Option Compare Text

Imports System.ComponentModel
Imports modReportes
Imports modEntities
Imports modEntidad
Imports modStock
Imports modFunciones
Imports modPermisos
Imports modTesoreria

Partial Public Class FrmContratoServicio
    Inherits System.Windows.Forms.Form


#Region "Entrega"


    ''' <summary>
    ''' When EntregaObligatoria is set, focus cannot leave the delivery grid until at least one row
    ''' not marked "D" exists. The error is shown on the add button because that is the control the
    ''' user has to click.
    ''' </summary>
    Private Sub dgvContratoEntrega_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles dgvContratoEntrega.Validating
        Dim bool As Boolean
        If Me.EntregaObligatoria Then
            bool = Me.Cls.Contrato.lstContratoEntrega.FindAll(Function(x) x.EstadoFila <> "D").Count = 0
        Else
            bool = False
        End If
        If bool Then
            Me.ErrorProvider1.SetError(Me.btnAgregarEntrega, "Agregue al menos una modalidad de entrega")
            e.Cancel = True
        Else
            Me.ErrorProvider1.SetError(Me.btnAgregarEntrega, Nothing)
        End If
    End Sub

    Private Sub btnAgregarEntrega_Click(sender As System.Object, e As System.EventArgs) Handles btnAgregarEntrega.Click
        If ValidarEntrega() Then
            Me.Cls.ContratoEntrega() = Nothing

            ' The With block fills the instance that ContratoEntrega returns after the reset, and
            ' that same object is then appended to the contract list.
            With Me.Cls.ContratoEntrega

                .cliente_sucursal_id = Me.cbxClienteSuc.SelectedValue
                .horario = Me.dtpHorario.Value
                .tipo_pago = Me.cbxTipoPago.Text
                .importe = Me.txtImporteEntr.Text

                ' Joins the checked days with commas and no spaces. For example, checking "Lunes"
                ' and then "Jueves" gives "Lunes,Jueves", and checking nothing gives an empty
                ' string.
                Dim modalidad As String = ""
                Dim primero As Boolean = True
                For Each dia In Me.clbDias.CheckedItems
                    If primero Then
                        modalidad = dia
                        primero = False
                    Else
                        modalidad = modalidad & "," & dia
                    End If
                Next

                .modalidad = modalidad
            End With

            Me.Cls.Contrato.lstContratoEntrega.Add(Me.Cls.ContratoEntrega)

            ' This assignment raises DataBindingComplete, which recomputes the total and removes
            ' the days now in use from clbDias.
            Me.dgvContratoEntrega.DataSource = Me.Cls.Contrato.lstContratoEntrega.FindAll(Function(x) x.EstadoFila <> "D")

        End If
    End Sub

    Private Sub cmsContratoEntrega_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles cmsContratoEntrega.Opening
        If Me.dgvContratoEntrega.CurrentRow Is Nothing Then
            e.Cancel = True
        End If
    End Sub

    Private Sub btnQuitarEntrega_Click(sender As System.Object, e As System.EventArgs) Handles btnQuitarEntrega.Click
        ' A row still marked "N" is taken out of the list. Any other row stays in the list marked
        ' "D" and disappears from the grid through the filter.
        If Me.Cls.ContratoEntrega.EstadoFila = "N" Then
            Me.Cls.Contrato.lstContratoEntrega.Remove(Me.Cls.ContratoEntrega)
        Else
            Me.Cls.ContratoEntrega.EstadoFila = "D"
        End If
        Me.dgvContratoEntrega.DataSource = Me.Cls.Contrato.lstContratoEntrega.FindAll(Function(x) x.EstadoFila <> "D")
    End Sub

    Private Sub RefrescarModalidad()
        ' Rebuilds the list from scratch, so any checks the user had made are lost each time the
        ' grid rebinds.
        Me.clbDias.Items.Clear()
        For Each dia In ClsEnumerados.Instancia.lstDiasSemana
            ' A day is offered only if no delivery row's modalidad string already contains it.
            ' Rows marked "D" are not checked.
            If Not Me.Cls.Contrato.lstContratoEntrega.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.modalidad.Contains(dia)) Then
                Me.clbDias.Items.Add(dia)
            End If
        Next
    End Sub

    Private Sub btnAgregarClienteSuc_Click(sender As System.Object, e As System.EventArgs) Handles btnAgregarClienteSuc.Click
        Dim loc As New localidad
        ' The new branch dialog starts from the session branch's localidad and from the client's
        ' domicilio. When the client has no domicilio, the fixed text below is used instead.
        loc = ClsVariablesSesion.Instancia.Sucursal.Localidad

        Dim domicilio As String = Me.Cls.Cliente.domicilio
        If domicilio = "" Then
            domicilio = "Calle Ejemplo 100"
        End If

        Dim frm As New FrmClienteSucursalNuevo(ClsVariablesSesion.Instancia, loc, domicilio, "")
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

            ' The dialog returns the new cliente_sucursal in its Tag. The record is linked to the
            ' client's entity id and persisted before it is added to the client's in-memory list
            ' and the combo is refreshed.
            Dim _cliSuc As cliente_sucursal = frm.Tag

            Me.Cls.ClienteSucursal = frm.Tag
            Me.Cls.ClienteSucursal.cliente_id = Me.Cls.Cliente.entidad_id
            Me.Cls.PersistirClienteSucursal()

            Me.Cls.Cliente.lst_Cliente_sucursal.Add(Me.Cls.ClienteSucursal)

            refrescarCombo()

            _cliSuc = Nothing

        End If

    End Sub

    Private Sub btnModificarClienteSuc_Click(sender As System.Object, e As System.EventArgs) Handles btnModificarClienteSuc.Click
        If Me.cbxClienteSuc.SelectedItem IsNot Nothing Then

            ' The dialog is given the currently selected ClienteSucursal, and that same object is
            ' persisted afterwards with the client's entity id set on it.
            Dim frm As New FrmClienteSucursalNuevo(ClsVariablesSesion.Instancia, Me.Cls.ClienteSucursal)
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then

                Dim _cliSuc As cliente_sucursal = frm.Tag

                Me.Cls.ClienteSucursal.cliente_id = Me.Cls.Cliente.entidad_id
                Me.Cls.PersistirClienteSucursal()
                Me.Cls.Cliente.lst_Cliente_sucursal = Nothing

                refrescarCombo()

                _cliSuc = Nothing

            End If

        End If
    End Sub

    ''' <summary>
    ''' Lets through digits and backspace (ChrW(8)) only. Any other key is replaced by Chr(0), and
    ''' the text box ignores that character.
    ''' </summary>
    Private Sub txtHorario_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not IsNumeric(e.KeyChar) And e.KeyChar <> ChrW(8) Then
            e.KeyChar = Chr(0)
        End If
    End Sub

    Private Sub cbxClienteSuc_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbxClienteSuc.SelectedIndexChanged
        If Me.cbxClienteSuc.SelectedItem IsNot Nothing Then
            Me.Cls.ClienteSucursal = Me.cbxClienteSuc.SelectedItem

            ' Choosing a branch copies its zone's importe into the delivery importe. With no
            ' selection, ClienteSucursal is cleared and the importe falls back to 0.
            Me.txtImporteEntr.Text = Me.Cls.ClienteSucursal.Zona.importe
        Else
            Me.Cls.ClienteSucursal = Nothing
            Me.txtImporteEntr.Text = 0
        End If
    End Sub

    Private Sub cbxClienteSuc_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxClienteSuc.Validating
        If Me.cbxClienteSuc.SelectedItem Is Nothing Then
            Me.ErrorProvider1.SetError(sender, "Indique el domicilio")
            e.Cancel = True
        Else
            Me.ErrorProvider1.SetError(sender, Nothing)
        End If
    End Sub

    Private Sub cbxTipoPago_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxTipoPago.Validating
        If Me.cbxTipoPago.SelectedItem Is Nothing Then
            Me.ErrorProvider1.SetError(sender, "Indique el tipo de pago")
            e.Cancel = True
        Else
            Me.ErrorProvider1.SetError(sender, Nothing)
        End If
    End Sub

    Private Sub clbDias_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles clbDias.Validating
        ' The "EVENTUAL" payment type is the one case where a delivery may be saved without any
        ' checked days. Because Option Compare Text is on, the test ignores case.
        If Me.clbDias.CheckedItems.Count = 0 And Me.cbxTipoPago.Text <> "EVENTUAL" Then
            Me.ErrorProvider1.SetError(sender, "Indique al menos un día")
            e.Cancel = True
        Else
            Me.ErrorProvider1.SetError(sender, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Runs after every DataSource assignment on the delivery grid, including the ones in the add
    ''' and remove handlers. This keeps the total and the list of free days in step with the rows.
    ''' </summary>
    Private Sub dgvContratoEntrega_DataBindingComplete(sender As Object, e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvContratoEntrega.DataBindingComplete
        Total()

        RefrescarModalidad()
    End Sub
#End Region

#Region "Productos"

    Private Sub btnProducto_Click(sender As System.Object, e As System.EventArgs) Handles btnBuscarProd.Click

        ' The list built from the current contract is handed to the search dialog together with
        ' the first branch deposit whose sector tipo is "PRESTAMO". Without such a deposit the
        ' search stops before the dialog opens.
        Dim blackListExterna As List(Of npProductoExistencia) = npProductoExistencia.GetBlackList(Me.Cls.Contrato)

        Dim dep As New deposito
        If ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(d) d.Sector.tipo = "PRESTAMO") Then
            dep = ClsEnumerados.Instancia.lst_DepositoSucursal.Find(Function(d) d.Sector.tipo = "PRESTAMO")
        Else
            MessageBox.Show("No existe Depósito para Alquiler.", "Error", MessageBoxButtons.OK)
            Exit Sub
        End If

        Dim frm As Form = New DlgProductoExistencias(blackListExterna, False, "", True, dep, False, True, False, False, False, 0D, Nothing, False, False, Nothing, 0, False, False, "", False)
        frm.MdiParent = Nothing
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim lstPrExTmp As List(Of npProductoExistencia) = frm.Tag

            ' When the selection adds up to exactly one unit, it is held in lblDescripcionProd.Tag
            ' so that btnAgregarProd can add it with an observation and a code. Any other total is
            ' added straight away with empty observation and code. For example, two items of
            ' cantidad 1 sum to 2 and take that path, and an empty list only rebinds.
            If lstPrExTmp.Sum(Function(x) x.cantidad) = 1 Then
                Me.lblDescripcionProd.Tag = lstPrExTmp.First
                Me.lblDescripcionProd.Text = lstPrExTmp.First.Producto.descripcion
            Else
                For Each prExTmp In lstPrExTmp
                    Me.Cls.AgregarProductoExistencia(prExTmp, "", "")
                Next

                Me.bgsProductos.DataSource = Me.Cls.Contrato.lstContratoProductoStk.FindAll(Function(x) x.EstadoFila <> "D")
                Me.bgsProductos.ResetBindings(False)
                LimpiarProducto()
            End If


        End If
    End Sub

    Private Sub btnAgregarProd_Click(sender As System.Object, e As System.EventArgs) Handles btnAgregarProd.Click
        If Me.lblDescripcionProd.Tag IsNot Nothing Then
            ' Adds the staged item together with the typed observation and code, then rebinds and
            ' clears the entry fields. Nothing happens until btnProducto_Click has staged an item.
            Me.Cls.AgregarProductoExistencia(Me.lblDescripcionProd.Tag, Me.txtObservacionProd.Text, Me.txtCodigoProd.Text)

            Me.bgsProductos.DataSource = Me.Cls.Contrato.lstContratoProductoStk.FindAll(Function(x) x.EstadoFila <> "D")
            Me.bgsProductos.ResetBindings(False)
            LimpiarProducto()
        End If
    End Sub

    Private Sub btnCancelarProd_Click(sender As System.Object, e As System.EventArgs) Handles btnCancelarProd.Click
        LimpiarProducto()
    End Sub

    Private Sub LimpiarProducto()
        Me.txtObservacionProd.Text = ""
        Me.lblDescripcionProd.Tag = Nothing
        Me.lblDescripcionProd.Text = ""
        Me.txtCodigoProd.Text = ""
    End Sub

    Private Sub btnQuitarProd_Click(sender As System.Object, e As System.EventArgs) Handles btnQuitarProd.Click
        If Me.dgvProductos.CurrentRow.DataBoundItem IsNot Nothing Then
            ' Product rows are always soft-deleted, whatever their EstadoFila, and the refreshed
            ' filter hides them.
            CType(Me.dgvProductos.CurrentRow.DataBoundItem, contrato_producto_stk).EstadoFila = "D"
            Me.bgsProductos.DataSource = Me.Cls.Contrato.lstContratoProductoStk.FindAll(Function(x) x.EstadoFila <> "D")
            Me.bgsProductos.ResetBindings(False)
        End If
    End Sub

    Private Sub ModificarToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ModificarToolStripMenuItem.Click
        ' The permission check comes first, and the menu item does nothing for users without it. A
        ' Position of -1 means the binding source has no current service row.
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR DESCRIPCION SERVICIO CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then
            If Me.bgsServicios.Position > -1 Then
                'Cargo el servicio
                Me.Cls.ContratoServicio = Me.dgvServicios.CurrentRow.DataBoundItem

                With Me.Cls.ContratoServicio
                    'Marco el estado de la fila como Modificado
                    .EstadoFila = "U"

                    Me.cbxTipoServicio.SelectedValue = .servicio_id
                    Me.txtImporteServ.Text = .importe
                    Me.nudCant.Value = .cantidad
                    Me.cbxIva.Text = .iva

                    Me.cbxMoneda.SelectedValue = .moneda_id

                    Me.nudDiasCarenciaServ.Value = .dias_carencia
                End With

            End If
        End If
    End Sub

    Private Sub btnModificarObservacion_Click(sender As System.Object, e As System.EventArgs) Handles btnModificarObservacion.Click

        ' FindAll returns a new list holding the same objects, so editing prStk changes the row in
        ' lstContratoProductoStk. ResetBindings only redraws the grid.
        Dim prStk As contrato_producto_stk = Me.dgvProductos.CurrentRow.DataBoundItem


        Dim frm As Form = ClsPermisos.loadForm(New FrmIngresar("Ingrese la nueva observación:", "Observación", prStk.observacion, "S"c, 0D, True, True), True)
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            prStk.observacion = frm.Tag
            Me.bgsProductos.ResetBindings(False)
        End If

    End Sub

    Private Sub btnModificarCodigo_Click(sender As System.Object, e As System.EventArgs) Handles btnModificarCodigo.Click
        Dim prStk As contrato_producto_stk = Me.dgvProductos.CurrentRow.DataBoundItem

        Dim frm As Form = ClsPermisos.loadForm(New FrmIngresar("Ingrese el nuevo código:", "Código", prStk.codigo, "S"c, 0D, True, True), True)
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            prStk.codigo = frm.Tag
            Me.bgsProductos.ResetBindings(False)
        End If
    End Sub

    Private Sub cmsProductos_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsProductos.Opening
        ' All menu items are switched on or off together, depending on whether any product row is
        ' selected.
        If Me.dgvProductos.SelectedRows.Count = 0 Then
            For Each itm As ToolStripItem In Me.cmsProductos.Items
                itm.Enabled = False
            Next
        Else
            For Each itm As ToolStripItem In Me.cmsProductos.Items
                itm.Enabled = True
            Next
        End If
    End Sub

    Private Sub txtCodigoProd_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtCodigoProd.Validating
        If Me.txtCodigoProd.Text = "" Then
            Me.ErrorProvider1.SetError(Me.txtCodigoProd, "Agregue un código al producto.")
            ' The check on e allows this handler to be called directly with Nothing to set or
            ' clear the error without cancelling focus.
            If e IsNot Nothing Then
                e.Cancel = True
            End If
        Else
            Me.ErrorProvider1.SetError(Me.txtCodigoProd, Nothing)
        End If
    End Sub

#End Region

#Region "Relaciones"

    Private Sub btnBuscarEntidad_Click(sender As Object, e As System.EventArgs) Handles btnBuscarEntidad.Click
        Dim dlg As New DlgEntidad(Me.Cls.Contrato.Cliente.Entidad)
        dlg.MdiParent = Nothing
        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim ent As New entidad
            ent = dlg.Tag

            ' The chosen entity is rejected if it already belongs to the contract, whether or not
            ' that row is marked "D", and also if it is the client itself.
            If Not Me.Cls.Contrato.lstContratoEntidad.Exists(Function(x) x.entidad_id = ent.id) AndAlso Me.Cls.Cliente.entidad_id <> ent.id Then
                Me.lblApeYNomEntidad.Tag = ent
                Me.lblApeYNomEntidad.Text = ent.ApeyNom

                If Me.Cls.Cliente.lst_Relacion.Exists(Function(x) x.entidad_id_Destino = ent.id) Then
                    ' backupRelacion stores the relation already saved for this entity, so
                    ' btnAgregarEntidad can tell whether the user changed it. When no relation
                    ' exists, one is proposed from the two entities and the backup is set to "".
                    backupRelacion = Me.Cls.Cliente.lst_Relacion.Find(Function(x) x.entidad_id_Destino = ent.id).relacion
                    Me.cbxTipoRelacion.SelectedItem = Me.Cls.Cliente.lst_Relacion.Find(Function(x) x.entidad_id_Destino = ent.id).relacion
                Else
                    Me.cbxTipoRelacion.SelectedItem = Me.Cls.VerificarRelacionEntreEntidades(ent, Me.Cls.Cliente.Entidad)
                    backupRelacion = ""
                End If

            Else
                MessageBox.Show("La entidad seleccionada ya se encuentra relacionada al Contrato", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If
    End Sub

    Private Sub btnAgregarEntidad_Click(sender As Object, e As System.EventArgs) Handles btnAgregarEntidad.Click
        If Me.lblApeYNomEntidad.Tag IsNot Nothing Then
            Dim ent As New entidad
            ent = Me.lblApeYNomEntidad.Tag
            If ent.id <> Me.Cls.Cliente.entidad_id Then
                ' A new relation is recorded only when the chosen type differs from
                ' backupRelacion. The earlier relation to the same entity is then marked "D" and a
                ' new "N" relation is added. The client's own entity, the titular, never gets a
                ' relation row.
                If Me.cbxTipoRelacion.SelectedItem <> backupRelacion Then
                    If Me.Cls.Cliente.lst_Relacion.Exists(Function(x) x.entidad_id_Destino = ent.id) Then
                        Me.Cls.Cliente.lst_Relacion.Find(Function(x) x.entidad_id_Destino = ent.id).EstadoFila = "D"
                    End If
                    Dim rel As New relacion
                    rel.Entidad_destino = ent
                    rel.entidad_id_Destino = rel.Entidad_destino.id
                    rel.EstadoFila = "N"
                    rel.relacion = Me.cbxTipoRelacion.Text

                    Me.Cls.Cliente.lst_Relacion.Add(rel)
                End If
            End If

            ' seEstaModificando tells AgregarEntidad whether this is an edit of an existing row or
            ' a new one. LimpiarEntidad then sets it back to False.
            Me.Cls.AgregarEntidad(ent, Convert.ToInt32(Me.nudDiasCarencia.Value), Me.cbxTipoRelacion.Text, seEstaModificando)

            Me.dgvEntidad.DataSource = Me.Cls.Contrato.lstContratoEntidad.FindAll(Function(x) x.EstadoFila <> "D")
            LimpiarEntidad()

        End If

    End Sub

    Private Sub btnQuitarEntidad_Click(sender As Object, e As System.EventArgs) Handles btnQuitarEntidad.Click
        If Me.dgvEntidad.CurrentRow.DataBoundItem IsNot Nothing Then
            CType(Me.dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).EstadoFila = "D"

            ' Only relations still marked "N" are withdrawn along with the entity, both those from
            ' the client to it and those it holds itself. Relations with any other state are left
            ' alone.
            For Each itemRemover As relacion In Me.Cls.Cliente.lst_Relacion.FindAll(Function(x) x.entidad_id_Destino = CType(Me.dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).entidad_id AndAlso x.EstadoFila = "N")
                itemRemover.EstadoFila = "D"
            Next

            For Each itemRemover As relacion In CType(Me.dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).Entidad.lst_Relacion.FindAll(Function(x) x.EstadoFila = "N")
                itemRemover.EstadoFila = "D"
            Next

            Me.dgvEntidad.DataSource = Me.Cls.Contrato.lstContratoEntidad.FindAll(Function(x) x.EstadoFila <> "D")

        End If
    End Sub

    Private Sub btnModificarEntidad_Click(sender As Object, e As System.EventArgs) Handles btnModificarEntidad.Click
        ' Loads the selected contract entity into the editor and turns off the search button, so
        ' the entity itself cannot be swapped during the edit. btnAgregarEntidad saves the changes
        ' and LimpiarEntidad undoes this state.
        seEstaModificando = True
        Dim ent As entidad = CType(Me.dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).Entidad

        Me.lblApeYNomEntidad.Tag = ent
        Me.lblApeYNomEntidad.Text = ent.ApeyNom

        If CType(Me.dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).vRelacionAdic <> "" Then
            Me.cbxTipoRelacion.SelectedItem = CType(Me.dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).vRelacionAdic
        End If

        Me.nudDiasCarencia.Value = CType(Me.dgvEntidad.CurrentRow.DataBoundItem, contrato_entidad).dias_carencia

        ' The titular's relation is fixed to the single value "TITULAR". The combo is locked until
        ' LimpiarEntidad restores the full relation list.
        If ent.id = Me.Cls.Cliente.entidad_id Then
            Dim lst As New List(Of String)
            lst.Add("TITULAR")
            Me.cbxTipoRelacion.DataSource = lst
            Me.cbxTipoRelacion.Enabled = False
        End If

        Me.btnBuscarEntidad.Enabled = False

        Me.ErrorProvider1.SetError(Me.btnAgregarEntidad, "Agregue la entidad")
    End Sub

    Private Sub btnCancelarEntidad_Click(sender As Object, e As System.EventArgs) Handles btnCancelarEntidad.Click
        LimpiarEntidad()
    End Sub

    Private Sub LimpiarEntidad()

        Me.lblApeYNomEntidad.Tag = Nothing
        Me.lblApeYNomEntidad.Text = ""
        Me.nudDiasCarencia.Value = 0
        Me.ErrorProvider1.SetError(Me.btnAgregarEntidad, "")
        seEstaModificando = False

        ' Setting the combo back to the shared relation list undoes the locked "TITULAR" source
        ' used for the titular. The controls that PrecargarTitularEnEntidad and
        ' btnModificarEntidad turned off are enabled again.
        Me.cbxTipoRelacion.DataSource = ClsEnumerados.Instancia.lst_Relacion
        Me.btnBuscarEntidad.Enabled = True
        Me.btnCancelarEntidad.Enabled = True
        Me.cbxTipoRelacion.Enabled = True
    End Sub

    Private Sub PrecargarTitularEnEntidad()
        ' Runs only for a new contract (id 0) that already has a saved client (id not 0). The
        ' client is preloaded as titular, and search and cancel are turned off so the user has to
        ' add it.
        If CType(Me.Cls.Cliente, entidad).id <> 0 AndAlso Me.Cls.Contrato.id = 0 Then
            Me.lblApeYNomEntidad.Tag = Me.Cls.Cliente
            Me.lblApeYNomEntidad.Text = Me.Cls.Cliente.ApeyNom

            Dim lst As New List(Of String)
            lst.Add("TITULAR")
            Me.cbxTipoRelacion.DataSource = lst
            Me.cbxTipoRelacion.Enabled = False
            Me.btnCancelarEntidad.Enabled = False
            Me.btnBuscarEntidad.Enabled = False
            Me.ErrorProvider1.SetError(Me.btnAgregarEntidad, "Agregue la entidad")
        End If
    End Sub

    Private Sub dgvEntidad_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles dgvEntidad.Validating
        ' When the configuration flag is set, the grid cannot be left until the client's own
        ' entity is among the contract's entities.
        If cfg_Configuracion.Param_CONTRATOS_DE_ENTIDADES Then
            If Not Me.Cls.Contrato.lstContratoEntidad.Exists(Function(x) x.entidad_id = Me.Cls.Cliente.entidad_id) Then
                Me.ErrorProvider1.SetError(Me.btnAgregarEntidad, "Agregue la entidad")
                e.Cancel = True
            Else
                Me.ErrorProvider1.SetError(Me.btnAgregarEntidad, Nothing)
            End If
        End If
    End Sub
#End Region
End Class
