' Lets the user browse the in-memory service list and either maintain it (create, edit, save with
' price history) or pick one service to return to a calling form. The constructor chooses the
' mode. Filtrar fills the grid and SelectionChanged copies the current row into Cls.Servicio,
' which CargarServicio then shows in the edit fields. Habilitar switches between browsing and
' editing. btnGuardar writes the service and any price-history row inside one transaction of Cls.
' In selection mode, btnAceptar returns the chosen service through Tag. With Option Compare Text,
' every string compared with = or <> in this file ignores case.
Option Compare Text

Public Class FrmServicios

    Private Cls As New ClsServicios

    ''' <summary>
    ''' True for maintenance (ABM) mode and false for selection mode. Validation, the IVA handling
    ''' and which buttons act all branch on it.
    ''' </summary>
    Private modoAbm As Boolean = False
    ''' <summary>
    ''' Optional filters on the service's tipo and aplicable text. An empty string means no
    ''' restriction and also shows the matching grid column.
    ''' </summary>
    Private soloTipo As String = "", soloAplicable As String = ""

    ''' <summary>
    ''' When set with a nonzero id, only services linked to this room through lstHabitacionServicio
    ''' are listed.
    ''' </summary>
    Private Habitacion As modEntities.habitacion
    ''' <summary>
    ''' Ids of services left out of the grid. Nothing or an empty list excludes none.
    ''' </summary>
    Private lstBlackIds As List(Of Integer)
    ''' <summary>
    ''' The service's importe when Modificar was pressed. btnGuardar compares it with the new amount
    ''' to decide on the price-history row and the contract question.
    ''' </summary>
    Private importeAnterior As Decimal = 0
    ''' <summary>
    ''' Starts as an empty line so CargarServicio can read producto_id without a null check. Only
    ''' the constructor that takes an invoice line replaces it.
    ''' </summary>
    Private FactLinea As New modEntities.factura_linea

    ''' <summary>
    ''' Constructor para modo de uso ABM
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        modoAbm = True
    End Sub

    ''' <summary>
    ''' Constructor para búsqueda desde otro form
    ''' </summary>
    Public Sub New(Habitacion As modEntities.habitacion, textoABuscar As String, mostrarIva As Boolean, Optional ByVal Tipo As String = "", Optional ByVal Aplicable As String = "")
        InitializeComponent()
        modoAbm = False
        ' Removing the toolstrip from its parent takes the maintenance buttons off the form, so
        ' they cannot be reached in selection mode.
        tsABM.Parent.Controls.Remove(tsABM) 'No mostramos el toolstrip de ABM
        txtBuscar.Text = textoABuscar
        cbxIva.Visible = mostrarIva
        colIva.Visible = mostrarIva
        lblIva.Visible = mostrarIva
        soloTipo = Tipo
        soloAplicable = Aplicable
        Me.Habitacion = Habitacion
    End Sub

    ''' <summary> Para formularios externos a Ventas
    ''' Constructor para Seleccionar elementos del grid en alquileres
    ''' </summary>
    Public Sub New(lstBlackIds As List(Of Integer), mostrarIva As Boolean, Tipo As String, Aplicable As String)
        InitializeComponent()
        modoAbm = False
        tsABM.Parent.Controls.Remove(tsABM) 'No mostramos el toolstrip de ABM
        cbxIva.Visible = mostrarIva
        colIva.Visible = mostrarIva
        lblIva.Visible = mostrarIva
        soloTipo = Tipo
        soloAplicable = Aplicable
        Me.lstBlackIds = lstBlackIds
    End Sub

    Public Sub New(textoABuscar As String, mostrarIva As Boolean, Optional ByVal Tipo As String = "", Optional ByVal Aplicable As String = "")
        InitializeComponent()
        modoAbm = False
        tsABM.Parent.Controls.Remove(tsABM) 'No mostramos el toolstrip de ABM
        txtBuscar.Text = textoABuscar
        cbxIva.Visible = mostrarIva
        colIva.Visible = mostrarIva
        lblIva.Visible = mostrarIva
        soloTipo = Tipo
        soloAplicable = Aplicable
    End Sub

    Public Sub New(ClsVarSes As modEntities.ClsVariablesSesion)
        ' Replaces the shared session instance for every user of ClsVariablesSesion, not just this
        ' form, before the controls are built.
        modEntities.ClsVariablesSesion.Instancia = ClsVarSes
        InitializeComponent()
        modoAbm = True
    End Sub

    Public Sub New(ClsVarSes As modEntities.ClsVariablesSesion, textoABuscar As String, mostrarIva As Boolean, Optional ByVal Tipo As String = "", Optional ByVal Aplicable As String = "")
        modEntities.ClsVariablesSesion.Instancia = ClsVarSes
        InitializeComponent()
        modoAbm = False
        tsABM.Parent.Controls.Remove(tsABM) 'No mostramos el toolstrip de ABM
        txtBuscar.Text = textoABuscar
        cbxIva.Visible = mostrarIva
        colIva.Visible = mostrarIva
        lblIva.Visible = mostrarIva
        soloTipo = Tipo
        soloAplicable = Aplicable
    End Sub

    Public Sub New(textoABuscar As String, mostrarIva As Boolean, Tipo As String, Aplicable As String, FactLinea As modEntities.factura_linea)
        InitializeComponent()
        modoAbm = False
        tsABM.Parent.Controls.Remove(tsABM) 'No mostramos el toolstrip de ABM
        txtBuscar.Text = textoABuscar
        cbxIva.Visible = mostrarIva
        colIva.Visible = mostrarIva
        lblIva.Visible = mostrarIva
        soloTipo = Tipo
        soloAplicable = Aplicable
        Me.FactLinea = FactLinea
    End Sub

    Private Sub FrmServicios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The False argument is passed on to the style helper; these dialogs use the project-wide
        ' look.
        Call (New modEstilos.ClsEstilo).AplicarEstilo(Me, False)
        Dim _cls As New modEntities.ClsEnumerados

        dgvServicios.AutoGenerateColumns = False
        cbxIva.DataSource = _cls.get_lst_iva(False)
        clbTipo.Items.AddRange(_cls.lstServicioTipo.ToArray)

        cbxAplicable.DataSource = _cls.lstServicioAplicable

        If modoAbm Then 'Abm
            Me.Text = "Administrar Servicios"
            Habilitar(False)
            btnAceptar.Visible = False
            btnCancelar.Visible = False
        Else 'Seleccionar
            Me.Text = "Seleccionar Servicio"
            ' In selection mode the second panel of spcTodo is collapsed below, and the form is
            ' made shorter to match.
            Me.Height -= 60
            spcTodo.Panel2Collapsed = True
            pnlImporte.Enabled = True
            pnlDatos.Enabled = False
            lblImporte.ForeColor = Color.FromArgb(240, 204, 0)
            lblIva.ForeColor = Color.FromArgb(240, 204, 0)
            ' These calls come after the fixed colors, so a configured ColorResaltado style takes
            ' precedence over the fixed yellow.
            modEstilos.ClsEstilo.AplicarPropiedad(lblImporte, "ForeColor", "ColorResaltado")
            modEstilos.ClsEstilo.AplicarPropiedad(lblIva, "ForeColor", "ColorResaltado")
            modEstilos.ClsEstilo.AplicarPropiedad(lblCuenta, "ForeColor", "ColorResaltado2")
        End If

        ' Fills the grid on open, using the search text the caller passed in, if any.
        btnBuscar_Click(Nothing, Nothing)

        ' With a preset search the user is likely to type an amount next, so focus goes to the
        ' amount box. Otherwise the search box is selected for typing.
        If txtBuscar.Text.Trim.Length > 0 Then
            txtImporte.SelectAll()
        Else
            txtBuscar.TextBox.SelectAll()
        End If

        colTipo.Visible = (soloTipo = "")
        colAplicable.Visible = (soloAplicable = "")
        ' The waiting-days field is shown only when the entity-contracts parameter is on.
        nudDiasCarencia.Visible = modEntities.cfg_Configuracion.Param_CONTRATOS_DE_ENTIDADES
        lblDiasCarencia.Visible = nudDiasCarencia.Visible
    End Sub

    ''' <summary>
    ''' Copies Cls.Servicio into the edit controls. It is called after every selection change and on
    ''' New.
    ''' </summary>
    Private Sub CargarServicio()
        With Cls.Servicio
            txtDescripcion.Text = .descripcion
            txtDetalle.Text = .detalle
            txtObservacion.Text = .observacion

            If Cls.Servicio.Cuenta.id > 0 Then
                lblCuenta.Text = Cls.Servicio.Cuenta.id
                ToolTip1.SetToolTip(lblCuenta, Cls.Servicio.Cuenta.descripcion)
            Else
                lblCuenta.Text = "(Buscar...)"
                ToolTip1.SetToolTip(lblCuenta, "Seleccione una cuenta")
            End If

            ' A percentage service is priced from the invoice line's product. For example, 10% of
            ' a base of 2500 gives 250. Without a product, the price box shows the service's importe.
            If .vPorcentajeAdic <> 0 Then 'Es porcentual
                If Me.FactLinea.producto_id <> 0 Then
                    Dim listaPrecio_id As Integer = .vListaPrecioAdic.id
                    Dim importeBase As Decimal = Me.FactLinea.Producto.vPrecioVta(0, listaPrecio_id)
                    txtImporte.Text = .vPorcentajeAdic * importeBase / 100
                Else
                    txtImporte.Text = .importe
                End If
            Else
                txtImporte.Text = .importe
            End If

            'Seleccionamos los tipos cargados para el servicio
            Dim i As Integer
            ' Clears every check first, so types from the previously shown service never carry
            ' over.
            For i = 0 To clbTipo.Items.Count - 1
                clbTipo.SetItemChecked(i, False)
            Next

            If .tipo <> "" Then
                ' The tipo field holds comma-separated item texts. For example, "A,B" checks the
                ' items "A" and "B".
                For Each _tipo As String In .tipo.Split(",")
                    i = clbTipo.Items.IndexOf(_tipo)
                    clbTipo.SetItemChecked(i, True)
                Next
            End If

            If .aplicable <> "" Then cbxAplicable.Text = .aplicable
            ' Formats the rate with at most two decimals so it matches the combo's text. For
            ' example, 21 gives "21" and 10.5 gives "10.5" (the separator follows the culture).
            cbxIva.Text = .iva.ToString("0.##")

            nudDiasCarencia.Value = .vDiasCarenciaAdic
        End With
    End Sub

    ''' <summary>
    ''' Passing True enters edit mode: the grid, the search box and the browse buttons lock, and the
    ''' data panels and Save/Cancel unlock. Passing False does the reverse. Aceptar also needs a
    ''' current row.
    ''' </summary>
    Private Sub Habilitar(valor As Boolean)
        dgvServicios.Enabled = Not valor
        btnAceptar.Enabled = Not valor And dgvServicios.CurrentRow IsNot Nothing
        btnCancelar.Enabled = Not valor
        txtBuscar.Enabled = Not valor
        btnBuscar.Enabled = Not valor
        btnNuevo.Enabled = Not valor
        btnModificar.Enabled = Not valor

        pnlDatos.Enabled = valor
        pnlImporte.Enabled = valor
        btnGuardar.Enabled = valor
        btnCancel.Enabled = valor
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Filtrar()
    End Sub

    ''' <summary>
    ''' A service is listed only if it passes every filter: type, room link, exclusion list,
    ''' aplicable, and the search text. The text test is case-insensitive against descripcion,
    ''' detalle, observacion or v_Cuenta. An empty search text matches all services, because
    ''' Contains("") is true.
    ''' </summary>
    Private Sub Filtrar()
        Dim Texto As String = txtBuscar.Text
        dgvServicios.DataSource = (From s In modEntities.ClsEnumerados.Instancia.lstServicio
                                   Where (soloTipo = "" Or s.tipo.ToUpper.Contains(soloTipo.ToUpper)) _
                                   And (Me.Habitacion Is Nothing OrElse Me.Habitacion.id = 0 OrElse Me.Habitacion.lstHabitacionServicio.Exists(Function(x) x.servicio_id = s.id)) _
                                   And (lstBlackIds Is Nothing OrElse lstBlackIds.Count = 0 OrElse Not lstBlackIds.Exists(Function(x) x = s.id)) _
                                   And (soloAplicable = "" Or s.aplicable.ToUpper.Contains(soloAplicable.ToUpper)) _
                                   And (s.descripcion.ToLower.Contains(Texto.ToLower) Or s.detalle.ToLower.Contains(Texto.ToLower) Or s.observacion.ToLower.Contains(Texto.ToLower) _
                                        Or s.v_Cuenta.ToLower.Contains(Texto.ToLower))).ToList
    End Sub

    Private Sub txtBuscar_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBuscar.KeyDown
        If e.KeyCode = Keys.Enter Then Filtrar()
    End Sub

    Private Sub btnHistorialPrecios_Click(sender As Object, e As EventArgs) Handles btnHistorialPrecios.Click
        Dim frmHistorial As New FrmHistorialPreciosServicio(Cls.Servicio)
        frmHistorial.ShowDialog()
        frmHistorial.Dispose()
    End Sub

    Private Sub dgvServicios_SelectionChanged(sender As Object, e As EventArgs) Handles dgvServicios.SelectionChanged
        If dgvServicios.CurrentRow IsNot Nothing Then
            ' The bound item is the service object from the shared list, so edits made through
            ' Cls.Servicio change that list entry.
            Cls.Servicio = dgvServicios.CurrentRow.DataBoundItem

            btnAceptar.Enabled = dgvServicios.Enabled
            If Not modoAbm Then
                pnlImporte.Enabled = True
                ' The amount can be typed only for open-price services, those with no fixed
                ' importe and no percentage. Otherwise the price comes from CargarServicio.
                txtImporte.Enabled = Cls.Servicio.importe = 0 AndAlso Cls.Servicio.vPorcentajeAdic = 0
            End If
        Else
            Cls.Servicio = Nothing
            btnAceptar.Enabled = False
            If Not modoAbm Then pnlImporte.Enabled = False
        End If

        CargarServicio()
    End Sub

    Private Sub dgvServicios_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvServicios.DataBindingComplete
        ' Handles a filter that returns no rows. The form then clears the selected service instead
        ' of still showing the last one.
        If dgvServicios.RowCount = 0 Then
            Cls.Servicio = Nothing
            btnAceptar.Enabled = False
            If Not modoAbm Then pnlImporte.Enabled = False
            CargarServicio()
        End If
    End Sub

    Private Sub btnNuevo_Click(sender As Object, e As EventArgs) Handles btnNuevo.Click
        Cls.Servicio = Nothing
        Cls.Servicio.EstadoFila = "N"
        CargarServicio()
        Habilitar(True)
    End Sub

    Private Sub btnModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        Cls.Servicio.EstadoFila = "U"
        Habilitar(True)
        ' Saves the current price before editing, so btnGuardar can tell whether it changed.
        importeAnterior = Cls.Servicio.importe
    End Sub

    Private Sub btnBuscarCuenta_Click(sender As Object, e As EventArgs) Handles btnBuscarCuenta.Click
        Dim frmCta As New modCuentas.DlgCuenta(modEntities.ClsVariablesSesion.Instancia)
        If frmCta.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The account dialog returns the chosen account through its Tag.
            Cls.Servicio.Cuenta = frmCta.Tag

            If Cls.Servicio.Cuenta.id > 0 Then
                lblCuenta.Text = Cls.Servicio.Cuenta.id
                ToolTip1.SetToolTip(lblCuenta, Cls.Servicio.Cuenta.descripcion)
            Else
                lblCuenta.Text = "(Buscar...)"
                ToolTip1.SetToolTip(lblCuenta, "Seleccione una cuenta")
            End If
        End If
        frmCta.Dispose()
    End Sub

    Private Sub btnQuitarCuenta_Click(sender As Object, e As EventArgs) Handles btnQuitarCuenta.Click
        Cls.Servicio.Cuenta = Nothing

        If Cls.Servicio.Cuenta.id > 0 Then
            lblCuenta.Text = Cls.Servicio.Cuenta.id
            ToolTip1.SetToolTip(lblCuenta, Cls.Servicio.Cuenta.descripcion)
        Else
            lblCuenta.Text = "(Buscar...)"
            ToolTip1.SetToolTip(lblCuenta, "Seleccione una cuenta")
        End If
    End Sub

    Private Sub FrmServicios_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Escape closes the form in both modes.
            btnCancelar_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub txtDescripcion_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtDescripcion.Validating
        With DirectCast(sender, TextBox)
            ' A control inside a disabled panel reports Enabled as False. In selection mode
            ' pnlDatos is disabled, so this check does not block ValidateChildren.
            If .Enabled AndAlso .Text.Trim.Length = 0 Then
                ErrorProvider1.SetError(sender, "Indique el dato")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(sender, Nothing)
            End If
        End With
    End Sub

    Private Sub txtImporte_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtImporte.Validating
        With DirectCast(sender, TextBox)

            ' Text that is not numeric is forced to "0". In selection mode this then fails the
            ' check below; for example, "abc" becomes "0" and is rejected.
            If Not IsNumeric(.Text) Then .Text = "0"
            ' Maintenance mode accepts zero, so open-price services can be saved with no amount.
            If .Enabled AndAlso Not modoAbm AndAlso CDec(.Text) <= 0 Then
                ErrorProvider1.SetError(sender, "El importe debe ser mayor a cero")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(sender, Nothing)
            End If
        End With
    End Sub

    Private Sub txtImporte_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtImporte.KeyPress
        If e.KeyChar = Chr(13) And Not modoAbm Then
            ' The Cancel result of this call is ignored. btnAceptar checks the amount again before
            ' returning anything.
            Call txtImporte_Validating(sender, New System.ComponentModel.CancelEventArgs)
            Call btnAceptar_Click(Nothing, Nothing)
        Else
            ' Every other key, including Enter in maintenance mode, goes through contDecimal with
            ' a limit of two decimals, and the character it returns is used.
            e.KeyChar = modFunciones.FuncUtiles.contDecimal(sender, e.KeyChar, False, 2)
        End If
    End Sub

    Private Sub btnBuscarCuenta_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles btnQuitarCuenta.Validating, btnBuscarCuenta.Validating

    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Nothing is written unless every enabled control passes its Validating check.
        If ValidateChildren() Then
            Dim Idem As Boolean = False, ConPrecioCambiado As Boolean = False
            With Cls.Servicio
                .descripcion = txtDescripcion.Text
                .detalle = txtDetalle.Text
                .observacion = txtObservacion.Text
                .cuenta_id = .Cuenta.id

                'Cargamos la lista de tipos seleccionados
                .tipo = ""
                For Each _tipo In clbTipo.CheckedItems
                    .tipo &= _tipo & ","
                Next
                ' Removes the trailing comma. For example, checked items A and B build "A,B," and
                ' then become "A,B".
                If .tipo.Length > 0 Then .tipo = .tipo.Substring(0, .tipo.Length - 1)

                .aplicable = cbxAplicable.Text
                .importe = CDec(txtImporte.Text)
                ' A history row is due only for an existing service (id > 0) whose amount differs
                ' from the one captured at Modificar, and which is not marked deleted.
                ConPrecioCambiado = .id > 0 AndAlso importeAnterior <> .importe AndAlso .EstadoFila <> "D"
                .iva = cbxIva.Text

                ' A zero in the field leaves the stored waiting days as they were.
                If nudDiasCarencia.Value <> 0 Then
                    .vDiasCarenciaAdic = nudDiasCarencia.Value
                End If

                If .id > 0 Then
                    ' The contract question is asked only if the contrato_servicio table exists,
                    ' the service has contracts, and the price changed. Answering Yes sets Idem,
                    ' which is passed to PersistirServicio.
                    If modEntities.ClsEnumerados.Instancia.lstTables.Find(Function(x) x.name = "contrato_servicio") IsNot Nothing Then
                        If modEntities.contrato_servicio.getCantidad(.id, Cls.getConn) > 0 AndAlso importeAnterior <> .importe Then
                            If MessageBox.Show("¿Desea actualizar el precio a todos los Contratos vigentes existentes?", "Atencion", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                Idem = True
                            End If
                        End If
                    End If
                End If
            End With

            ' The transaction starts before the Try block. The service save and the history insert
            ' then commit together, or both roll back on any exception.
            Cls.IniciarTrn()
            Dim Exito As Boolean = False
            Try
                Cls.PersistirServicio(Idem)

                If ConPrecioCambiado Then
                    Dim HisPre As New modEntities.servicio_precio_historico()

                    HisPre.servicio_id = Cls.Servicio.id
                    ' The history row records the old price, with the session's date-time and
                    ' user, not the new amount.
                    HisPre.importe = importeAnterior
                    HisPre.fecha = modEntities.ClsVariablesSesion.Instancia.FechaHora
                    HisPre.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                    HisPre.EstadoFila = "N"

                    HisPre.Insert(Cls.getConn, Cls.gettrn)
                End If

                Cls.gettrn.Commit()
                Exito = True

            Catch ex As Exception
                Cls.gettrn.Rollback()
                MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message)
            End Try

            If Exito Then
                MessageBox.Show("Los datos se guardaron correctamente.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Refreshes the grid from the list and then leaves edit mode through the normal
                ' cancel path.
                Filtrar()
                btnCancel_Click(Nothing, Nothing)
            End If

        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Habilitar(False)
        ' Clears the service and reloads the fields from the current grid row, so unsaved edits in
        ' the form are discarded.
        Cls.Servicio = Nothing
        dgvServicios_SelectionChanged(Nothing, Nothing)
        txtBuscar.TextBox.SelectAll()
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Returns only a saved service (id > 0). A new, unsaved record cannot be picked.
        If ValidateChildren() AndAlso Cls.Servicio.id > 0 Then
            If Not modoAbm AndAlso CDec(txtImporte.Text) <= 0 Then
                ErrorProvider1.SetError(txtImporte, "El importe debe ser mayor a cero")
                If txtImporte.Enabled Then txtImporte.Focus()
            Else
                ' The amount and IVA typed here go onto the result of Clone, not onto Cls.Servicio
                ' itself.
                Dim NewRecord As modEntities.servicio = Cls.Servicio.Clone
                If Not modoAbm Then
                    NewRecord.importe = CDec(txtImporte.Text)
                    If cbxIva.Visible Then
                        NewRecord.iva = cbxIva.Text
                    Else
                        ' When the caller hid the IVA controls, the returned service has a rate of
                        ' 0, not its stored rate.
                        NewRecord.iva = 0
                    End If
                End If

                ' The caller reads the chosen service from Tag after seeing DialogResult OK.
                Me.Tag = NewRecord
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        End If

    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub dgvServicios_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvServicios.CellDoubleClick
        If Not modoAbm Then btnAceptar_Click(Nothing, Nothing)
    End Sub

    Private Sub dgvServicios_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvServicios.KeyDown
        If e.KeyCode = Keys.Enter Then
            dgvServicios_CellDoubleClick(Nothing, Nothing)
            ' Suppressing the key stops the grid from also moving to the next row on Enter.
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub dgvServicios_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvServicios.CellMouseDown
        ' A right-click makes the clicked cell current before the context menu opens, so the menu
        ' acts on that row. Clicks on headers, with index -1, are ignored.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then

            dgvServicios.CurrentCell = dgvServicios.Rows(e.RowIndex).Cells(e.ColumnIndex)
        End If
    End Sub

    Private Sub cmsServicios_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsServicios.Opening
        ' Price history is offered only in maintenance mode, for a service that has already been
        ' saved.
        btnHistorialPrecios.Enabled = modoAbm AndAlso Cls.Servicio IsNot Nothing AndAlso Cls.Servicio.id > 0
    End Sub
End Class
