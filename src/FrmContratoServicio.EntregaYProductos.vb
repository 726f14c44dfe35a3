' Edits the service, delivery, product and related-entity lists of the contract held in Cls, as
' part of the FrmContratoServicio form. Each list follows the same pattern. Additions go into the
' lists on Cls.Contrato. Removals mark rows "D", except that services and deliveries still in
' state "N" are dropped outright. Grids are then rebound to a FindAll copy that hides "D" rows,
' and the rebinding raises DataBindingComplete, which recalculates Total() and, for deliveries,
' rebuilds the days still free. Option Compare Text makes the VB string comparisons here, such as
' EstadoFila <> "D" and the "EVENTUAL" and "PRESTAMO" checks, case-insensitive.
Option Compare Text
Imports modComunicacion.ClsComunicacion
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modEntities.ClsVariablesSesion
Imports modEntidad
Imports modFunciones
Imports modFunciones.ClsFunciones
Imports modPermisos.ClsPermisos
Imports modStock
Imports modStock.ClsAlmacen
Partial Public Class FrmContratoServicio
    Inherits System.Windows.Forms.Form

#Region " Servicios "

    Private Sub btnQuitarServicio_Click(sender As Object, e As EventArgs) Handles btnQuitarServicio.Click
        ' Position -1 means the binding source has no current row, for example when the grid is
        ' empty, so nothing is removed or marked.
        If bgsServicios.Position > -1 Then
            If Cls.ContratoServicio.EstadoFila = "N" Then 'Si el estado es nuevo lo remueve de la lista
                Cls.Contrato.lstContratoServicio.Remove(Cls.ContratoServicio)
            Else ' Si no removemos el servicio significa que se deshabilito el servicio en ese contrato por lo tanto se elimina
                Cls.ContratoServicio.EstadoFila = "D"
            End If
            ' FindAll returns a new list, so the binding must be repointed and reset after each
            ' change. Rows marked "D" stay hidden but remain in lstContratoServicio. The grid lets go
            ' meanwhile: Mono tells it of the change before moving the position into the shorter list.
            dgvServicios.DataSource = Nothing
            bgsServicios.DataSource = Cls.Contrato.lstContratoServicio.FindAll(Function(x) x.EstadoFila <> "D").ToList
            bgsServicios.ResetBindings(False)
            dgvServicios.DataSource = bgsServicios
            Total()
        End If
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the services grid until at least one service not marked "D"
    ''' exists; the error icon is shown beside the add button rather than on the grid.
    ''' </summary>
    Private Sub dgvServicios_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles dgvServicios.Validating
        If Cls.Contrato.lstContratoServicio.FindAll(Function(x) x.EstadoFila <> "D").Count = 0 Then
            ErrorProvider1.SetError(btnAgregarServicio, "Agregue al menos un servicio")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(btnAgregarServicio, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Total is recomputed each time the services grid rebinds, which includes the rebinding done
    ''' in btnQuitarServicio.
    ''' </summary>
    Private Sub dgvServicios_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvServicios.DataBindingComplete
        Total()
    End Sub

    ''' <summary>
    ''' Copies each service row's current importe into vPrecioAntAux; the list is not filtered, so
    ''' rows already marked "D" are copied too.
    ''' </summary>
    Private Sub resguardarPreciosAnteriores()
        With Cls.Contrato
            For Each cs As contrato_servicio In .lstContratoServicio
                cs.vPrecioAntAux = cs.importe
            Next
        End With
    End Sub

#End Region
#Region "Entrega"

        ''' <summary>
        ''' Keeps Cls.ContratoEntrega on the grid's current row, or Nothing when there is none;
        ''' btnQuitarEntrega acts on this object, so the selected row decides what gets removed.
        ''' </summary>
        Private Sub dgvContratoEntrega_SelectionChanged(sender As Object, e As EventArgs) Handles dgvContratoEntrega.SelectionChanged
            If dgvContratoEntrega.CurrentRow IsNot Nothing Then
                Cls.ContratoEntrega = DirectCast(dgvContratoEntrega.CurrentRow.DataBoundItem, contrato_entrega)
            Else
                Cls.ContratoEntrega = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Runs the three field Validating handlers directly with fresh event args, so each one
        ''' sets or clears its own error icon in a single pass; the result is True only when none of
        ''' them cancelled.
        ''' </summary>
        Private Function ValidarEntrega() As Boolean
            Dim ce1 As New System.ComponentModel.CancelEventArgs
            Dim ce2 As New System.ComponentModel.CancelEventArgs
            Dim ce3 As New System.ComponentModel.CancelEventArgs

            cbxClienteSuc_Validating(cbxClienteSuc, ce1)
            cbxTipoPago_Validating(cbxTipoPago, ce2)
            clbDias_Validating(clbDias, ce3)

            Return Not (ce1.Cancel Or ce2.Cancel Or ce3.Cancel)
        End Function

        Private Sub dgvContratoEntrega_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles dgvContratoEntrega.Validating
            ' Delivery rows are only required when EntregaObligatoria is set; otherwise any
            ' earlier error on the add button is cleared.
            If EntregaObligatoria Then
                If Cls.Contrato.lstContratoEntrega.FindAll(Function(x) x.EstadoFila <> "D").Count = 0 Then
                    ErrorProvider1.SetError(btnAgregarEntrega, "Agregue al menos una modalidad de entrega")
                    e.Cancel = True
                Else
                    ErrorProvider1.SetError(btnAgregarEntrega, Nothing)
                End If
            Else
                ErrorProvider1.SetError(btnAgregarEntrega, Nothing)
            End If
        End Sub

        Private Sub btnAgregarEntrega_Click(sender As Object, e As EventArgs) Handles btnAgregarEntrega.Click

            If ValidarEntrega() Then
                Cls.ContratoEntrega = Nothing
                With Cls.ContratoEntrega
                    ' ValidarEntrega has already confirmed a branch and a payment type are
                    ' selected, so SelectedValue holds the branch id here.
                    .cliente_sucursal_id = CInt(cbxClienteSuc.SelectedValue)
                    .horario = dtpHorario.Value
                    .tipo_pago = cbxTipoPago.Text
                    .importe = CDec(txtImporteEntr.Text)
                    'Cargar modalidad de entrega
                    'Recorrer los días seleccionados en el checkbox
                    Dim modalidad As String = ""
                    Dim primerIter As Boolean = True
                    ' Joins the checked days with commas in list order; checking two days A and B
                    ' gives "A,B", and a single check gives just that day.
                    For Each d In clbDias.CheckedItems
                        If primerIter Then
                            modalidad = d
                            primerIter = False
                        Else
                            modalidad = modalidad & "," & d
                        End If
                    Next
                    .modalidad = modalidad
                End With
            Cls.Contrato.lstContratoEntrega.Add(Cls.ContratoEntrega) 'Agrego el item al listado de la clase para ser guardada en la BD.
            ' Setting DataSource raises DataBindingComplete, which reruns Total and
            ' RefrescarModalidad, so the days just used disappear from clbDias.
            dgvContratoEntrega.DataSource = Cls.Contrato.lstContratoEntrega.FindAll(Function(x) x.EstadoFila <> "D")
            End If


        End Sub

        ''' <summary>
        ''' Cancelling the opening means the context menu does not appear at all when the delivery
        ''' grid has no current row.
        ''' </summary>
        Private Sub cmsContratoEntrega_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsContratoEntrega.Opening
            If dgvContratoEntrega.CurrentRow Is Nothing Then
                e.Cancel = True
            End If
        End Sub

        Private Sub btnQuitarEntrega_Click(sender As Object, e As EventArgs) Handles btnQuitarEntrega.Click
            If Cls.ContratoEntrega.EstadoFila = "N" Then 'Si el estado es nuevo lo remueve de la lista
                Cls.Contrato.lstContratoEntrega.Remove(Cls.ContratoEntrega)
            Else ' Si la fila ya estaba se marca como borrada
                Cls.ContratoEntrega.EstadoFila = "D"
            End If

            ' Rebinding here also triggers RefrescarModalidad, so the days of a removed or
            ' "D"-marked row become available again.
            dgvContratoEntrega.DataSource = Cls.Contrato.lstContratoEntrega.FindAll(Function(x) x.EstadoFila <> "D")


        End Sub

        ''' <summary>
        ''' Rebuilds clbDias from lstDiasSemana; clearing the items also drops any checks, so the
        ''' selection starts empty after each add or remove. String.Contains is an ordinal match and
        ''' is not affected by Option Compare Text.
        ''' </summary>
        Private Sub RefrescarModalidad()
            clbDias.Items.Clear()
            For Each dia In ClsEnumerados.Instancia.lstDiasSemana
                ' A day stays offered only while no delivery row's modalidad contains it. Rows
                ' marked "D" are not checked.
                If Not Cls.Contrato.lstContratoEntrega.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.modalidad.Contains(dia)) Then
                    clbDias.Items.Add(dia)
                End If
            Next
        End Sub


        Private Sub btnAgregarClienteSuc_Click(sender As Object, e As EventArgs) Handles btnAgregarClienteSuc.Click

            ' The new-address dialog starts with the locality of the session's branch and the
            ' client's own domicilio.
            Dim L As New localidad

            L = ClsVariablesSesion.Instancia.Sucursal.Localidad

            Dim domic As String = CType(Cls.Cliente, entidad).domicilio

            ' When the client has no domicilio, a fixed default address is handed to the dialog
            ' instead.
            If domic = "" Then domic = "Calle Ejemplo 100"

            Dim dlgNuevaDireccion As New FrmClienteSucursalNuevo(ClsVariablesSesion.Instancia, L, domic, "")
            With dlgNuevaDireccion

                If .ShowDialog() = Windows.Forms.DialogResult.OK Then

                    ' On OK the dialog returns the new branch in its Tag. cliente_id is set before
                    ' PersistirClienteSucursal so the saved branch is tied to this client, and it
                    ' is then added to the client's list before the combo is refreshed.
                    Dim cs As cliente_sucursal = CType(dlgNuevaDireccion.Tag, cliente_sucursal)

                    Cls.ClienteSucursal = CType(dlgNuevaDireccion.Tag, cliente_sucursal)

                    Cls.ClienteSucursal.cliente_id = Cls.Cliente.entidad_id

                    Cls.PersistirClienteSucursal()

                    Cls.Cliente.lst_Cliente_sucursal.Add(Cls.ClienteSucursal)

                    refrescarCombo()

                End If

            End With
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' after its Tag has been read.
            dlgNuevaDireccion.Dispose()

        End Sub

        Private Sub btnModificarClienteSuc_Click(sender As Object, e As EventArgs) Handles btnModificarClienteSuc.Click
            If cbxClienteSuc.SelectedItem IsNot Nothing Then

                ' Opens Cls.ClienteSucursal, which cbxClienteSuc_SelectedIndexChanged keeps equal
                ' to the selected combo item, so the combo selection decides which branch is
                ' edited.
                Dim dlgNuevaDireccion As New FrmClienteSucursalNuevo(ClsVariablesSesion.Instancia, Cls.ClienteSucursal)

                With dlgNuevaDireccion

                    If .ShowDialog() = Windows.Forms.DialogResult.OK Then

                        Dim cs As cliente_sucursal = CType(dlgNuevaDireccion.Tag, cliente_sucursal)

                        Cls.ClienteSucursal.cliente_id = Cls.Cliente.entidad_id

                        ' The edited branch is persisted with cliente_id forced to the current
                        ' client before the combo is rebuilt.
                        Cls.PersistirClienteSucursal()

                        Cls.Cliente.lst_Cliente_sucursal = Nothing

                        refrescarCombo()

                    End If

                End With
                dlgNuevaDireccion.Dispose()

            End If
        End Sub

        Private Sub txtHorario_KeyPress(sender As Object, e As KeyPressEventArgs)
            ' Only digits and Backspace (ChrW(8)) are let through; any other key is replaced so
            ' nothing is typed.
            If Not IsNumeric(e.KeyChar) And e.KeyChar <> ChrW(8) Then
                e.KeyChar = Nothing
            End If
        End Sub

        Private Sub cbxClienteSuc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxClienteSuc.SelectedIndexChanged

            ' Choosing a branch copies its zone's importe into the delivery amount; a zone importe
            ' of 150 shows "150". With no selection the field is reset to 0.
            If cbxClienteSuc.SelectedItem IsNot Nothing Then
                Cls.ClienteSucursal = DirectCast(cbxClienteSuc.SelectedItem, cliente_sucursal)
                txtImporteEntr.Text = Cls.ClienteSucursal.Zona.importe
            Else
                Cls.ClienteSucursal = Nothing
                txtImporteEntr.Text = 0
            End If

        End Sub

        Private Sub cbxClienteSuc_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxClienteSuc.Validating
            If cbxClienteSuc.SelectedItem Is Nothing Then
                ErrorProvider1.SetError(CType(sender, Control), "Indique el domicilio")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(CType(sender, Control), Nothing)
            End If
        End Sub

        Private Sub cbxTipoPago_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxTipoPago.Validating
            If cbxTipoPago.SelectedItem Is Nothing Then
                ErrorProvider1.SetError(CType(sender, Control), "Indique el tipo de pago")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(CType(sender, Control), Nothing)
            End If
        End Sub

        Private Sub clbDias_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles clbDias.Validating

            ' Days are required for every payment type except "EVENTUAL"; because of Option
            ' Compare Text, "eventual" also counts.
            If clbDias.CheckedItems.Count = 0 And cbxTipoPago.Text <> "EVENTUAL" Then
                ErrorProvider1.SetError(CType(sender, Control), "Indique al menos un día")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(CType(sender, Control), Nothing)
            End If

        End Sub
    
        ''' <summary>
        ''' Runs after every rebind of the delivery grid: it updates the total and re-offers only
        ''' the days not used by an active delivery row.
        ''' </summary>
        Private Sub dgvContratoEntrega_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvContratoEntrega.DataBindingComplete
            Total()
            RefrescarModalidad()
        End Sub

