' Lists orders for a date range, branch and set of states in one grid, shows the lines of the
' current order in a second grid, and lets the user create, edit, delete, reprint and invoice
' orders. Every reload goes through btnBuscar_Click, which fills Cls.lstPedido and rebinds the
' grid. dgvPedidos_SelectionChanged then sets Cls.Pedido to the current row's order and binds its
' lines. Edit and reprint act on Cls.Pedido, while delete and invoicing act on the selected rows,
' each inside transactions committed or rolled back here. Option Compare Text makes string
' comparisons in this file case-insensitive.
Option Compare Text

Imports modEntities
Imports modEntities.ClsEnumerados

Public Class FrmAdmPedidos
    ''' <summary>
    ''' Holds the shared state all handlers use: the loaded list (lstPedido), the current order
    ''' (Pedido) and the client filter (Cliente).
    ''' </summary>
    Public Cls As New ClsPedido
    ''' <summary>
    ''' Invoicing engine that owns the invoicing transaction and exposes lstFactura, the invoices
    ''' created, which are read after commit.
    ''' </summary>
    Public ClsFactPedidos As New ClsFacturarPedidos
    Private ClsEst As New modEstilos.ClsEstilo(Nothing)

    ''' <summary>
    ''' Search range set by the default constructor and by SetFechas.
    ''' </summary>
    Private desde As Date
    Private hasta As Date
    ''' <summary>
    ''' Replaced on each invoicing run by the payment method whose id matches the configured
    ''' parameter.
    ''' </summary>
    Private FormaDePagoFacturarPedidos As New forma_pago

    ''' <summary>
    ''' Raised after a new or edited order is saved; both paths pass MotivoRefresh.NUEVO.
    ''' </summary>
    Public Event RefreshNeeded(ByVal motivo As ClsEnumerados.MotivoRefresh)


    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        desde = modEntities.ClsMain.FechaHoy
        hasta = desde
    End Sub

    ''' <summary>
    ''' Filters by the given client, and hides the client column when its id is positive because
    ''' every row then belongs to that client. desde and hasta are not set here, so the range comes
    ''' from Iniciar or the pickers.
    ''' </summary>
    Public Sub New(ByVal Cliente As cliente) 'Para llamar desde el detalle del Cliente.
        InitializeComponent()
        Cls.Cliente = Cliente
        If Cls.Cliente.id > 0 Then
            colClientePedido.Visible = False
        End If
        'Coloco el cliente para poder crear el pedido desde la ficha del cliente.
    End Sub

    ''' <summary>
    ''' Sets the range, then runs the Load handler's setup directly instead of waiting for the Load
    ''' event.
    ''' </summary>
    Public Sub Iniciar(ByVal desde As Date, ByVal hasta As Date)
        SetFechas(desde, hasta)
        FrmAdmPedidos_Load(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Exposes the tab page so a host form can embed it; the hotkey and refresh code follow the
    ''' page through FindForm and Parent.
    ''' </summary>
    Public ReadOnly Property Pestaña() As TabPage
        Get
            Return tbpPedidos
        End Get
    End Property

    Public Sub RefrescarPedidos()
        btnBuscar_Click(Nothing, Nothing, Nothing)
    End Sub

    Private Sub SetFechas(ByVal de As Date, ByVal ha As Date)
        desde = de
        hasta = ha
        ' A default Date means no range was given. The window then runs from Cls.FirstDay of two
        ' months before today to Cls.LastDay of one month after today, and the passed end date is
        ' ignored.
        If desde = CDate(Nothing) Then
            desde = Cls.FirstDay(modEntities.ClsMain.FechaHoy.AddMonths(-2))
            hasta = Cls.LastDay(modEntities.ClsMain.FechaHoy.AddMonths(1))
        End If

        dtpDesde.Value = desde
        dtpHasta.Value = hasta
    End Sub

    ''' <summary>
    ''' Narrows the pickers to the order's timestamp and sets branch 0, then searches in locate
    ''' mode. That mode appends the order to the list already loaded instead of querying, so the
    ''' order appears even if the previous filters excluded it.
    ''' </summary>
    Public Sub UbicarPedido(ByVal unPedido As pedido)
        dtpDesde.Value = unPedido.fechahora
        dtpHasta.Value = unPedido.fechahora
        cbxSucursal.SelectedValue = 0
        btnBuscar_Click(Nothing, Nothing, unPedido)

        Dim r As DataGridViewRow
        For Each r In dgvPedidos.SelectedRows
            'Deselecciono cualquier seleccionado antes de buscar el que me interesa, por las dudas.
            r.Selected = False
        Next

        ' Cleared first so the assignment inside the loop moves the current cell to the found row.
        dgvPedidos.CurrentCell = Nothing
        For Each r In dgvPedidos.Rows
            If CType(r.DataBoundItem, modEntities.pedido).id = unPedido.id Then
                r.Selected = True
                dgvPedidos.CurrentCell = r.Cells(colNroPedido.Index)
                ' Called explicitly so Cls.Pedido and the lines grid match the row just found.
                dgvPedidos_SelectionChanged(Nothing, Nothing)
                Exit For
            End If
        Next
    End Sub

    Private Sub FrmAdmPedidos_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ClsEst.AplicarEstilo(Me, False)
        ColocarHotKeys(False)

        dgvPedidos.AutoGenerateColumns = False
        dgvPedidoLineas.AutoGenerateColumns = False

        With cbxSucursal
            .ValueMember = "id"
            .DisplayMember = "nombre"

            ' Preselects the session's branch.
            .DataSource = modEntities.ClsEnumerados.Instancia.get_lst_SucursalConLogin(False, False, False)
            .SelectedValue = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
            modFunciones.FuncUtiles.cbxAjustaAncho(cbxSucursal)
        End With

        'Estados de Pedidos: pendiente y facturado.
        Dim lista = New Collections.Generic.List(Of Object)
        ' These ids are the strings sent to CargarPedidos as the state filter.
        lista.Add(New With {.id = "PENDIENTE", .descripcion = "Pendiente"})
        lista.Add(New With {.id = "FACTURADO", .descripcion = "Facturado"})

        With cbxRadEstado
            .FormattingEnabled = True
            .ValueMember = "id"
            .DisplayMember = "descripcion"
            .DropDownSizingMode = Telerik.WinControls.UI.SizingMode.UpDownAndRightBottom

            .DataSource = lista

            .ShowCheckAllItems = True
            'Autocompletado.
            .AutoCompleteMode = AutoCompleteMode.Suggest
            ' Suggestions match the typed text anywhere in the description.
            .DropDownListElement.AutoCompleteSuggest = New modFunciones.CustomAutoCompleteSuggestHelper(.DropDownListElement)
            .DropDownListElement.AutoCompleteSuggest.SuggestMode = Telerik.WinControls.UI.SuggestMode.Contains

            modFunciones.FuncUtiles.cbxAjustaAnchoLista(cbxRadEstado)

            .Enabled = True
            .Visible = True
        End With

        ' When the add dropdown holds only the new-order item, the dropdown is collapsed: the
        ' button takes the item's text and its own click opens a new order.
        If btnAgregarPedido.DropDownItems.Count = 1 AndAlso Object.ReferenceEquals(btnAgregarPedido.DropDownItems.Item(0), btnNuevoPedido) Then
            btnAgregarPedido.Text &= " " & btnNuevoPedido.Text
            AddHandler btnAgregarPedido.Click, AddressOf btnNuevoPedido_Click
            btnAgregarPedido.DropDownItems.Clear()
        End If

        ' Because of Option Compare Text, any casing of SI keeps decimal quantities; any other
        ' value shows quantities with no decimals.
        If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
            dgvPedidoLineas.Columns(colCantidad.Index).DefaultCellStyle.Format = "N0"
        End If
    End Sub

    Private Sub FrmAdmPedido_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Passes the page's parent so the first show refreshes data and installs hotkeys only if
        ' the orders tab is selected.
        tbcPestanias_SelectedIndexChanged(tbpPedidos.Parent, New EventArgs)
    End Sub

    ''' <summary>
    ''' Rebuilds the status image and tooltip of every row from v_TieneFacturas after each binding.
    ''' </summary>
    Private Sub dgvPedidos_DataBindingComplete(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles dgvPedidos.DataBindingComplete
        For Each r As DataGridViewRow In dgvPedidos.Rows
            Dim imagenes = New List(Of Image)
            r.Cells(colEstado.Index).ToolTipText = ""

            If Not CType(r.DataBoundItem, modEntities.pedido).v_TieneFacturas Then 'es decir, no tiene ninguna factura generada
                imagenes.Add(My.Resources.Resources.presupuesto_nuevo)
                r.Cells(colEstado.Index).ToolTipText = "Pendiente"
            ElseIf CType(r.DataBoundItem, modEntities.pedido).v_TieneFacturas Then
                imagenes.Add(My.Resources.Resources.presupuesto_total)
                r.Cells(colEstado.Index).ToolTipText &= "Facturado"
            End If

            If imagenes.Count > 0 Then
                r.Cells(colEstado.Index).Value = modFunciones.FuncUtiles.UnirImagenes(imagenes, 1)
            Else
                r.Cells(colEstado.Index).Value = My.Resources.Resources.vacio
            End If
        Next
    End Sub

    ''' <summary>
    ''' With an order whose id is positive, this only adds that order to the current list. Otherwise
    ''' it queries by range, client, branch and checked states. Both paths need at least one checked
    ''' state; if none is checked, the grid is left unchanged and an error is shown.
    ''' </summary>
    Public Sub btnBuscar_Click(ByVal sender As System.Object,
                               ByVal e As System.EventArgs, Optional ByVal PedidoAUbicar As pedido = Nothing) Handles btnBuscar.Click
        Me.Cursor = Cursors.WaitCursor


        If cbxRadEstado.CheckedItems.Count = 0 Then
            ErrorProvider1.SetError(cbxRadEstado, "Debe Seleccionar al menos un Estado.")
            Me.Cursor = Cursors.Default
            Exit Sub
        Else
            ErrorProvider1.SetError(cbxRadEstado, Nothing)
        End If

        ' For example, checking both items gives {"PENDIENTE","FACTURADO"}.
        Dim la_lista As List(Of String) = (From x As Telerik.WinControls.UI.RadCheckedListDataItem In cbxRadEstado.CheckedItems Select CStr(x.Value)).ToList

        If Not PedidoAUbicar Is Nothing AndAlso PedidoAUbicar.id > 0 Then
            If Not Cls.lstPedido.Exists(Function(x) x.id = PedidoAUbicar.id) Then
                Cls.lstPedido.Add(PedidoAUbicar)
            End If
        Else
            Cls.CargarPedidos(dtpDesde.Value,
                              dtpHasta.Value,
                              Cls.Cliente, cbxSucursal.SelectedValue, la_lista)
        End If


        ' Binds a new SortList ordered by nro_comprobante, so the locate path also re-sorts and
        ' places the appended order by number.
        dgvPedidos.DataSource = New SortList(Of pedido)(
            (From p In Cls.lstPedido Order By p.nro_comprobante).ToList)

        Me.Cursor = Cursors.Default
        ' Called explicitly so Cls.Pedido and the lines grid follow the rebound grid.
        dgvPedidos_SelectionChanged(Nothing, Nothing)
    End Sub


    Private Sub dtpdesde_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dtpDesde.KeyPress, dtpHasta.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            btnBuscar_Click(Nothing, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' With rows, Cls.Pedido becomes the current row's order, or a new empty pedido when no current
    ''' row is bound. With no rows, the lines grid is unbound. btnModificar and btnReimprimir act on
    ''' this Cls.Pedido.
    ''' </summary>
    Private Sub dgvPedidos_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dgvPedidos.SelectionChanged
        If dgvPedidos.RowCount > 0 Then
            If dgvPedidos.CurrentRow IsNot Nothing AndAlso Not dgvPedidos.CurrentRow.DataBoundItem Is Nothing Then
                Cls.Pedido = CType(dgvPedidos.CurrentRow.DataBoundItem, pedido)
            Else
                Cls.Pedido = New pedido
            End If


            ' Sorts by vOrdenAdic, then False before True on the second key. Within the same
            ' vOrdenAdic, promotion lines with no product therefore come after the others.
            dgvPedidoLineas.DataSource = New SortList(Of pedido_linea)(
                (From x In Cls.Pedido.lst_Pedido_linea Order By x.vOrdenAdic).ThenBy(Function(x) x.promocion_linea_id > 0 AndAlso x.producto_id = 0).ToList)

        Else
            Cls.Pedido = New pedido
            dgvPedidoLineas.DataSource = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Opens the editor for Cls.Cliente; on OK it reloads and notifies listeners.
    ''' </summary>
    Protected Overridable Sub btnNuevoPedido_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoPedido.Click
        Dim frm As New FrmPedido(Cls.Cliente, False)

        If frm.ShowDialog() = DialogResult.OK Then
            btnBuscar_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(MotivoRefresh.NUEVO)
        End If
    End Sub

    Private Sub cmsPedido_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsPedido.Opening
        ' Cancels the menu when no row is selected, since every action needs a selection.
        If dgvPedidos.SelectedRows.Count = 0 Then
            e.Cancel = True
            Exit Sub
        End If

        Dim lista_pedido = GetPedidosSeleccionados()

        Dim YaTieneFacturaAsociada As Boolean = lista_pedido.Any(Function(p) p.v_TieneFacturas)

        'Menú contextual.
        Dim soloUnoSeleccionado = lista_pedido.Count = 1

        ' Edit needs exactly one order without invoices. Delete and invoice are disabled as soon
        ' as any selected order has invoices: three selected with one invoiced disables edit,
        ' delete and invoice.
        btnModificar.Enabled = soloUnoSeleccionado AndAlso Not YaTieneFacturaAsociada
        btnEliminar.Enabled = Not YaTieneFacturaAsociada
        btnCargarFactura.Enabled = Not YaTieneFacturaAsociada


        btnReimprimir.Visible = cfg_Configuracion.Param_USA_COMPROBANTE_PEDIDO
        ' Reprint shows only when the configuration enables it and works on a single order.
        btnReimprimir.Enabled = soloUnoSeleccionado
    End Sub

    ''' <summary>
    ''' Prints Cls.Pedido, the current row's order, through a separate ClsPedido, then reloads.
    ''' </summary>
    Private Sub btnReimprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReimprimir.Click
        Dim clases As New ClsPedido

        Dim pedidos As New List(Of pedido)
        pedidos.Add(Cls.Pedido)

        clases.ImprimirPedidos(pedidos)
        btnBuscar_Click(Nothing, Nothing, Nothing)
    End Sub

    Protected Overridable Sub btnModificar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnModificar.Click
        ' Passes Cls.Pedido.Clone to the editor; on OK it reloads and raises NUEVO, as for a new
        ' order.
        Dim frm = New FrmPedido(CType(Cls.Pedido.Clone, pedido))

        If frm.ShowDialog() = DialogResult.OK Then
            btnBuscar_Click(Nothing, Nothing, Nothing)
            RaiseEvent RefreshNeeded(MotivoRefresh.NUEVO)
        End If
    End Sub

    Private Sub btnCargarFactura_Click(sender As Object, e As EventArgs) Handles btnCargarFactura.Click
        Dim id As String = ""
        ' The payment method id comes from a parameter whose default is "2". Ids are compared as
        ' numbers, so "2" matches an id of 2.
        id = parametro.GetValor("FORMA DE PAGO ID FACTURACION PEDIDOS", "2", "ID de la forma de pago a utilizar para la facturación de pedidos", Acceso.Primitivo, "")

        If (Instancia.Formas_Pago.Exists(Function(x) CDbl(x.id) = CDbl(id))) Then
            FormaDePagoFacturarPedidos = Instancia.Formas_Pago.Find(Function(x) CDbl(x.id) = CDbl(id))
        Else
            ' Invoicing stops before any dialog when no payment method matches.
            MessageBox.Show("No esta correctamente configurado el parametro FORMA DE PAGO ID FACTURACION PEDIDOS", "Error", MessageBoxButtons.OK)
            Exit Sub
        End If

        Dim lista_pedidos = GetPedidosSeleccionados()

        Dim deposito As New deposito()
        Dim ptovta As New pto_vta()
        Dim fecha As Date
        Dim elegirImprimirObsPL As Boolean

        Dim frm As New FrmElegirPtoVtaDeposito()
        ' Deposit, point of sale, date and the print-observations choice all come from this
        ' dialog; cancelling ends with no changes.
        If frm.ShowDialog = DialogResult.OK Then
            deposito = frm.DepositoSeleccionado
            ptovta = frm.PtoVtaSeleccionado
            fecha = frm.FechaSeleccionada
            elegirImprimirObsPL = frm.ImprimirObservaciones

            If MessageBox.Show("Seguro desea Facturar los " & lista_pedidos.Count &
                               " pedidos seleccionados en el punto de venta " & ptovta.vDescripcionNro & " ?",
                               "Facturar Pedidos",
                                MessageBoxButtons.YesNo,
                                MessageBoxIcon.Information) = DialogResult.Yes Then

                ' El ptoVta y Fecha no se obteniene más acá, sino que lo elige el usuario en el formulario FrmElegirPtoVtaDeposito

                Dim ok As Boolean = False
                Dim mensaje As String = ""
                Dim ListaMovimientoAsociado As New List(Of Integer)

                If lista_pedidos.Count > 0 Then
                    ' All selected orders are invoiced in a single transaction, so an exception
                    ' rolls back every one of them.
                    ClsFactPedidos.IniciarTrn()
                    Try
                        ' Fills ListaMovimientoAsociado and mensaje, and leaves the created
                        ' invoices in ClsFactPedidos.lstFactura.
                        ClsFactPedidos.FacturarPedidos(lista_pedidos, ptovta, fecha, FormaDePagoFacturarPedidos, "ENTREGA", deposito.id, elegirImprimirObsPL, ListaMovimientoAsociado, mensaje)
                        ClsFactPedidos.gettrn.Commit()

                        ok = True
                    Catch ex As Exception
                        ClsFactPedidos.gettrn.Rollback()
                        MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbNewLine & ex.Message, "Error")
                        ' Los pedidos se leen de nuevo: sus líneas quedaron vinculadas a facturas deshechas.
                        btnBuscar_Click(Nothing, Nothing, Nothing)
                    End Try


                End If

                ' Accruals, printing and messages run only after commit and outside the
                ' transaction, so a failure here does not undo the invoices.
                If ok Then
                    Dim clsDevengamiento As New ClsDevengamientos()
                    If ListaMovimientoAsociado.Any Then
                        clsDevengamiento.PersistirDevengamiento("FACTURAR PEDIDOS", ListaMovimientoAsociado)
                    End If

                    If ClsFactPedidos.lstFactura.Any Then
                        ClsFactPedidos.ImprimirFacturasPedidos(ClsFactPedidos.lstFactura, ptovta)
                    End If

                    ' mensaje carries notices from FacturarPedidos and is shown even when invoices
                    ' were created.
                    If mensaje IsNot Nothing AndAlso Not String.IsNullOrEmpty(mensaje) Then
                        MessageBox.Show(mensaje, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    ' The success message appears only if at least one invoice was created.
                    If ClsFactPedidos.lstFactura.Any Then
                        MessageBox.Show(My.Resources.Resources.EXITO_GUARDAR, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                    btnBuscar_Click(Nothing, Nothing, Nothing)
                End If

            End If
        End If
    End Sub


    ''' <summary>
    ''' Requires a current row, but deletes every selected row.
    ''' </summary>
    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click
        If dgvPedidos.CurrentRow IsNot Nothing AndAlso dgvPedidos.CurrentRow.DataBoundItem IsNot Nothing Then

            Dim clases As New ClsPedido
            Dim seEliminoALguno = False

            If MessageBox.Show("¿Está seguro que desea eliminar el/los Pedidos seleccionados?", "Atención",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then

                Dim lista_pedidos = GetPedidosSeleccionados()

                For Each p In lista_pedidos
                    clases.Pedido = p
                    ' Each order gets its own transaction. A failed deletion is rolled back alone,
                    ' earlier deletions stay committed, and the loop continues after each error.
                    clases.IniciarTrn()
                    Try
                        clases.EliminarPedido()
                        clases.gettrn.Commit()

                        seEliminoALguno = True
                    Catch ex As Exception
                        clases.gettrn.Rollback()
                        MessageBox.Show("No se pudo eliminar el/los Pedidos seleccionados. " & vbNewLine &
                                        "Código: " & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Next
                ' Reloads only if at least one deletion was committed.
                If seEliminoALguno Then
                    MessageBox.Show("El/los Pedidos se han eliminado con éxito", "Exito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    btnBuscar_Click(Nothing, Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Skips the grid's new row and returns orders in SelectedRows enumeration order.
    ''' </summary>
    Private Function GetPedidosSeleccionados() As List(Of pedido)
        Dim result = New List(Of pedido)
        Dim row As DataGridViewRow
        For Each row In dgvPedidos.SelectedRows
            If Not row.IsNewRow Then
                result.Add(CType(row.DataBoundItem, modEntities.pedido))
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Enables key handling on the form that hosts the page, which may not be this form.
    ''' </summary>
    Friend Sub IniciarHotKey()
        ClsEst.ManejarKeyDown(tbpPedidos.FindForm, True)
    End Sub

    ''' <summary>
    ''' False adds only the local NUEVO hotkey; True also enables key handling and the basic hotkeys
    ''' on the host form.
    ''' </summary>
    Private Sub ColocarHotKeys(ByVal agregarTodo As Boolean)
        'El booleano es por si necesito colocar solamente las hotkey locales del formulario y no llamar de nuevo a ManejarKeyDown        
        If agregarTodo Then
            ClsEst.ManejarKeyDown(tbpPedidos.FindForm, True)
            ClsEst.HotKeysBasicas(tbpPedidos, tbpPedidos.FindForm)
        End If
        ClsEst.AddHotKey(tbpPedidos.FindForm, btnNuevoPedido, "NUEVO", "Nuevo Pedido")
    End Sub

    Private Sub QuitarHotKeys()
        ' Disables key handling on the host form when the orders tab is not selected.
        ClsEst.ManejarKeyDown(tbpPedidos.FindForm, False)
    End Sub

    Public Sub tbcPestanias_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbcPestanias.SelectedIndexChanged
        ' TryCast allows a parent that is not a TabControl: the test then fails and the hotkeys
        ' are removed. Selecting the orders tab always reloads the grid.
        If TryCast(tbpPedidos.Parent, TabControl)?.SelectedTab Is tbpPedidos Then
            RefrescarPedidos()
            ColocarHotKeys(True)
        Else
            QuitarHotKeys()
        End If
    End Sub

End Class
