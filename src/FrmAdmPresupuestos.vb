' Lists quotes for a date range and branch, and launches the dialogs that create, modify,
' duplicate, delete, invoice, pre-invoice or order them. Cls holds the shared state: the loaded
' list, the current quote and the optional client and filters. dgvPresupuestos_SelectionChanged
' sets Cls.Presupuesto, and the context menu and every action read it from there. When a dialog
' returns OK, the list reloads through btnBuscarPresup_Click and RefreshNeeded is raised. Option
' Compare Text makes the "=" string tests below ignore case, so "si" matches "SI".
Option Compare Text
Imports modEntities
Imports modServicios.ClsServicios
Imports modStock.ClsProductoStock
Imports modFunciones.FuncUtiles
Imports modPermisos.ClsPermisos
Imports modFiscal.ClsFiscal
Imports modEstilos
Imports modReportes.ClsReportes
Imports modRecursos
Imports Newtonsoft.Json
Public Class FrmAdmPresupuestos

    ''' <summary>
    ''' Public so callers can set Cliente, Vehiculo or Equipo, which btnBuscarPresup_Click passes to
    ''' CargarPresupuestos as filters.
    ''' </summary>
    Public Cls As New ClsPresupuesto
    Dim ClsEst As New ClsEstilo

    ''' <summary>
    ''' The client constructor leaves both at the Date default, which equals Nothing, so SetFechas
    ''' falls back to its wide default range.
    ''' </summary>
    Dim desde, hasta As Date
    Sub New()
        InitializeComponent()
        desde = ClsMain.FechaHoy
        hasta = desde
    End Sub
    ''' <summary>
    ''' The client becomes a filter for CargarPresupuestos, and the Load handler shows tsPresupuesto
    ''' only when its id is not 0.
    ''' </summary>
    Sub New(ByVal Cliente As cliente)
        InitializeComponent()
        Cls.Cliente = Cliente
        colCliente.Visible = False
    End Sub

    ''' <summary>
    ''' Raised only after a dialog returns OK or a delete commits, with the reason (Nuevo, Modificar
    ''' or Eliminar).
    ''' </summary>
    Public Event RefreshNeeded(ByVal motivo As ClsEnumerados.MotivoRefresh)

    ''' <summary>
    ''' Sets the dates before running the Load handler directly, so the same setup happens when only
    ''' the tab page from Pestaña is hosted.
    ''' </summary>
    Public Sub Iniciar(desde As Date, hasta As Date)
        SetFechas(desde, hasta)
        FrmAdmPresupuestos_Load(Me, Nothing)
    End Sub

    Public ReadOnly Property Pestaña As TabPage
        Get
            Return tbpPresupuestos
        End Get
    End Property

    ''' <summary>
    ''' Passing Nothing as the quote forces a full reload with the current pickers and branch.
    ''' </summary>
    Sub RefrescarPresupuestos()
        btnBuscarPresup_Click(Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' If de is the Date default, the range becomes Cls.FirstDay of today minus two months through
    ''' Cls.LastDay of today plus one month, and ha is ignored.
    ''' </summary>
    Private Sub SetFechas(ByVal de As Date, ByVal ha As Date)
        desde = de
        hasta = ha
        If desde = Nothing Then
            desde = Cls.FirstDay(ClsMain.FechaHoy.AddMonths(-2))
            hasta = Cls.LastDay(ClsMain.FechaHoy.AddMonths(1))
        End If
        dtpDesdePresup.Value = desde
        dtpHastaPresup.Value = hasta
    End Sub

    ''' <summary>
    ''' Passing the quote makes btnBuscarPresup_Click append it to Cls.lst_Presupuesto instead of
    ''' querying. The pickers only show its date.
    ''' </summary>
    Public Sub UbicarPresupuesto(ByVal unPresupuesto As presupuesto)
        dtpDesdePresup.Value = unPresupuesto.fechahora
        dtpHastaPresup.Value = unPresupuesto.fechahora
        cbxSucursal.SelectedValue = 0
        btnBuscarPresup_Click(Nothing, Nothing, unPresupuesto)
        ' Selection is cleared first, so if no row matches the id, nothing is left selected.
        For Each r As DataGridViewRow In dgvPresupuestos.SelectedRows
            r.Selected = False
        Next
        dgvPresupuestos.CurrentCell = Nothing
        For Each r As DataGridViewRow In dgvPresupuestos.Rows
            If CType(r.DataBoundItem, presupuesto).id = unPresupuesto.id Then
                r.Selected = True
                ' Setting CurrentCell makes this row CurrentRow, which
                ' dgvPresupuestos_SelectionChanged reads. It is then called explicitly so
                ' Cls.Presupuesto and the lines grid follow.
                dgvPresupuestos.CurrentCell = r.Cells(DataGridViewTextBoxColumn3.Index)
                dgvPresupuestos_SelectionChanged(Nothing, Nothing)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Hotkeys are placed with False here, so only the NUEVO key is registered. Key handling is
    ''' turned on later, when the tab is selected.
    ''' </summary>
    Private Sub FrmAdmPresupuestos_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ClsEst.AplicarEstilo(Me, False)
        ColocarHotKeys(False)
        dgvPresupuestos.AutoGenerateColumns = False
        dgvPresLineas.AutoGenerateColumns = False

        btnEnviarPorMailPresup.Image = My.Resources.Resources.carta

        With cbxSucursal
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsEnumerados.Instancia.lst_SucursalConLogin(False, False, False)
            .SelectedValue = ClsVariablesSesion.Instancia.Sucursal.id
            cbxAjustaAncho(cbxSucursal)
        End With

        'Deshabilito el botón + si tiene una sola subopción.- 25032019
        If btnAgregarPresup.DropDownItems.Count = 1 AndAlso btnAgregarPresup.DropDownItems(0) Is btnPresupNuevo Then
            ' With btnPresupNuevo as the only item, the button itself opens a new quote and its
            ' label gets that item's text appended.
            With btnAgregarPresup
                .Text &= " " & btnPresupNuevo.Text
                AddHandler btnAgregarPresup.Click, AddressOf btnPresupNuevo_Click
                .DropDownItems.Clear()
            End With
        End If

        colPresOrdenTrabajo.Visible = Cls.ManjeaOrdenTrabajo
        ' Without a client (id 0), the toolstrip is hidden.
        If Cls.Cliente.id = 0 Then tsPresupuesto.Visible = False

        colBultos.Visible = False
        dgvPresLineas.Columns(colCantidad.Index).DefaultCellStyle.Format = "N2"

        'Columna con el Bulto.-
        Dim vClaseXBulto As String = parametro.GetValor("PROPIEDAD BULTO", "m2 por CAJA,UNIDAD POR CAJA", "Indicar, separadas por coma, los nombres de las propiedades que permiten indicar la cantidad unitaria por cada bulto. Ej: m2 por CAJA,Metros por Rollo, etc.")
        ' The parameter value is lowercased and split on commas without trimming, so a space after
        ' a comma becomes part of the name. The column appears if any property name, lowercased,
        ' equals one entry.
        If Not String.IsNullOrWhiteSpace(vClaseXBulto) Then
            If ClsEnumerados.Instancia.lst_Propiedad.Exists(Function(x) vClaseXBulto.ToLower.Split(",").Contains(x.nombre.ToLower)) Then
                colBultos.Visible = True
            End If
        End If

        If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
            dgvPresLineas.Columns(colCantidad.Index).DefaultCellStyle.Format = "N0"
        End If
    End Sub

    Private Sub FrmAdmPresupuestos_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        tbcPestanias_SelectedIndexChanged(tbpPresupuestos.Parent, New EventArgs)
    End Sub

#Region "Presupuestos"

    ''' <summary>
    ''' Each row gets at most one status icon, chosen in this priority: fully pending, partially
    ''' assigned, assigned, then expired. Next come the mail-sent icons. UnirImagenes joins all the
    ''' icons, and the vacio image is used when there are none.
    ''' </summary>
    Private Sub dgvPresupuestos_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPresupuestos.DataBindingComplete
        For Each row As DataGridViewRow In dgvPresupuestos.Rows
            Dim lstPendiente As New List(Of Image)
            row.Cells(colPendiente.Index).ToolTipText = ""
            If CType(row.DataBoundItem, presupuesto).vPendienteTotal Then
                lstPendiente.Add(My.Resources.Resources.presupuesto_nuevo)
                row.Cells(colPendiente.Index).ToolTipText = "Pendiente"
            Else
                If CType(row.DataBoundItem, presupuesto).vAsignadoParcial Then
                    lstPendiente.Add(My.Resources.Resources.presupuesto_parcial)
                    row.Cells(colPendiente.Index).ToolTipText = "Pendiente"
                Else
                    ' An assigned quote never shows the expiry icon, because that check is only
                    ' reached when vAsignado is false.
                    If CType(row.DataBoundItem, presupuesto).vAsignado Then 'Ojo: vAsignado significa que no es PendienteTotal (o sea, no esta vacio), y vAsignadoCompleto significa que no es PendienteTotal ni Parcial
                        lstPendiente.Add(My.Resources.Resources.presupuesto_total)
                        row.Cells(colPendiente.Index).ToolTipText = "Cargado en una Orden de Trabajo"
                    Else
                        If CType(row.DataBoundItem, presupuesto).vVencido Then
                            If presupuesto.vCaracteristicaVencimiento.vImagen(True, False) IsNot Nothing Then lstPendiente.Add(presupuesto.vCaracteristicaVencimiento.vImagen(True, False))
                            row.Cells(colPendiente.Index).ToolTipText &= "Presupuesto vencido"
                        End If
                    End If
                End If
            End If

            'ENVIO DE MAIL
            If CType(row.DataBoundItem, presupuesto).lst_PresupuestoCaracteristica.Exists(Function(x) x.Caracteristica.tipo = "PRESUPUESTO.MAIL_ENVIADO") Then
                ' Grouping by caracteristica_id gives one icon per distinct characteristic. For
                ' example, two mails recorded with the same characteristic show one icon.
                For Each uncaracteristica As caracteristica In From car In CType(row.DataBoundItem, presupuesto).lst_PresupuestoCaracteristica
                                                                Where car.Caracteristica.tipo = "PRESUPUESTO.MAIL_ENVIADO"
                                                                Group car By car.caracteristica_id Into Group
                                                                Select Group.First.Caracteristica
                    If uncaracteristica.vImagen(True, False) IsNot Nothing Then lstPendiente.Add(uncaracteristica.vImagen(True, False))
                Next

                Dim sTooltip As String = ""
                ' Unlike the icons, every mail record adds a tooltip line, newest fin first, so
                ' those two mails give two lines.
                For Each ucaracteristica As presupuesto_caracteristica In From car In CType(row.DataBoundItem, presupuesto).lst_PresupuestoCaracteristica
                                                                          Where car.Caracteristica.tipo = "PRESUPUESTO.MAIL_ENVIADO"
                                                                          Order By car.fin Descending
                                                                          Select car
                    sTooltip = "Mail Enviado -> Usuario: " & ucaracteristica.UsuarioInicio.usuario & " - Fecha: " & ucaracteristica.fin & " - Obs: " & ucaracteristica.observacion_inicio
                    row.Cells(colPendiente.Index).ToolTipText &= sTooltip & vbNewLine
                Next
            End If

            If lstPendiente.Count > 0 Then
                row.Cells(colPendiente.Index).Value = UnirImagenes(lstPendiente, 1)
            Else
                row.Cells(colPendiente.Index).Value = My.Resources.Resources.vacio
            End If
        Next
    End Sub

    ''' <summary>
    ''' The rows are the anonymous objects built in dgvPresupuestos_SelectionChanged and are read
    ''' late-bound. The names vPendiente and presupuestoLinea must stay as projected there.
    ''' </summary>
    Private Sub dgvPresLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPresLineas.DataBindingComplete
        For Each row As DataGridViewRow In dgvPresLineas.Rows
            Dim lstPendiente As New List(Of Image)
            row.Cells(colLinPendiente.Index).ToolTipText = ""
            ' A pending line shows the expiry icon if its quote is expired, otherwise the new
            ' icon. A line that is not pending always shows the partial icon.
            If CBool(row.DataBoundItem.vPendiente) Then
                If CBool(row.DataBoundItem.presupuestoLinea.Presupuesto.vVencido) Then
                    If presupuesto.vCaracteristicaVencimiento.vImagen(True, False) IsNot Nothing Then lstPendiente.Add(presupuesto.vCaracteristicaVencimiento.vImagen(True, False))
                    row.Cells(colLinPendiente.Index).ToolTipText &= "Presupuesto vencido"
                Else
                    lstPendiente.Add(My.Resources.Resources.presupuesto_nuevo)
                    row.Cells(colLinPendiente.Index).ToolTipText = "Pendiente"
                End If
            Else
                lstPendiente.Add(My.Resources.Resources.presupuesto_parcial)
                row.Cells(colLinPendiente.Index).ToolTipText = "Cargado en una Orden de Trabajo"
            End If

            If lstPendiente.Count > 0 Then
                row.Cells(colLinPendiente.Index).Value = UnirImagenes(lstPendiente, 1)
            Else
                row.Cells(colLinPendiente.Index).Value = My.Resources.Resources.vacio
            End If
        Next
    End Sub

    ''' <summary>
    ''' With a saved quote (id &gt; 0), it is appended only if its id is missing and nothing is
    ''' queried. Otherwise the list is reloaded from the pickers, branch and Cls filters.
    ''' </summary>
    Sub btnBuscarPresup_Click(sender As System.Object, e As System.EventArgs, Optional PresupuestoUbicar As presupuesto = Nothing) Handles btnBuscar.Click
        Me.Cursor = Cursors.WaitCursor

        If PresupuestoUbicar IsNot Nothing AndAlso PresupuestoUbicar.id > 0 Then
            'Actualizo un presupuesto puntal... se supone que es uno creado recientemente.
            If Not Cls.lst_Presupuesto.Exists(Function(x) x.id = PresupuestoUbicar.id) Then
                Cls.lst_Presupuesto.Add(PresupuestoUbicar)
            End If
        Else
            'Refresco todos los presupuestos.
            Cls.CargarPresupuestos(dtpDesdePresup.Value, dtpHastaPresup.Value, Cls.Cliente, Cls.Vehiculo, Nothing, CInt(cbxSucursal.SelectedValue), Nothing, Nothing, Cls.Equipo, Nothing, Nothing)
        End If

        ' Each search binds a new SortList ordered by nro_presupuesto, which raises
        ' DataBindingComplete and redraws the status icons.
        dgvPresupuestos.DataSource = New SortList(Of presupuesto)((From x As presupuesto In Cls.lst_Presupuesto Order By x.nro_presupuesto).ToList)

        Me.Cursor = Cursors.Default

        ' Called explicitly so Cls.Presupuesto and the lines grid match whichever row is current
        ' after rebinding.
        dgvPresupuestos_SelectionChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Enter in either date picker runs the same full search as the button.
    ''' </summary>
    Private Sub dtpPresup_KeyPress(sender As Object, e As KeyPressEventArgs) Handles dtpHastaPresup.KeyPress, dtpDesdePresup.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then btnBuscarPresup_Click(Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' With no current row, Cls.Presupuesto becomes Nothing and the lines grid is emptied, so later
    ''' actions must check for that.
    ''' </summary>
    Private Sub dgvPresupuestos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPresupuestos.SelectionChanged
        If dgvPresupuestos.CurrentRow IsNot Nothing Then
            Cls.Presupuesto = CType(dgvPresupuestos.CurrentRow.DataBoundItem, presupuesto)
        Else
            Cls.Presupuesto = Nothing
        End If
        If Cls.Presupuesto Is Nothing Then
            dgvPresLineas.DataSource = Nothing
            Exit Sub
        End If
        ' Lines are ordered by vOrdenAdic, then grouped by producto_id and descripcion. cantidad,
        ' vCantBultos and vTotalLinea are summed, and the other fields come from the first line.
        ' For example, lines of 2 and 3 units with totals 20 and 30 show as one row of 5 units,
        ' total 50, at the first line's price.
        dgvPresLineas.DataSource = (From pl As presupuesto_linea In Cls.Presupuesto.lstPresupuestoLinea.OrderBy(Function(x) x.vOrdenAdic).ToList
                               Group By pl.producto_id, pl.descripcion
                               Into Group
                               Select vPendiente = Group.First.vPendiente, Group.First.presupuestoLinea, cantidad = Group.Sum(Function(x) x.cantidad), Group.First.v_Codigo, Group.First.vDescripcionAmbas, vCantBultos = Group.Sum(Function(x) x.vCantBultos), Group.First.precio, Group.First.vDescuentoUnitario, Group.First.vDescuentoMostrar, vTotalLinea = Group.Sum(Function(x) x.vTotalLinea)).ToList

    End Sub

    ''' <summary>
    ''' MdiParent is cleared because WinForms cannot show an MDI child modally.
    ''' </summary>
    Protected Overridable Sub btnPresupNuevo_Click(sender As Object, e As EventArgs) Handles btnPresupNuevo.Click
        Dim frmPres As Form = loadMForm(New FrmFacturaExistencia(Cls.Cliente, False, "PRESUPUESTO"))
        frmPres.MdiParent = Nothing
        If frmPres.ShowDialog = DialogResult.OK Then
            btnBuscarPresup_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.Nuevo)
        End If
    End Sub

    ''' <summary>
    ''' The menu does not open without a current row. Modify and prefactura need a pending quote
    ''' with no prefactura or an annulled one. Duplicate and prefactura are disabled when neither
    ''' the form's client nor the quote's client has an id. Invoicing needs a quote not yet invoiced.
    ''' </summary>
    Private Sub cmsPresupuesto_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPresupuesto.Opening
        If dgvPresupuestos.CurrentRow Is Nothing Then
            e.Cancel = True
            Exit Sub
        End If

        ' Both Modificar and the pre-invoice item need a pending quote whose pre-invoice is absent
        ' (id 0) or annulled.
        btnModificar.Enabled = Cls.Presupuesto.vPendiente And (Cls.Presupuesto.prefactura_id = 0 Or Cls.Presupuesto.Prefactura.v_estaAnulada)
        btnCargarFactura.Enabled = Cls.Presupuesto.v_NoFacturado
        CargarFacturaPruebaToolStripMenuItem.Enabled = btnCargarFactura.Enabled
        If Cls.Cliente.id = 0 AndAlso Cls.Presupuesto.Cliente.id = 0 Then
            btnDuplicar.Enabled = False
            btnCargarPrefactura.Enabled = False
        Else
            btnDuplicar.Enabled = True
            btnCargarPrefactura.Enabled = (Cls.Presupuesto.vPendiente And (Cls.Presupuesto.prefactura_id = 0 Or Cls.Presupuesto.Prefactura.v_estaAnulada))
            ' Order visibility depends on the user's permission for FrmPedido, checked with a new
            ' instance.
            btnCargarPedido.Visible = getPermisoForm(New FrmPedido)
        End If

        Dim motivo As String = ""
        ' SePuedeEliminar fills motivo, which becomes the tooltip that explains why the item is
        ' disabled.
        btnEliminarPresupuesto.Enabled = Cls.SePuedeEliminar(motivo)
        btnEliminarPresupuesto.ToolTipText = motivo
    End Sub


    Protected Overridable Sub btnEliminarPresupuesto_Click(sender As Object, e As EventArgs) Handles btnEliminarPresupuesto.Click
        Dim mensaje As String = ""
        ' Unsaved quotes (id 0) and the no-selection case are ignored silently.
        If dgvPresupuestos.CurrentRow Is Nothing OrElse Cls.Presupuesto Is Nothing OrElse Cls.Presupuesto.id = 0 Then Exit Sub

        If Not Cls.SePuedeEliminar(mensaje) Then MessageBox.Show(mensaje, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub

        ' The confirmation defaults to No. Authorization is only asked after the user says Yes.
        If MessageBox.Show("¿Está seguro de que desea eliminar el presupuesto " & Cls.Presupuesto.nro_presupuesto & "? Requiere autorización." & vbNewLine & "Esta acción no se puede deshacer.", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            If EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ELIMINAR PRESUPUESTO", True, "", "Permite eliminar un presupuesto que aún no fue facturado ni asignado a una orden.") Then
                Dim bEliminado As Boolean = False
                ' The transaction opens only after authorization, so cancelling at either prompt
                ' leaves nothing to roll back.
                Cls.IniciarTrn()

                Try
                    Cls.EliminarPresupuesto()
                    Cls.gettrn.Commit()
                    bEliminado = True
                Catch ex As Exception
                    Cls.gettrn.Rollback()
                    MessageBox.Show("No se pudo eliminar el presupuesto." & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

                ' The list reloads and RefreshNeeded is raised only when the commit succeeded. A
                ' rollback leaves the list as it was.
                If bEliminado Then
                    MessageBox.Show("El presupuesto se ha eliminado con éxito.", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    btnBuscarPresup_Click(Nothing, Nothing, Nothing)
                    RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.Eliminar)
                End If
            End If
        End If
    End Sub

    '********************************GENERAR PDF
    Private Sub btnReimprimirPresupuesto_Click(sender As Object, e As EventArgs) Handles btnReimprimirPresupuesto.Click, btnEnviarPorMailPresup.Click
        ' Reprint and mail share this handler. The second argument is True only when the mail
        ' button was clicked. The list then reloads so the status column is redrawn from fresh
        ' data.
        Cls.ImprimirPresupuestoConfigurado(tbpPresupuestos.FindForm, sender Is btnEnviarPorMailPresup, True)
        btnBuscarPresup_Click(Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Modifying needs the MODIFICAR PRESUPUESTO authorization. Duplicating below asks for none.
    ''' </summary>
    Protected Overridable Sub btnPresupModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        If EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR PRESUPUESTO", True, "", "Creado dinamicamente, agregar descripcion") Then
            Dim frmPres As Form = loadMForm(New FrmFacturaExistencia(Cls.Presupuesto.Clone, False, True, False)) 'Envio una copia para mantener desvinculada la instancia original.
            frmPres.MdiParent = Nothing
            If frmPres.ShowDialog = DialogResult.OK Then
                btnBuscarPresup_Click(Nothing, Nothing, Nothing)
                RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.Modificar)
            End If
        End If
    End Sub

    Protected Overridable Sub btnPresupDuplicar_Click(sender As Object, e As EventArgs) Handles btnDuplicar.Click
        Dim frmPres As Form = loadMForm(New FrmFacturaExistencia(Cls.Presupuesto.Clone, True, True, False)) 'Envio una copia para mantener desvinculada la instancia original.
        frmPres.MdiParent = Nothing
        If frmPres.ShowDialog = DialogResult.OK Then
            btnBuscarPresup_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.Nuevo)
        End If
    End Sub

    ''' <summary>
    ''' Hotkeys go through tbpPresupuestos.FindForm, so they attach to whichever form currently
    ''' hosts the tab page.
    ''' </summary>
    Friend Sub IniciarHotKey()
        ClsEst.ManejarKeyDown(tbpPresupuestos.FindForm, True)
    End Sub
    ''' <summary>
    ''' With True, key handling and the basic hotkeys are added on top of the NUEVO key, which is
    ''' registered on every call.
    ''' </summary>
    Private Sub ColocarHotKeys(ByVal agregarTodo As Boolean)
        If agregarTodo Then
            ClsEst.ManejarKeyDown(tbpPresupuestos.FindForm, True)
            ClsEst.HotKeysBasicas(tbpPresupuestos, tbpPresupuestos.FindForm)
        End If
        ClsEst.AddHotKey(tbpPresupuestos.FindForm, btnPresupNuevo, "NUEVO", "Nuevo Presupuesto")
    End Sub
    ''' <summary>
    ''' Only key handling is turned off. The NUEVO registration stays in place for the next
    ''' selection.
    ''' </summary>
    Private Sub QuitarHotKeys()
        ClsEst.ManejarKeyDown(tbpPresupuestos.FindForm, False)
    End Sub