#End Region

#Region " Producto "

    Private Sub btnProducto_Click(sender As Object, e As EventArgs) Handles btnBuscarProd.Click

            ' The blacklist built from the current contract is passed to the selection dialog
            ' along with the loan deposit.
            Dim blackList As List(Of npProductoExistencia) = npProductoExistencia.GetBlackList(Cls.Contrato)

            Dim DepTemp As New deposito

            ' The first deposit of the branch whose sector tipo is "PRESTAMO" is used; without one
            ' the user is told and the dialog never opens.
            If ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(d) d.Sector.tipo = "PRESTAMO") Then
                DepTemp = ClsEnumerados.Instancia.lst_DepositoSucursal.Find(Function(d) d.Sector.tipo = "PRESTAMO")
            Else
                MessageBox.Show("No existe Depósito para Alquiler.", "Error", MessageBoxButtons.OK)
                Exit Sub
            End If


            Dim seleccionProducto As New DlgProductoExistencias(blackList, False, "", True, DepTemp, False, True, False, False, False, Decimal.Zero, Nothing, False, False, Nothing, 0, False, False, "", False)

            seleccionProducto.MdiParent = Nothing

            If seleccionProducto.ShowDialog() = Windows.Forms.DialogResult.OK Then

                Dim lst_pItemEntrada As List(Of npProductoExistencia) = DirectCast(seleccionProducto.Tag, List(Of npProductoExistencia))

                ' A selection totalling exactly one unit is staged in lblDescripcionProd.Tag so
                ' btnAgregarProd can add it with an observation and code. Picking two items of
                ' quantity 1 each sums to 2 and skips this, and every item is then added directly
                ' with blank observation and code.
                If lst_pItemEntrada.Sum(Function(x) x.cantidad) = 1 Then

                    lblDescripcionProd.Tag = lst_pItemEntrada.First

                    lblDescripcionProd.Text = lst_pItemEntrada.First.Producto.descripcion

                    Exit Sub

                End If

                For Each item In lst_pItemEntrada

                    Cls.AgregarProductoExistencia(item, "", "")

                Next

                ' ResetBindings(False) makes the grid re-read the new filtered copy; without it
                ' the grid keeps showing the old list.
                bgsProductos.DataSource = Cls.Contrato.lstContratoProductoStk.FindAll(Function(x) x.EstadoFila <> "D")
                bgsProductos.ResetBindings(False)

                LimpiarProducto()

            End If

    End Sub

    Private Sub btnAgregarProd_Click(sender As Object, e As EventArgs) Handles btnAgregarProd.Click
        ' Only a product staged by btnProducto_Click can be added; the observation and code typed
        ' by the user go with it, and the staging fields are cleared afterwards.
        If lblDescripcionProd.Tag IsNot Nothing Then

            Cls.AgregarProductoExistencia(DirectCast(lblDescripcionProd.Tag, npProductoExistencia), txtObservacionProd.Text, txtCodigoProd.Text)

            bgsProductos.DataSource = Cls.Contrato.lstContratoProductoStk.FindAll(Function(x) x.EstadoFila <> "D")
            bgsProductos.ResetBindings(False)

            LimpiarProducto()

        End If
    End Sub

    Private Sub btnCancelarProd_Click(sender As Object, e As EventArgs) Handles btnCancelarProd.Click
        LimpiarProducto()
    End Sub

    ''' <summary>
    ''' Clearing the label Tag also unstages the product, so btnAgregarProd does nothing until
    ''' another single product is picked.
    ''' </summary>
    Private Sub LimpiarProducto()
        txtObservacionProd.Text = ""
        lblDescripcionProd.Tag = Nothing
        lblDescripcionProd.Text = ""
        txtCodigoProd.Text = ""
    End Sub

    Private Sub btnQuitarProd_Click(sender As Object, e As EventArgs) Handles btnQuitarProd.Click

        If dgvProductos.CurrentRow IsNot Nothing AndAlso dgvProductos.CurrentRow.DataBoundItem IsNot Nothing Then

            ' Products are always marked "D", even rows added in this session, unlike services and
            ' deliveries, whose new rows are removed from the list.
            DirectCast(dgvProductos.CurrentRow.DataBoundItem, contrato_producto_stk).EstadoFila = "D"

            bgsProductos.DataSource = Cls.Contrato.lstContratoProductoStk.FindAll(Function(x) x.EstadoFila <> "D")
            bgsProductos.ResetBindings(False)

            End If

    End Sub

