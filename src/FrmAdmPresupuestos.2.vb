' Lists quotes (presupuestos) filtered by date range, branch and the client held in Cls, and shows
' the lines of the selected quote grouped by product in a second grid. A search loads
' Cls.lst_Presupuesto, rebinds the upper grid and then syncs the lower grid through the selection
' handler, so every action that changes data ends by searching again. Cls is the shared state:
' client, loaded list, current quote and the transaction used for deletion. Edit, duplicate,
' invoice and order actions open modal dialogs on a clone of the current quote. On OK they raise
' RefreshNeeded with a reason for the host. Text comparison makes string equality in this file
' case-insensitive, including the "SI" check and the characteristic type filters.
Option Compare Text

Imports modEntities
Imports modEntities.ClsMain
Imports modEntities.ClsEnumerados
Imports modEntities.FuncMostrar
Imports modEntities.ExtensionesLocales
Imports modEstilos
Imports modFunciones.FuncUtiles
Imports modPermisos
Imports modPermisos.ClsPermisos
Imports modVentas.ClsPresupuesto

Public Class FrmAdmPresupuestos
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared state for every handler: Cliente restricts searches and gates menu items,
    ''' lst_Presupuesto feeds the upper grid, and Presupuesto is the row last selected.
    ''' </summary>
    Public Cls As New ClsPresupuesto
    Dim ClsEst As New ClsEstilo(Nothing)
    ''' <summary>
    ''' Search range; it reaches the date pickers only through SetFechas.
    ''' </summary>
    Dim desde As Date
    Dim hasta As Date

    Sub New()
        InitializeComponent()
        desde = FechaHoy
        hasta = desde
    End Sub

    ''' <summary>
    ''' Every row will belong to this client, so the client column is hidden.
    ''' </summary>
    Sub New(ByVal unCliente As cliente)
        InitializeComponent()
        Cls.Cliente = unCliente
        colCliente.Visible = False
    End Sub

    ''' <summary>
    ''' Applies the dates and then runs the load logic directly, restyling the form and rebuilding
    ''' its combos.
    ''' </summary>
    Public Sub Iniciar(desde As Date, hasta As Date)
        SetFechas(desde, hasta)
        FrmAdmPresupuestos_Load(Me, Nothing)

    End Sub

    ''' <summary>
    ''' Returns the tab page; hot-key and tab logic reach the hosting form from it through FindForm.
    ''' </summary>
    Public ReadOnly Property Pestaña As TabPage
        Get
            Return tbpPresupuestos
        End Get
    End Property

    Public Sub RefrescarPresupuestos()
        btnBuscarPresup_Click(Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A date equal to Nothing (Date.MinValue) in the first argument switches to a default window:
    ''' Cls.FirstDay of today minus two months through Cls.LastDay of today plus one month. In that
    ''' case the second argument is ignored.
    ''' </summary>
    Private Sub SetFechas(ByVal de As Date, ByVal ha As Date)
        desde = de
        hasta = ha
        If desde = Nothing Then
            desde = Cls.FirstDay(FechaHoy.AddMonths(-2))
            hasta = Cls.LastDay(FechaHoy.AddMonths(1))
        End If
        dtpDesdePresup.Value = desde
        dtpHastaPresup.Value = hasta
    End Sub

    ''' <summary>
    ''' Narrows the pickers to the quote's own date, then searches with the quote as target so it is
    ''' added to the list if missing. It clears any selection and selects the row whose id matches,
    ''' stopping at the first match. If no row matches, the grid is left with nothing selected.
    ''' </summary>
    Public Sub UbicarPresupuesto(ByVal unPresupuesto As presupuesto)
        dtpDesdePresup.Value = unPresupuesto.fechahora
        dtpHastaPresup.Value = unPresupuesto.fechahora
        cbxSucursal.SelectedValue = 0
        btnBuscarPresup_Click(Nothing, Nothing, unPresupuesto)
        For Each row As DataGridViewRow In dgvPresupuestos.SelectedRows
            row.Selected = False
        Next
        dgvPresupuestos.CurrentCell = Nothing

        For Each row As DataGridViewRow In dgvPresupuestos.Rows
            If DirectCast(row.DataBoundItem, presupuesto).id = unPresupuesto.id Then
                row.Selected = True
                dgvPresupuestos.CurrentCell = row.Cells(DataGridViewTextBoxColumn3.Index)
                ' Called explicitly so the lines grid is loaded even when setting CurrentCell
                ' raises no selection event.
                dgvPresupuestos_SelectionChanged(Nothing, Nothing)
                Return
            End If
        Next
    End Sub

    Private Sub FrmAdmPresupuestos_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim gbn As String
        ClsEst.AplicarEstilo(Me)
        ColocarHotKeys(False)
        dgvPresupuestos.AutoGenerateColumns = False
        dgvPresLineas.AutoGenerateColumns = False
        btnEnviarPorMailPresup.Image = My.Resources.Resources.carta

        With cbxSucursal
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsEnumerados.Instancia.lst_SucursalConLogin
            .SelectedValue = ClsVariablesSesion.Instancia.Sucursal.id
        End With
        cbxAjustaAncho(cbxSucursal)

        ' When "new quote" is the only drop-down item, the split button becomes a plain button
        ' wired to the same handler. Clearing the items leaves the count at zero, so a second pass
        ' through Load does not append the text or add the handler again.
        If btnAgregarPresup.DropDownItems.Count = 1 AndAlso btnAgregarPresup.DropDownItems(0) Is btnPresupNuevo Then
            btnAgregarPresup.Text &= " " & btnPresupNuevo.Text
            AddHandler btnAgregarPresup.Click, AddressOf btnPresupNuevo_Click
            btnAgregarPresup.DropDownItems.Clear()
        End If

        colPresOrdenTrabajo.Visible = Cls.ManjeaOrdenTrabajo
        ' With no client on Cls the toolbar is hidden.
        If Cls.Cliente.id = 0 Then tsPresupuesto.Visible = False

        colBultos.Visible = False
        ' The setting is a comma-separated list of property names. With the default "m2 por
        ' CAJA,UNIDAD POR CAJA", a property named "UNIDAD POR CAJA" matches after lowercasing and
        ' the packages column is shown. Entries are not trimmed, so a space after a comma becomes
        ' part of the name.
        gbn = parametro.GetValor("PROPIEDAD BULTO", "m2 por CAJA,UNIDAD POR CAJA", "Indicar, separadas por coma, los nombres de las propiedades que permiten indicar la cantidad unitaria por cada bulto. Ej: m2 por CAJA,Metros por Rollo, etc.")
        Dim aplicaBulto As Boolean = False
        If Not String.IsNullOrWhiteSpace(gbn) Then
            If ClsEnumerados.Instancia.lst_Propiedad.Exists(Function(x) gbn.ToLower.Split(",").Contains(x.nombre.ToLower)) Then
                colBultos.Visible = True
            End If
        End If
        ' Any value other than "SI" shows quantities with no decimals.
        If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
            dgvPresLineas.Columns(colCantidad.Index).DefaultCellStyle.Format = "N0"
        End If

    End Sub
    Private Sub FrmAdmPresupuestos_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        tbcPestanias_SelectedIndexChanged(tbpPresupuestos.Parent, New EventArgs)
    End Sub

    ''' <summary>
    ''' Builds the status icon cell for each quote. Only the first matching status applies, in this
    ''' order: fully pending, partly assigned, assigned, expired. One icon is added for each
    ''' distinct mail-sent characteristic, and one tooltip line per mail record, newest first. With
    ''' no icons the empty image is used so the cell never holds Nothing.
    ''' </summary>
    Private Sub dgvPresupuestos_DataBindingComplete(sender As Object, e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvPresupuestos.DataBindingComplete
        Dim imagenes As List(Of Image)
        Dim t As String
        For Each row As DataGridViewRow In dgvPresupuestos.Rows
            imagenes = New List(Of Image)
            row.Cells(colPendiente.Index).ToolTipText = ""
            If DirectCast(row.DataBoundItem, presupuesto).vPendienteTotal Then
                imagenes.Add(My.Resources.Resources.presupuesto_nuevo)
                row.Cells(colPendiente.Index).ToolTipText = "Pendiente"
            ElseIf DirectCast(row.DataBoundItem, presupuesto).vAsignadoParcial Then
                imagenes.Add(My.Resources.Resources.presupuesto_parcial)
                row.Cells(colPendiente.Index).ToolTipText = "Pendiente"
            ElseIf DirectCast(row.DataBoundItem, presupuesto).vAsignado Then
                imagenes.Add(My.Resources.Resources.presupuesto_total)
                row.Cells(colPendiente.Index).ToolTipText = "Cargado en una Orden de Trabajo"
            ElseIf DirectCast(row.DataBoundItem, presupuesto).vVencido Then
                If presupuesto.vCaracteristicaVencimiento.vImagen(True, False) IsNot Nothing Then imagenes.Add(presupuesto.vCaracteristicaVencimiento.vImagen(True, False))
                row.Cells(colPendiente.Index).ToolTipText &= "Presupuesto vencido"
            End If
            If DirectCast(row.DataBoundItem, presupuesto).lst_PresupuestoCaracteristica.Exists(Function(x) x.Caracteristica.tipo = "PRESUPUESTO.MAIL_ENVIADO") Then
                For Each car As caracteristica In From carpre As presupuesto_caracteristica In DirectCast(row.DataBoundItem, presupuesto).lst_PresupuestoCaracteristica Where carpre.Caracteristica.tipo = "PRESUPUESTO.MAIL_ENVIADO" Group By carpre.caracteristica_id Into g = Group Select g.First.Caracteristica
                    If car.vImagen(True, False) IsNot Nothing Then imagenes.Add(car.vImagen(True, False))
                Next
                t = ""
                For Each pc As presupuesto_caracteristica In From car As presupuesto_caracteristica In DirectCast(row.DataBoundItem, presupuesto).lst_PresupuestoCaracteristica Where car.Caracteristica.tipo = "PRESUPUESTO.MAIL_ENVIADO" Order By car.fin Descending Select car
                    t = "Mail Enviado -> Usuario: " & pc.UsuarioInicio.usuario & " - Fecha: " & pc.fin & " - Obs: " & pc.observacion_inicio
                    row.Cells(colPendiente.Index).ToolTipText &= t & vbCrLf
                Next
            End If
            If imagenes.Count > 0 Then
                row.Cells(colPendiente.Index).Value = UnirImagenes(imagenes, 1)
            Else
                row.Cells(colPendiente.Index).Value = My.Resources.Resources.vacio
            End If
        Next
    End Sub
    ''' <summary>
    ''' Rows here are the anonymous grouped objects built in the selection handler, so the members
    ''' are read late-bound. A pending line shows the expiry icon when its quote has expired and the
    ''' new icon otherwise. A line that is not pending shows the partial icon.
    ''' </summary>
    Private Sub dgvPresLineas_DataBindingComplete(sender As Object, e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvPresLineas.DataBindingComplete
        Dim imagenes As List(Of Image)
        For Each row As DataGridViewRow In dgvPresLineas.Rows
            imagenes = New List(Of Image)
            row.Cells(colLinPendiente.Index).ToolTipText = ""
            If CBool(row.DataBoundItem.vPendiente) Then
                If CBool(row.DataBoundItem.presupuestoLinea.Presupuesto.vVencido) Then
                    If presupuesto.vCaracteristicaVencimiento.vImagen(True, False) IsNot Nothing Then imagenes.Add(presupuesto.vCaracteristicaVencimiento.vImagen(True, False))
                    row.Cells(colLinPendiente.Index).ToolTipText &= "Presupuesto vencido"
                Else
                    imagenes.Add(My.Resources.Resources.presupuesto_nuevo)
                    row.Cells(colLinPendiente.Index).ToolTipText = "Pendiente"
                End If
            Else
                imagenes.Add(My.Resources.Resources.presupuesto_parcial)
                row.Cells(colLinPendiente.Index).ToolTipText = "Cargado en una Orden de Trabajo"
            End If
            If imagenes.Count > 0 Then
                row.Cells(colLinPendiente.Index).Value = UnirImagenes(imagenes, 1)
            Else
                row.Cells(colLinPendiente.Index).Value = My.Resources.Resources.vacio
            End If
        Next
    End Sub

    ''' <summary>
    ''' With a target quote that has a positive id, the list is not reloaded; the quote is only
    ''' added if its id is not already present. Otherwise the list is reloaded from the pickers, the
    ''' branch combo and the client, vehicle and equipment on Cls. The grid is rebound sorted by
    ''' quote number, and the selection handler is called explicitly to refresh the lines grid.
    ''' </summary>
    Public Sub btnBuscarPresup_Click(sender As Object, e As EventArgs, Optional ByVal PresupuestoUbicar As presupuesto = Nothing) Handles btnBuscar.Click
        Cursor = Cursors.WaitCursor

        If PresupuestoUbicar IsNot Nothing AndAlso PresupuestoUbicar.id > 0 Then
            If Not Cls.lst_Presupuesto.Exists(Function(x) x.id = PresupuestoUbicar.id) Then Cls.lst_Presupuesto.Add(PresupuestoUbicar)
        Else
            Cls.CargarPresupuestos(dtpDesdePresup.Value, dtpHastaPresup.Value, Cls.Cliente, Cls.Vehiculo, Nothing, CInt(cbxSucursal.SelectedValue), Nothing, Nothing, Cls.Equipo, Nothing, Nothing)
        End If

        dgvPresupuestos.DataSource = New SortList(Of presupuesto)(Cls.lst_Presupuesto.OrderBy(Function(x) x.nro_presupuesto).ToList)
        Cursor = Cursors.Default
        dgvPresupuestos_SelectionChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Pressing Enter (character 13) in either date picker runs the search.
    ''' </summary>
    Private Sub dtpPresup_KeyPress(sender As Object, e As KeyPressEventArgs) Handles dtpHastaPresup.KeyPress, dtpDesdePresup.KeyPress
        If e.KeyChar = ChrW(13) Then btnBuscarPresup_Click(Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Copies the current row's quote into Cls.Presupuesto, which the menu and actions read.
    ''' </summary>
    Private Sub dgvPresupuestos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPresupuestos.SelectionChanged
        If dgvPresupuestos.CurrentRow IsNot Nothing Then
            Cls.Presupuesto = dgvPresupuestos.CurrentRow.DataBoundItem

        Else
            Cls.Presupuesto = Nothing

        End If

        ' Lines are ordered by vOrdenAdic and grouped by product id plus description. Quantity,
        ' packages and line total are summed, while price, discount and pending state come from
        ' the first line. For example, two lines of the same product and description with
        ' quantities 2 and 3 and totals 20 and 30 show as one row with quantity 5 and total 50.
        dgvPresLineas.DataSource = (From pl As presupuesto_linea In Cls.Presupuesto.lstPresupuestoLinea Order By pl.vOrdenAdic
                                    Group pl By producto = pl.producto_id, pl.descripcion Into Group
                                    Select vPendiente = Group.First.vPendiente,
                                           presupuestoLinea = Group.First,
                                           cantidad = Group.Sum(Function(x) x.cantidad),
                                           v_Codigo = Group.First.v_Codigo,
                                           vDescripcionAmbas = Group.First.vDescripcionAmbas,
                                           vCantBultos = Group.Sum(Function(x) x.vCantBultos),
                                           precio = Group.First.precio,
                                           vDescuentoUnitario = Group.First.vDescuentoUnitario,
                                           vTotalLinea = Group.Sum(Function(x) x.vTotalLinea)).ToList
    End Sub

    ''' <summary>
    ''' MdiParent is cleared because a form with an MDI parent cannot be shown modally. A refresh
    ''' happens only when the dialog returns OK.
    ''' </summary>
    Protected Overridable Sub btnPresupNuevo_Click(sender As Object, e As EventArgs) Handles btnPresupNuevo.Click
        Dim frm As Form = loadMForm(New FrmFacturaExistencia(Cls.Cliente, False, "PRESUPUESTO"))
        frm.MdiParent = Nothing
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            btnBuscarPresup_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(MotivoRefresh.Cobrado)
        End If
    End Sub
    ''' <summary>
    ''' Evaluated each time the menu opens; with no current row the menu is cancelled. Modify and
    ''' prefactura are enabled only for a pending quote that has no prefactura or whose prefactura
    ''' is cancelled. Duplicate and prefactura need a client either on Cls or on the quote itself.
    ''' The order item's visibility is only set when a client is present.
    ''' </summary>
    Private Sub cmsPresupuesto_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPresupuesto.Opening
        If dgvPresupuestos.CurrentRow Is Nothing Then
            e.Cancel = True
        Else
            btnModificar.Enabled = Cls.Presupuesto.vPendiente And (Cls.Presupuesto.prefactura_id = 0 Or Cls.Presupuesto.Prefactura.v_estaAnulada)
            If Cls.Cliente.id = 0 AndAlso Cls.Presupuesto.Cliente.id = 0 Then
                btnDuplicar.Enabled = False
                btnCargarPrefactura.Enabled = False
            Else
                btnDuplicar.Enabled = True
                btnCargarPrefactura.Enabled = Cls.Presupuesto.vPendiente And (Cls.Presupuesto.prefactura_id = 0 Or Cls.Presupuesto.Prefactura.v_estaAnulada)
                btnCargarPedido.Visible = ClsPermisos.getPermisoForm(New FrmPedido)
            End If

            Dim msg As String = ""
            ' Any reason deletion is refused is shown as the tooltip.
            btnEliminarPresupuesto.Enabled = Cls.SePuedeEliminar(msg)
            btnEliminarPresupuesto.ToolTipText = msg

        End If
    End Sub

    ''' <summary>
    ''' Checks SePuedeEliminar again before acting, then asks for confirmation with No as the
    ''' default, then checks authorization. Deletion runs inside a transaction from Cls: commit on
    ''' success, rollback and an error message on any exception. The ok flag keeps the success
    ''' message, refresh and event until after the commit.
    ''' </summary>
    Protected Overridable Sub btnEliminarPresupuesto_Click(sender As Object, e As EventArgs) Handles btnEliminarPresupuesto.Click
        If dgvPresupuestos.CurrentRow Is Nothing OrElse Cls.Presupuesto Is Nothing OrElse Cls.Presupuesto.id = 0 Then Exit Sub
        Dim msg As String = ""
        If Not Cls.SePuedeEliminar(msg) Then
            MessageBox.Show(msg, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If Not MessageBox.Show("¿Está seguro de que desea eliminar el presupuesto " & Cls.Presupuesto.nro_presupuesto & "? Requiere autorización." & vbNewLine &
                               "Esta acción no se puede deshacer.", "Atención",
                           MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then Exit Sub
        If Not ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ELIMINAR PRESUPUESTO", True, "", "Permite eliminar un presupuesto que aún no fue facturado ni asignado a una orden.") Then Exit Sub

        Dim ok As Boolean = False
        Cls.IniciarTrn()
        Try
            Cls.EliminarPresupuesto()
            Cls.gettrn.Commit()
            ok = True
        Catch ex As Exception
            Cls.gettrn.Rollback()
            MessageBox.Show("No se pudo eliminar el presupuesto." & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        If ok Then
            MessageBox.Show("El presupuesto se ha eliminado con éxito.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
            btnBuscarPresup_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(MotivoRefresh.Eliminado)
        End If
    End Sub

    ''' <summary>
    ''' Shared by reprint and mail; sending by mail is chosen when the sender is the mail button.
    ''' The search afterwards refreshes the status icons.
    ''' </summary>
    Private Sub btnReimprimirPresupuesto_Click(sender As Object, e As EventArgs) Handles btnReimprimirPresupuesto.Click, btnEnviarPorMailPresup.Click
        Cls.ImprimirPresupuestoConfigurado(tbpPresupuestos.FindForm, sender Is btnEnviarPorMailPresup, True)
        btnBuscarPresup_Click(Nothing, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Requires authorization. The dialog works on a clone, so the bound quote changes only through
    ''' the search that follows OK.
    ''' </summary>
    Protected Overridable Sub btnPresupModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        If Not ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR PRESUPUESTO", True, "", "Creado dinamicamente, agregar descripcion") Then Exit Sub
        Dim frm As Form = loadMForm(New FrmFacturaExistencia(Cls.Presupuesto.Clone, False, True, False))
        frm.MdiParent = Nothing
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            btnBuscarPresup_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(MotivoRefresh.Modificado)
        End If
    End Sub
    ''' <summary>
    ''' Same flow as modify but without an authorization check, and it reports the Cobrado reason.
    ''' </summary>
    Protected Overridable Sub btnPresupDuplicar_Click(sender As Object, e As EventArgs) Handles btnDuplicar.Click
        Dim frm As Form = loadMForm(New FrmFacturaExistencia(Cls.Presupuesto.Clone, True, True, False))
        frm.MdiParent = Nothing
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            btnBuscarPresup_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(MotivoRefresh.Cobrado)
        End If
    End Sub

    Friend Sub IniciarHotKey()
        ClsEst.ManejarKeyDown(tbpPresupuestos.FindForm, True)
    End Sub

    ''' <summary>
    ''' From Load only the "new" hot key is registered. With agregarTodo the form's key handling and
    ''' the basic hot keys are enabled as well.
    ''' </summary>
    Private Sub ColocarHotKeys(ByVal agregarTodo As Boolean)
        If agregarTodo Then
            ClsEst.ManejarKeyDown(tbpPresupuestos.FindForm, True)
            ClsEst.HotKeysBasicas(tbpPresupuestos, tbpPresupuestos.FindForm)

        End If
        ClsEst.AddHotKey(tbpPresupuestos.FindForm, btnPresupNuevo, "NUEVO", "Nuevo Presupuesto")
    End Sub
    ''' <summary>
    ''' Turns off key handling for the form; registered hot keys are left in place.
    ''' </summary>
    Private Sub QuitarHotKeys()
        ClsEst.ManejarKeyDown(tbpPresupuestos.FindForm, False)
    End Sub
    ''' <summary>
    ''' Handles grid data errors by doing nothing, which stops the grid's default error dialog.
    ''' </summary>
    Private Sub dgvPresupuestos_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvPresupuestos.DataError
        Dim x = 2
    End Sub

    Private Sub btnCargarFactura_Click(sender As Object, e As EventArgs) Handles btnCargarFactura.Click, CargarFacturaPruebaToolStripMenuItem.Click
        ' The invoice button passes True for the second argument; the test menu item passes False.
        Dim soloImprimir As Boolean = sender.Equals(btnCargarFactura)
        With loadMForm(New FrmFacturaExistencia(Cls.Presupuesto.Clone, soloImprimir, "FACTURA", Nothing))
            .MdiParent = Nothing
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                btnBuscarPresup_Click(Nothing, Nothing, Nothing)
                RaiseEvent RefreshNeeded(MotivoRefresh.Modificado)
            End If
        End With
    End Sub

    Private Sub btnCargarPrefactura_Click(sender As Object, e As EventArgs) Handles btnCargarPrefactura.Click
        With loadMForm(New FrmFacturaExistencia(Cls.Presupuesto.Clone, False, "PREFACTURA", Nothing))
            .MdiParent = Nothing
            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                btnBuscarPresup_Click(Nothing, Nothing, Nothing)
                RaiseEvent RefreshNeeded(MotivoRefresh.Modificado)
            End If
        End With
    End Sub
    Private Sub btnCargarPedido_Click(sender As Object, e As EventArgs) Handles btnCargarPedido.Click
        Dim frm As Form = loadMForm(New FrmPedido(Cls.Presupuesto))
        frm.MdiParent = Nothing
        If frm.ShowDialog = DialogResult.OK Then
            btnBuscarPresup_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(MotivoRefresh.Modificado)
        End If
    End Sub

    ''' <summary>
    ''' Selecting the quotes tab reloads the list and enables hot keys, and leaving it disables
    ''' them. Shown calls this with the tab's parent so the list loads on first display.
    ''' </summary>
    Public Sub tbcPestanias_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles tbcPestanias.SelectedIndexChanged
        If CType(tbpPresupuestos.Parent, TabControl).SelectedTab Is tbpPresupuestos Then
            RefrescarPresupuestos()
            ColocarHotKeys(True)
        Else
            QuitarHotKeys()
        End If
    End Sub

    ''' <summary>
    ''' Raised only after a dialog returns OK or a deletion commits, carrying the kind of change.
    ''' </summary>
    Public Event RefreshNeeded(ByVal motivo As MotivoRefresh)
End Class