#End Region

    ''' <summary>
    ''' Handling DataError, even with an empty body, stops the grid from showing its default error
    ''' dialog on binding errors.
    ''' </summary>
    Private Sub dgvPresupuestos_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvPresupuestos.DataError
    End Sub

    Private Sub btnCargarFactura_Click(sender As Object, e As EventArgs) Handles btnCargarFactura.Click, CargarFacturaPruebaToolStripMenuItem.Click
        ' conciliado is True for the main invoice item and False for the test-invoice item. Both
        ' items use the same enabling rule.
        Dim conciliado As Boolean = sender.Equals(btnCargarFactura)
        Dim FacturadorNuevo As Form = loadMForm(New FrmFacturaExistencia(Cls.Presupuesto.Clone, conciliado, "FACTURA", Nothing))
        FacturadorNuevo.MdiParent = Nothing
        If FacturadorNuevo.ShowDialog = DialogResult.OK Then
            btnBuscarPresup_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.Modificar)
        End If
    End Sub
    Private Sub btnCargarPrefactura_Click(sender As Object, e As EventArgs) Handles btnCargarPrefactura.Click
        Dim PrefacturaNuevo As Form = loadMForm(New FrmFacturaExistencia(Cls.Presupuesto.Clone, False, "PREFACTURA", Nothing))
        PrefacturaNuevo.MdiParent = Nothing

        If PrefacturaNuevo.ShowDialog = DialogResult.OK Then
            btnBuscarPresup_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.Modificar)
        End If
    End Sub

    Private Sub btnCargarPedido_Click(sender As Object, e As EventArgs) Handles btnCargarPedido.Click
        ' Unlike the other dialogs, this one receives Cls.Presupuesto itself rather than a Clone.
        Dim PedidoNuevo As Form = loadMForm(New FrmPedido(Cls.Presupuesto))
        PedidoNuevo.MdiParent = Nothing

        If PedidoNuevo.ShowDialog = DialogResult.OK Then
            btnBuscarPresup_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.Modificar)
        End If
    End Sub


    ''' <summary>
    ''' Selecting this tab reloads the full list and turns hotkeys on. Any other tab turns key
    ''' handling off. If the tab page has no TabControl parent, the "?." yields Nothing, so hotkeys
    ''' are turned off.
    ''' </summary>
    Public Sub tbcPestanias_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles tbcPestanias.SelectedIndexChanged
        If TryCast(tbpPresupuestos.Parent, TabControl)?.SelectedTab Is tbpPresupuestos Then
            RefrescarPresupuestos()
            ColocarHotKeys(True)
        Else
            QuitarHotKeys()
        End If

    End Sub

End Class