#End Region

    Private Sub ModificarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ModificarToolStripMenuItem.Click


        ' Editing is allowed only when the session user holds the named permission; otherwise
        ' nothing is loaded.
        If modPermisos.ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR DESCRIPCION SERVICIO CONTRATO", True, "", "Creado dinamicamente, agregar descripcion") Then

            If bgsServicios.Position > -1 Then

                ' The selected service becomes Cls.ContratoServicio and its values are copied into
                ' the entry controls for editing.
                Cls.ContratoServicio = DirectCast(dgvServicios.CurrentRow.DataBoundItem, contrato_servicio)

                With Cls.ContratoServicio

                    ' The row is marked "U" as soon as it is loaded, before any value is changed.
                    .EstadoFila = "U"

                    cbxTipoServicio.SelectedValue = .servicio_id
                    txtImporteServ.Text = .importe
                    nudCant.Value = .cantidad
                    ' The "0.##" format drops trailing zeros, so an iva of 21.00 shows as "21" and
                    ' 10.50 as "10.5", matching the combo's text.
                    cbxIva.Text = .iva.ToString("0.##")
                    cbxMoneda.SelectedValue = .moneda_id
                    nudDiasCarenciaServ.Value = .dias_carencia

                End With
            End If

        End If
    End Sub


#Region "MODIFICAR PRODUCTO(OBSERVACION-CODIGO)"

    Private Sub btnModificarObservacion_Click(sender As Object, e As EventArgs) Handles btnModificarObservacion.Click

        ' The grid's bound item is the same object held in lstContratoProductoStk, as the "D"
        ' marking in btnQuitarProd relies on, so changing it here changes the contract;
        ' ResetBindings only redraws the grid.
        Dim contSerProd As contrato_producto_stk = DirectCast(dgvProductos.CurrentRow.DataBoundItem, contrato_producto_stk)

        Dim Observacion As New FrmIngresar("Ingrese la nueva observación:", "Observación", contSerProd.observacion, "S"c, Decimal.Zero, True, True)
        Dim frm = loadForm(Observacion, True)

        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' The input form returns the entered text in its Tag when closed with OK; on any other
            ' result the observation is left unchanged.
            contSerProd.observacion = CType(frm.Tag, String)

            bgsProductos.ResetBindings(False)

        End If

    End Sub

    Private Sub btnModificarCodigo_Click(sender As Object, e As EventArgs) Handles btnModificarCodigo.Click

        Dim contSerProd As contrato_producto_stk = DirectCast(dgvProductos.CurrentRow.DataBoundItem, contrato_producto_stk)

        Dim codigo As New FrmIngresar("Ingrese el nuevo código:", "Código", contSerProd.codigo, "S"c, Decimal.Zero, True, True)
        Dim frm = loadForm(codigo, True)

        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' Same flow as the observation edit, applied to the product's codigo.
            contSerProd.codigo = CType(frm.Tag, String)

            bgsProductos.ResetBindings(False)

        End If
    End Sub

    Private Sub cmsProductos_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsProductos.Opening
        ' Rather than cancelling the opening, every menu item is disabled while no product row is
        ' selected and enabled again once one is.
        If dgvProductos.SelectedRows.Count = 0 Then
            For Each it As ToolStripItem In cmsProductos.Items
                it.Enabled = False
            Next
        Else
            For Each it As ToolStripItem In cmsProductos.Items
                it.Enabled = True
            Next
        End If
    End Sub

