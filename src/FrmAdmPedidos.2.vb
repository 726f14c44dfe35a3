' Lists sales orders in a grid, filtered by date range, branch and the checked states, shows the
' lines of the selected order, and lets the user create, edit, reprint, delete or invoice the
' selected orders. btnBuscar_Click fills Cls.lstPedido and binds it. The binding then redraws
' status icons, and dgvPedidos_SelectionChanged copies the current row into Cls.Pedido and binds
' its lines. Cls.Pedido is the state that modify and reprint act on. Selecting the tab refreshes
' the grid and installs hotkeys, and leaving it removes them. After a create or edit dialog
' returns OK, the search runs again and RefreshNeeded is raised.
Option Compare Text
Imports modEstilos
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modFunciones
Imports modVentas.ClsFacturarPedidos
Imports System.ComponentModel
Imports Telerik.WinControls.UI
Imports modRecursos

Public Class FrmAdmPedidos

    ''' <summary>
    ''' Shared state for the whole form: Cliente is passed to every search, lstPedido holds the
    ''' search results and Pedido is the order under the grid's current row.
    ''' </summary>
    Public Cls As New ClsPedido
    ''' <summary>
    ''' Owns the invoicing transaction, and its lstFactura is read after the commit to decide
    ''' whether to print and whether to report success.
    ''' </summary>
    Public ClsFactPedidos As New ClsFacturarPedidos
    Dim ClsEst As New ClsEstilo(Nothing)
    ''' <summary>
    ''' Default search range, set to today by the parameterless constructor and replaced by
    ''' SetFechas.
    ''' </summary>
    Private desde, hasta As Date
    ''' <summary>
    ''' Replaced in btnCargarFactura_Click by the payment method whose id matches the configured
    ''' parameter, before any order is invoiced.
    ''' </summary>
    Private FormaDePagoFacturarPedidos As New forma_pago

    Public Sub New()
        InitializeComponent()

        desde = ClsMain.FechaHoy
        hasta = desde
    End Sub
    ''' <summary>
    ''' Client-scoped variant: the client is stored in Cls so every search passes it, and the client
    ''' column is hidden when its id is positive.
    ''' </summary>
    Public Sub New(ByVal Cliente As cliente)
        InitializeComponent()
        Cls.Cliente = Cliente
        If Cls.Cliente.id > 0 Then
            colClientePedido.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Sets the dates and then runs the Load handler directly, so styling, combos and the column
    ''' format are ready before the tab is used elsewhere.
    ''' </summary>
    Overloads Sub Iniciar(ByVal desde As Date, ByVal hasta As Date)
        SetFechas(desde, hasta)
        FrmAdmPedidos_Load(Me, Nothing)

    End Sub
    Public ReadOnly Property Pestaña As TabPage
        Get
            Return tbpPedidos

        End Get
    End Property
    Public Sub RefrescarPedidos()
        btnBuscar_Click(Nothing, Nothing)
    End Sub
    Private Sub SetFechas(ByVal de As Date, ByVal ha As Date)
        desde = de
        hasta = ha
        ' A Date compared with Nothing matches its default value, so an unset start date falls
        ' back to Cls.FirstDay of two months ago through Cls.LastDay of next month, and any given
        ' end date is discarded.
        If desde = Nothing Then
            desde = Cls.FirstDay(ClsMain.FechaHoy.AddMonths(-2))
            hasta = Cls.LastDay(ClsMain.FechaHoy.AddMonths(1))
        End If
        dtpDesde.Value = desde
        dtpHasta.Value = hasta
    End Sub
    ''' <summary>
    ''' Narrows both pickers to the order's date and sets branch 0, then searches with the order.
    ''' That path appends it to the existing Cls.lstPedido instead of querying, so the row is
    ''' present before it is selected below.
    ''' </summary>
    Public Sub UbicarPedido(unPedido As pedido)
        dtpDesde.Value = unPedido.fechahora
        dtpHasta.Value = unPedido.fechahora
        cbxSucursal.SelectedValue = 0
        btnBuscar_Click(Nothing, Nothing, unPedido)

        ' Clears any earlier selection and current cell so that, at most, the matching row ends up
        ' selected.
        For Each fila As DataGridViewRow In Me.dgvPedidos.SelectedRows
            fila.Selected = False
        Next
        dgvPedidos.CurrentCell = Nothing
        For Each fila As DataGridViewRow In Me.dgvPedidos.Rows
            If CType(fila.DataBoundItem, pedido).id = unPedido.id Then
                fila.Selected = True
                dgvPedidos.CurrentCell = fila.Cells(colNroPedido.Index)
                ' Called explicitly so that Cls.Pedido and the lines grid follow the row chosen in
                ' code.
                dgvPedidos_SelectionChanged(Nothing, Nothing)
                Exit For
            End If
        Next
    End Sub

    Private Sub FrmAdmPedidos_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With ClsEst
            .AplicarEstilo(Me, False)
        End With
        ColocarHotKeys(False)

        ' Only designer-defined columns show, because entity properties must not add extra
        ' columns.
        dgvPedidos.AutoGenerateColumns = False
        dgvPedidoLineas.AutoGenerateColumns = False
        With cbxSucursal
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsEnumerados.Instancia.lst_SucursalConLogin(False, False, False)
            .SelectedValue = ClsVariablesSesion.Instancia.Sucursal.id
            FuncUtiles.cbxAjustaAncho(cbxSucursal)
        End With
        '--------ComboBox Checkeable-----------------
        Dim EstadosList = New List(Of Object)
        ' Each entry pairs the upper-case state key, which is sent to CargarPedidos, with its
        ' display text.
        EstadosList.Add(New bx(Of String, String)("PENDIENTE", "Pendiente"))
        EstadosList.Add(New bx(Of String, String)("FACTURADO", "Facturado"))
        With cbxRadEstado
            .FormattingEnabled = True
            .ValueMember = "id"
            .DisplayMember = "descripcion"
            .DropDownSizingMode = Telerik.WinControls.UI.SizingMode.UpDownAndRightBottom
            .DataSource = EstadosList
            .ShowCheckAllItems = True
            .AutoCompleteMode = AutoCompleteMode.Suggest
            ' The custom suggest helper in Contains mode matches typed text anywhere in a state
            ' name, not only at the start.
            .DropDownListElement.AutoCompleteSuggest = New CustomAutoCompleteSuggestHelper(.DropDownListElement)
            .DropDownListElement.AutoCompleteSuggest.SuggestMode = Telerik.WinControls.UI.SuggestMode.Contains
            cbxAjustaAnchoLista(cbxRadEstado)
            .Enabled = True
            .Visible = True
        End With

        ' When New is the only dropdown item, the split button itself opens a new order. After the
        ' items are cleared, the count check fails on a second Load run, so the handler is not
        ' attached twice.
        If btnAgregarPedido.DropDownItems.Count = 1 AndAlso btnAgregarPedido.DropDownItems.Item(0) Is btnNuevoPedido Then
            btnAgregarPedido.Text = btnAgregarPedido.Text & " " & btnNuevoPedido.Text
            AddHandler btnAgregarPedido.Click, AddressOf Me.btnNuevoPedido_Click
            btnAgregarPedido.DropDownItems.Clear()
        End If
        ' Option Compare Text makes this check case-insensitive, so "si" also keeps decimals.
        ' Otherwise quantities use N0, so 12.00 shows as 12.
        If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
            dgvPedidoLineas.Columns(colCantidad.Index).DefaultCellStyle.Format = "N0"
        End If

    End Sub
    ''' <summary>
    ''' Raising the tab-change handler on first show runs the initial search and installs hotkeys,
    ''' just as if the user had picked the tab.
    ''' </summary>
    Private Sub FrmAdmPedido_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        tbcPestanias_SelectedIndexChanged(tbpPedidos.Parent, New EventArgs)
    End Sub

    ''' <summary>
    ''' Runs after every rebind: an order without invoices gets the pending icon and tooltip, and
    ''' one with invoices gets the invoiced icon and tooltip.
    ''' </summary>
    Private Sub dgvPedidos_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPedidos.DataBindingComplete
        For Each fila As DataGridViewRow In dgvPedidos.Rows
            Dim imagenes As New List(Of Image)
            ' Reset first because the invoiced branch appends to the tooltip with &=.
            fila.Cells(colEstado.Index).ToolTipText = ""
            If Not CType(fila.DataBoundItem, pedido).v_TieneFacturas Then
                imagenes.Add(My.Resources.Resources.presupuesto_nuevo)
                fila.Cells(colEstado.Index).ToolTipText = "Pendiente"
            ElseIf CType(fila.DataBoundItem, pedido).v_TieneFacturas Then
                imagenes.Add(My.Resources.Resources.presupuesto_total)
                fila.Cells(colEstado.Index).ToolTipText &= "Facturado"
            End If
            If imagenes.Count > 0 Then
                fila.Cells(colEstado.Index).Value = UnirImagenes(imagenes, 1)
            Else
                fila.Cells(colEstado.Index).Value = My.Resources.Resources.vacio
            End If
        Next
    End Sub
    ''' <summary>
    ''' The optional order comes only from UbicarPedido. With no state checked, the error icon is
    ''' shown and the grid keeps its previous contents.
    ''' </summary>
    Public Sub btnBuscar_Click(sender As Object, e As EventArgs,
                               Optional ByVal PedidoAUbicar As pedido = Nothing) Handles btnBuscar.Click
        Me.Cursor = Cursors.WaitCursor
        If cbxRadEstado.CheckedItems.Count = 0 Then
            Me.ErrorProvider1.SetError(cbxRadEstado, "Debe Seleccionar al menos un Estado.")
            Me.Cursor = Cursors.Default
            Exit Sub
        Else
            Me.ErrorProvider1.SetError(cbxRadEstado, Nothing)
        End If

        '--------Carga Esatdos Checkeados --------
        Dim seleccionados As List(Of String) =
            (From x As RadCheckedListDataItem In cbxRadEstado.CheckedItems
             Select x.Value.ToString()).ToList()
        '-----------------------------------------
        If PedidoAUbicar IsNot Nothing AndAlso PedidoAUbicar.id > 0 Then
            ' Locate path: no query runs, and the order is added only if its id is not already in
            ' the list.
            If Not Cls.lstPedido.Exists(Function(x) x.Id = PedidoAUbicar.Id) Then
                Cls.lstPedido.Add(PedidoAUbicar)
            End If
        Else
            ' The branch value is cast to an integer, so the 0 set by UbicarPedido reaches
            ' CargarPedidos as 0.
            Cls.CargarPedidos(dtpDesde.Value, dtpHasta.Value, Cls.Cliente, CInt(cbxSucursal.SelectedValue), seleccionados)
        End If
        ' A new SortList sorted by nro_comprobante is bound each time. That triggers
        ' DataBindingComplete, and the explicit SelectionChanged call then syncs the lines grid.
        dgvPedidos.DataSource = (New SortList(Of pedido)((From vFacts In Cls.lstPedido Order By vFacts.nro_comprobante).ToList))
        Me.Cursor = Cursors.Default
        dgvPedidos_SelectionChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Pressing Enter in either date picker runs the same search as the button.
    ''' </summary>
    Private Sub dtpdesde_KeyPress(sender As Object, e As KeyPressEventArgs) Handles dtpDesde.KeyPress, dtpHasta.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            btnBuscar_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Cls.Pedido is always reassigned, to an empty order when there is no bound row. Lines sort by
    ''' vOrdenAdic and then by a Boolean that is False before True, so within one vOrdenAdic value a
    ''' promotion line without a product comes last.
    ''' </summary>
    Private Sub dgvPedidos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPedidos.SelectionChanged
        If dgvPedidos.RowCount > 0 Then
            If dgvPedidos.CurrentRow.DataBoundItem IsNot Nothing Then
                Cls.Pedido = CType(dgvPedidos.CurrentRow.DataBoundItem, pedido)
            Else
                Cls.Pedido = New pedido
            End If
            dgvPedidoLineas.DataSource = New SortList(Of pedido_linea)(
                    Cls.Pedido.lst_Pedido_linea.OrderBy(Function(x) x.vOrdenAdic).ThenBy(Function(x) x.promocion_linea_id > 0 AndAlso x.producto_id = 0).ToList())

        Else
            Cls.Pedido = New pedido
            dgvPedidoLineas.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Overridable. On OK it searches again and raises RefreshNeeded with NUEVO_PEDIDO.
    ''' </summary>
    Protected Overridable Sub btnNuevoPedido_Click(sender As Object, e As EventArgs) Handles btnNuevoPedido.Click
        Dim frmP As New FrmPedido(Cls.Cliente, False)
        If frmP.ShowDialog() = DialogResult.OK Then
            btnBuscar_Click(Nothing, Nothing)
            RaiseEvent RefreshNeeded(MotivoRefresh.NUEVO_PEDIDO)
        End If
    End Sub

    ''' <summary>
    ''' Cancels the menu when nothing is selected. If any selected order has invoices, edit, delete
    ''' and invoice are disabled. Edit and reprint also require exactly one selected order, and
    ''' reprint shows only when the order-voucher setting is on.
    ''' </summary>
    Private Sub cmsPedido_Opening(sender As Object, e As CancelEventArgs) Handles cmsPedido.Opening
        If dgvPedidos.SelectedRows.Count = 0 Then
            e.Cancel = True
            Exit Sub
        End If
        Dim lstVFact As List(Of pedido) = GetPedidosSeleccionados()
        Dim VFactTieneRemitos As Boolean = lstVFact.Any(Function(p) p.v_TieneFacturas)
        Dim mono_select As Boolean = lstVFact.Count = 1
        btnModificar.Enabled = mono_select AndAlso Not VFactTieneRemitos
        btnEliminar.Enabled = Not VFactTieneRemitos
        btnCargarFactura.Enabled = Not VFactTieneRemitos
        btnReimprimir.Visible = cfg_Configuracion.Param_USA_COMPROBANTE_PEDIDO
        btnReimprimir.Enabled = mono_select
    End Sub

    ''' <summary>
    ''' Prints only Cls.Pedido, the current row, even if more rows are selected, and then reruns the
    ''' search.
    ''' </summary>
    Private Sub btnReimprimir_Click(sender As Object, e As EventArgs) Handles btnReimprimir.Click

        Dim clsPed As New ClsPedido
        Dim pedidos As New List(Of pedido)
        pedidos.Add(Cls.Pedido)
        clsPed.ImprimirPedidos(pedidos)

        btnBuscar_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Edits a Clone of the current order. The same NUEVO_PEDIDO reason is raised as for a new
    ''' order.
    ''' </summary>
    Protected Overridable Sub btnModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        Dim frmP As New FrmPedido(Cls.Pedido.Clone)
        If frmP.ShowDialog() = DialogResult.OK Then
            btnBuscar_Click(Nothing, Nothing)
            RaiseEvent RefreshNeeded(MotivoRefresh.NUEVO_PEDIDO)
        End If
    End Sub

    Private Sub btnCargarFactura_Click(sender As Object, e As EventArgs) Handles btnCargarFactura.Click
        Dim paramIDFormaPago As String = ""
        ' Reads the payment method id from a parameter whose default is "2". If no configured
        ' payment method has that id, a message is shown and nothing else happens.
        paramIDFormaPago = modEntities.parametro.GetValor("FORMA DE PAGO ID FACTURACION PEDIDOS", "2", "ID de la forma de pago a utilizar para la facturación de pedidos", modEntities.ClsEnumerados.Acceso.Leer, "")
        If ClsEnumerados.Instancia.Formas_Pago.Exists(Function(x) x.id = CDbl(paramIDFormaPago)) Then
            FormaDePagoFacturarPedidos = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.id = CDbl(paramIDFormaPago))
        Else
            MessageBox.Show("No esta correctamente configurado el parametro FORMA DE PAGO ID FACTURACION PEDIDOS", "Error", MessageBoxButtons.OK)
            Exit Sub
        End If


        Dim lstpedidos As List(Of pedido) = GetPedidosSeleccionados()

        Dim unDeposito As New deposito
        Dim unPtoVta As New pto_vta
        Dim unafecha As Date = CDate(Nothing)
        Dim elimprimirobs As Boolean


        ' The dialog supplies the deposit, point of sale, date and observations flag. Cancelling
        ' it, or answering No below, leaves the data untouched.
        Dim frm As New FrmElegirPtoVtaDeposito
        If frm.ShowDialog() = DialogResult.OK Then
            unDeposito = frm.DepositoSeleccionado
            unPtoVta = frm.PtoVtaSeleccionado
            unafecha = frm.FechaSeleccionada
            elimprimirobs = frm.ImprimirObservaciones
            Dim msg = "Seguro desea Facturar los " & lstpedidos.Count & " pedidos seleccionados en el punto de venta " & unPtoVta.vDescripcionNro & " ?"
            If MessageBox.Show(msg, "Facturar Pedidos", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then

                Dim exito As Boolean = False
                Dim mensaje As String = ""
                Dim idsFacturas As New List(Of Integer)
                ' All selected orders are invoiced in one transaction, so any exception rolls back
                ' every order. With an empty selection no transaction starts and exito stays
                ' False.
                If lstpedidos.Count > 0 Then
                    ClsFactPedidos.IniciarTrn()
                    Try
                        'persiste las ventas y/o mueve el stock (segun corresponda)
                        ClsFactPedidos.FacturarPedidos(lstpedidos, unPtoVta,
                                                      unafecha, FormaDePagoFacturarPedidos,
                                                     "ENTREGA",
                                                     unDeposito.id,
                                                        elimprimirobs, idsFacturas, mensaje)
                        ClsFactPedidos.getTrn.Commit()
                        exito = True
                    Catch ex As Exception
                        ClsFactPedidos.getTrn.Rollback()
                        MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbCrLf & ex.Message, "Error")
                    End Try
                End If

                ' Runs only after a commit. Accruals for the new invoice ids are saved after the
                ' transaction, then the invoices print, any warning from FacturarPedidos is shown,
                ' and the success message appears only if invoices exist.
                If exito Then
                    'Despues de guardar y / o modificar stock

                    Dim devs As New ClsDevengamientos
                    If idsFacturas.Any Then
                        devs.PersistirDevengamiento("FACTURAR PEDIDOS", idsFacturas)
                    End If
                    'aqui imprime
                    If ClsFactPedidos.lstFactura.Any Then
                        ClsFactPedidos.ImprimirFacturasPedidos(ClsFactPedidos.lstFactura, unPtoVta)
                    End If
                    If mensaje IsNot Nothing AndAlso Not String.IsNullOrEmpty(mensaje) Then
                        MessageBox.Show(mensaje, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

                    If ClsFactPedidos.lstFactura.Any Then
                        MessageBox.Show(My.Resources.Resources.EXITO_GUARDAR, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    btnBuscar_Click(Nothing, Nothing)
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Each selected order is deleted in its own transaction. A failure rolls back only that order,
    ''' shows its error and the loop continues. exito becomes True if any deletion succeeded, so the
    ''' success message and refresh follow a partial failure too.
    ''' </summary>
    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click
        If dgvPedidos.CurrentRow IsNot Nothing AndAlso dgvPedidos.CurrentRow.DataBoundItem IsNot Nothing Then

            Dim clsPed As New ClsPedido
            Dim exito As Boolean = False
            If MessageBox.Show("¿Está seguro que desea eliminar el/los Pedidos seleccionados?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then

                For Each pedidoXeliminar In GetPedidosSeleccionados()
                    clsPed.Pedido = pedidoXeliminar
                    clsPed.IniciarTrn()
                    Try
                        clsPed.EliminarPedido()
                        clsPed.getTrn.Commit()
                        exito = True
                    Catch ex As Exception
                        clsPed.getTrn.Rollback()
                        MessageBox.Show("No se pudo eliminar el/los Pedidos seleccionados. " + vbCrLf + "Código: " + ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Next

                If exito Then
                    MessageBox.Show("El/los Pedidos se han eliminado con éxito", "Exito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    btnBuscar_Click(Nothing, Nothing)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Collects bound orders in SelectedRows order and skips the new-row placeholder.
    ''' </summary>
    Private Function GetPedidosSeleccionados() As List(Of pedido)
        Dim lstPed As New List(Of pedido)
        For Each fila As DataGridViewRow In dgvPedidos.SelectedRows
            If Not fila.IsNewRow Then
                lstPed.Add(CType(fila.DataBoundItem, pedido))
            End If
        Next
        Return lstPed
    End Function
    ''' <summary>
    ''' Turns on key handling for the form that holds the tab.
    ''' </summary>
    Friend Sub IniciarHotKey()
        ClsEst.ManejarKeyDown(tbpPedidos.FindForm, True)
    End Sub
    ''' <summary>
    ''' With False, as from Load, it only registers the New hotkey. With True it also enables key
    ''' handling and the basic hotkeys on the form that owns the tab page.
    ''' </summary>
    Private Sub ColocarHotKeys(agregarTodo As Boolean)
        If agregarTodo Then
            ClsEst.ManejarKeyDown(tbpPedidos.FindForm, True)
            ClsEst.HotKeysBasicas(tbpPedidos, tbpPedidos.FindForm)
        End If

        ClsEst.AddHotKey(tbpPedidos.FindForm, btnNuevoPedido, "NUEVO", "Nuevo Pedido")

    End Sub
    ''' <summary>
    ''' Turns key handling off on the form, which removes all of its hotkeys, not only this tab's.
    ''' </summary>
    Private Sub QuitarHotKeys()
        ClsEst.ManejarKeyDown(tbpPedidos.FindForm, False) 'BORRA TODO
    End Sub

    ''' <summary>
    ''' Refreshes and installs hotkeys only while this tab is selected. Otherwise it removes them so
    ''' they don't fire while another tab is showing.
    ''' </summary>
    Public Sub tbcPestanias_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tbcPestanias.SelectedIndexChanged
        If CType(tbpPedidos.Parent, TabControl).SelectedTab Is Me.tbpPedidos Then
            RefrescarPedidos()
            ColocarHotKeys(True)
        Else
            QuitarHotKeys()
        End If
    End Sub

    ''' <summary>
    ''' Raised after a new order or an edited order is saved, in both cases with NUEVO_PEDIDO.
    ''' </summary>
    Public Event RefreshNeeded(motivo As ClsEnumerados.MotivoRefresh)

End Class