#End Region


    Private Sub txtCodigoProd_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtCodigoProd.Validating

        If txtCodigoProd.Text = "" Then
            ErrorProvider1.SetError(txtCodigoProd, "Agregue un código al producto.")
            ' The Nothing check lets this handler also be called directly with no event args to
            ' just show or clear the error icon.
            If e IsNot Nothing Then e.Cancel = True
        Else
            ErrorProvider1.SetError(txtCodigoProd, Nothing)
        End If

    End Sub

    Private Sub btnBuscarEntidad_Click(sender As Object, e As EventArgs) Handles btnBuscarEntidad.Click
        ' The entity search dialog is seeded with the contract client's entity.
        Dim dlgEntidad As New DlgEntidad(Cls.Contrato.Cliente.Entidad)

        dlgEntidad.MdiParent = Nothing

        If dlgEntidad.ShowDialog() = Windows.Forms.DialogResult.OK Then

            Dim ent As New entidad

            ent = DirectCast(dlgEntidad.Tag, entidad)

            ' An entity is rejected if any contract entity row has its id, including rows marked
            ' "D", or if it is the client itself.
            If Not Cls.Contrato.lstContratoEntidad.Exists(Function(x) x.entidad_id = ent.id) AndAlso Cls.Cliente.entidad_id <> ent.id Then

                lblApeYNomEntidad.Tag = ent
                lblApeYNomEntidad.Text = ent.ApeyNom

                ' An existing relation from the client is preselected and stored in
                ' backupRelacion; otherwise Cls.VerificarRelacionEntreEntidades suggests one and
                ' backupRelacion is left blank, which btnAgregarEntidad uses to tell whether the
                ' relation changed.
                If CType(Cls.Cliente, entidad).lst_Relacion.Exists(Function(x) x.entidad_id_Destino = ent.id) Then

                    backupRelacion = CType(Cls.Cliente, entidad).lst_Relacion.Find(Function(x) x.entidad_id_Destino = ent.id).relacion

                    cbxTipoRelacion.SelectedItem = CType(Cls.Cliente, entidad).lst_Relacion.Find(Function(x) x.entidad_id_Destino = ent.id).relacion

                Else
                    'Buscamos cual es la relación si es que la hay entre la entidad que se esta agregando y la que se encuentra en
                    'el sistema como cliente
                    'Si llega a existir una relación la sugerimos en el campo de relacion
                    cbxTipoRelacion.SelectedItem = Cls.VerificarRelacionEntreEntidades(ent, Cls.Cliente.Entidad)

                    backupRelacion = ""

                End If
            Else

                MessageBox.Show("La entidad seleccionada ya se encuentra relacionada al Contrato", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End If

        End If

    End Sub

    Private Sub btnAgregarEntidad_Click(sender As Object, e As EventArgs) Handles btnAgregarEntidad.Click

        If lblApeYNomEntidad.Tag IsNot Nothing Then

            Dim nuevaEntidad As New entidad

            nuevaEntidad = DirectCast(lblApeYNomEntidad.Tag, entidad)

            ' A new relation row is written only when the chosen relation differs from
            ' backupRelacion. If the stored relation was X and Y is chosen, the existing row is
            ' marked "D" and a new "N" row with Y is added; keeping X leaves the relations
            ' untouched.
            If nuevaEntidad.id <> Cls.Cliente.entidad_id AndAlso cbxTipoRelacion.SelectedItem <> backupRelacion Then

                If CType(Cls.Cliente, entidad).lst_Relacion.Exists(Function(x) x.entidad_id_Destino = nuevaEntidad.id) Then
                    CType(Cls.Cliente, entidad).lst_Relacion.Find(Function(x) x.entidad_id_Destino = nuevaEntidad.id).EstadoFila = "D"
                End If

                Dim NvaRelacion As New relacion
                NvaRelacion.Entidad_destino = nuevaEntidad
                NvaRelacion.entidad_id_Destino = NvaRelacion.Entidad_destino.id
                NvaRelacion.EstadoFila = "N"
                NvaRelacion.relacion = cbxTipoRelacion.Text
                CType(Cls.Cliente, entidad).lst_Relacion.Add(NvaRelacion)

            End If


            ' The entity is added to the contract with the days of carencia and relation shown;
            ' seEstaModificando is passed along unchanged. The grid is then rebound to the rows
            ' not marked "D".
            Cls.AgregarEntidad(nuevaEntidad, nudDiasCarencia.Value, cbxTipoRelacion.Text, seEstaModificando)

            dgvEntidad.DataSource = Cls.Contrato.lstContratoEntidad.FindAll(Function(x) x.EstadoFila <> "D")
            LimpiarEntidad()

        End If

    End Sub

End Class
