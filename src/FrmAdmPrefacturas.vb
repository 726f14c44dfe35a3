' Lists pre-invoices (prefacturas) and drives every action taken on them: searching, viewing lines
' and payments, turning one into an invoice, annulling it, editing it and printing documents from
' it. The form works in one of three modes chosen by its constructor: an administrative mode with
' a filter panel, a single-client mode, or a cash-operation mode that locks dates and branch to
' that operation. ClsFV holds the shared state: the client, the cash-operation filter, the loaded
' list and the selected prefactura and line. btnBuscar_Click reloads that list, and the grid's
' SelectionChanged handler copies the current row into ClsFV.Prefactura. Every menu action then
' works on that stored prefactura and calls btnBuscar_Click again afterwards, so the grid reflects
' the change.
Option Compare Text
Imports modEntities
Imports modEstilos
Imports modFunciones
Imports modPermisos
Imports modReportes
Imports modEntidad
''' <summary>
''' Every mutating action ends by picking btnBuscar or btnActualizarPrefacturas as the sender of
''' btnBuscar_Click, because that sender selects the reload mode outside the administrative view.
''' </summary>
Public Class FrmAdmPrefacturas

#Region "Atributos"

    ''' <summary>
    ''' Central state object shared by all handlers: Cliente and CajaOperacionFiltro select the
    ''' mode, LstPreFacturas feeds the grid, and Prefactura/PrefacturaLinea follow the grid
    ''' selections.
    ''' </summary>
    Protected ClsFV As New ClsFacturaVta
    Dim ClsEst As New ClsEstilo(Nothing)
    Dim desde As Date
    Dim hasta As Date
    Dim colFore, colBack, colSelFore, colSelBack As System.Drawing.Color
    Dim facturaAUbicar As factura
    Protected esHeredada As Boolean = False
    Protected usaProductoCalculo As Boolean = False
    Protected usaProductoStock As Boolean = False
    ''' <summary>
    ''' Re-entrancy guard for AcomodarFiltros, which resizes GroupBox1 and is itself called from
    ''' GroupBox1's SizeChanged handler.
    ''' </summary>
    Private acomodandoFiltros As Boolean = False
    Private bgsPrefactura As New BindingSource
    ''' <summary>
    ''' Passed to CargarPrefacturasPendientes; when True it also disables the invoicing entries of
    ''' the context menu, and nothing in this class sets it to True.
    ''' </summary>
    Private soloPropias As Boolean = False
    ''' <summary>
    ''' Declared without a type, so it is an Object holding a Boolean. It is evaluated once per
    ''' instance: True when an active salutation template exists whose category is "FACTURA
    ''' CLIENTE". Together with the point of sale's mail flag, it gates the e-mail step after a
    ''' separated-guarantee invoice.
    ''' </summary>
    Private existePlantillaMail = ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")
#End Region

    ''' <summary>
    ''' Raised after a prefactura is created (ALTA) or invoiced (CARGA_FACTURA), so a hosting screen
    ''' can refresh its own data.
    ''' </summary>
    Public Event RefreshNeeded(ByVal motivo As ClsEnumerados.MotivoRefresh)

#Region "Constructores"

    ''' <summary>
    ''' Administrative mode: the date range starts at today, and PrepararFiltrosAdm shows the filter
    ''' checkbox, which makes btnBuscar_Click read the checkbox instead of the sender.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()


        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        desde = ClsMain.FechaHoy
        hasta = ClsMain.FechaHoy
        setFechas(desde, hasta)

        PrepararFiltrosAdm()
    End Sub

    ''' <summary>
    ''' Single-client mode: ClsFV.Cliente.id &gt; 0 makes the load and every later refresh use the
    ''' entity search. The refresh button is hidden, so only btnBuscar triggers a reload.
    ''' </summary>
    Public Sub New(ByVal Cliente As cliente)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()


        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ClsFV.Cliente = Cliente
        ' These assign the fields only. Unlike the default constructor, setFechas is not called
        ' here.
        desde = ClsMain.FechaHoy.AddMonths(-5)
        hasta = ClsMain.FechaHoy
        Me.btnActualizarPrefacturas.Visible = False
    End Sub

    ''' <summary>
    ''' Cash-operation mode: MostrarInfoCajaOperacion later uses the operation's id to lock the
    ''' filters, and btnBuscar_Click passes it to the entity search.
    ''' </summary>
    Public Sub New(ByVal CajaOperacion As caja_operacion)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ClsFV.CajaOperacionFiltro = CajaOperacion
    End Sub

#End Region

    ''' <summary>
    ''' Runs the same setup as the Load event without showing the form, for hosts that embed the tab
    ''' page obtained through Pestaña.
    ''' </summary>
    Public Sub Iniciar(desde As Date, hasta As Date)
        setFechas(desde, hasta)
        FrmAdmPrefacturas_Load(Me, Nothing)
    End Sub

    Public ReadOnly Property Pestaña As TabPage
        Get
            Return tbpPrefacturas
        End Get
    End Property
    ''' <summary>
    ''' Order matters here. Styles are applied and the branch and vendor combos are filled before
    ''' the layout and the cash-operation lock, because both depend on the combos' visibility and
    ''' values. The first search runs last.
    ''' </summary>
    Private Sub FrmAdmPrefacturas_Load(sender As Object, e As EventArgs) Handles Me.Load
        AdecuarEstilos()

        With cbxSucursal
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsEnumerados.Instancia.get_lst_SucursalesSesionTodas
            .SelectedValue = ClsVariablesSesion.Instancia.Sucursal.id
        End With
        modFunciones.FuncUtiles.cbxAjustaAncho(cbxSucursal)

        CargarVendedores()
        AcomodarFiltros()
        AdecuarPermisos()

        MostrarInfoCajaOperacion()

        ' A client in context (id > 0) starts with the entity search; otherwise the refresh sender
        ' loads pending prefacturas, unless the filter checkbox is visible.
        If ClsFV.Cliente.id > 0 Then
            btnBuscar_Click(btnBuscar, Nothing)
        Else
            btnBuscar_Click(btnActualizarPrefacturas, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Simulates a tab change so that the first display reloads the list and installs the full
    ''' hotkey set, the same as when the user returns to this tab.
    ''' </summary>
    Private Sub FrmAdmFactuasVta_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        tbcPestanias_SelectedIndexChanged(tbpPrefacturas.Parent, New EventArgs())
    End Sub

    Private Sub AdecuarEstilos()
        ClsEst.AplicarEstilo(Me, False)

        ' False installs only the two hotkeys bound to btnNuevaPrefac; the shared key handling and
        ' basic hotkeys are added once the tab becomes active.
        ColocarHotKeys(False)

        btnAnularPrefactura.Image = My.Resources.Resources.lock

        colFore = dgvPreFacturas.DefaultCellStyle.ForeColor
        colBack = dgvPreFacturas.DefaultCellStyle.BackColor
        colSelFore = dgvPreFacturas.DefaultCellStyle.SelectionForeColor
        colSelBack = dgvPreFacturas.DefaultCellStyle.SelectionBackColor
    End Sub

    Private Sub AdecuarPermisos()

    End Sub

    ''' <summary>
    ''' Runs only when a cash operation was passed in (id &gt; 0). It fixes the range from the
    ''' opening time to the closing time, or to today while the operation is still open. It also
    ''' disables the dates and the branch so the user cannot widen the search, and hides the
    ''' toolbar.
    ''' </summary>
    Private Sub MostrarInfoCajaOperacion()
        With ClsFV.CajaOperacionFiltro
            If .id > 0 Then
                dtpDesde.Value = .apertura
                dtpDesde.Enabled = False
                dtpHasta.Enabled = False
                cbxSucursal.Enabled = False
                cbxSucursal.SelectedValue = .Caja.sucursal_id
                If .vCerrada Then dtpHasta.Value = .cierre Else dtpHasta.Value = ClsMain.FechaHoy

                gbxFacturas.Text = String.Format("Facturas de la Caja {0} abierta el {1} por {2}", .Caja.nombre, .apertura.ToString("g"), .Usuario.ApeyNom)
                tsPrefactura.Visible = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Para utilizar el formulario desde otro lado, sin necesidad de pasar por el proceso de ShowDialog.
    ''' </summary>
    Public Sub setFechas(desde As Date, hasta As Date)
        dtpDesde.Value = desde
        dtpHasta.Value = hasta
    End Sub


    ''' <summary>
    ''' Busca la factura por fecha y la resalta.
    ''' </summary>
    ''' <param name="unaFactura"></param>
    Public Sub UbicarFactura(unaFactura As factura)
        dtpDesde.Value = unaFactura.fecha
        dtpHasta.Value = unaFactura.fecha
        cbxSucursal.SelectedValue = 0

        btnBuscar_Click(btnBuscar, Nothing)

        For Each row As DataGridViewRow In dgvPreFacturas.SelectedRows
            row.Selected = False
        Next
        For Each row As DataGridViewRow In dgvPreFacturas.Rows
            If DirectCast(row.DataBoundItem, prefactura).factura_id = unaFactura.id Then
                row.Selected = True
                dgvPreFacturas.CurrentCell = row.Cells(colFacNro.Index)
                Exit For
            End If
        Next

        ' Called explicitly so that ClsFV.Prefactura and the line and payment grids follow the row
        ' chosen in code.
        dgvPreFacturas_SelectionChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The search mode comes from the sender. When the filter checkbox is visible (administrative
    ''' mode), the checkbox alone decides, whatever the sender. Otherwise btnBuscar means filtered
    ''' by entity and btnActualizarPrefacturas means pending only, and any other sender does
    ''' nothing. For example, in client mode a call with btnActualizarPrefacturas loads pending
    ''' prefacturas.
    ''' </summary>
    Protected Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click, btnActualizarPrefacturas.Click
        Dim valorActivacionFiltros As Boolean
        If chkActivarFiltros.Visible Then
            valorActivacionFiltros = chkActivarFiltros.Checked
        ElseIf sender Is btnBuscar Then
            valorActivacionFiltros = True
        ElseIf sender Is btnActualizarPrefacturas Then
            valorActivacionFiltros = False
        Else
            Exit Sub
        End If

        If valorActivacionFiltros Then
            ' Filtered searches are refused when the role's restriction rejects the start date;
            ' the grid then keeps its previous contents.
            If Not rol_restriccion.ValidarFechaConsulta(dtpDesde.Value) Then Exit Sub
            If chkActivarFiltros.Visible Then
                ClsFV.CargarPrefacturasPendientesFiltradas(dtpDesde.Value, dtpHasta.Value, cbxSucursal.SelectedValue, VendedorFiltroId())
            Else
                ' Outside administrative mode the filtered search uses the entity loader with
                ' Integer.MaxValue and the cash-operation id, which is 0 when no operation was
                ' given.
                ClsFV.CargarPrefacturasDeEntidad(dtpDesde.Value, dtpHasta.Value, cbxSucursal.SelectedValue, Integer.MaxValue, ClsFV.CajaOperacionFiltro.id)
            End If

        Else
            ClsFV.CargarPrefacturasPendientes(soloPropias)
        End If
        ' Both paths bind a new SortList over LstPreFacturas.
        dgvPreFacturas.DataSource = New SortList(Of prefactura)(ClsFV.LstPreFacturas)
        ' Rebinding can leave the selection event unfired, so ClsFV.Prefactura is synced
        ' explicitly against the new rows.
        dgvPreFacturas_SelectionChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Stores the current row's prefactura in ClsFV, or Nothing when the grid is empty. The line
    ''' and payment grids are rebuilt from that value, and then the line selection is synced in
    ''' turn.
    ''' </summary>
    Protected Sub dgvPreFacturas_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPreFacturas.SelectionChanged
        If dgvPreFacturas.CurrentRow?.DataBoundItem IsNot Nothing Then
            ClsFV.Prefactura = DirectCast(dgvPreFacturas.CurrentRow.DataBoundItem, prefactura)
            gbxLineas.Text = "Items de la Prefactura Nro: " & DirectCast(dgvPreFacturas.CurrentRow.DataBoundItem, prefactura).nro_prefactura
        Else
            ClsFV.Prefactura = Nothing
            gbxLineas.Text = "Items de la Prefactura"
        End If
        ClsFV.ActualizarGrillaPrefactura(dgvPreFacturaLineas)
        dgvPagos.DataSource = ClsFV.Prefactura.lst_PrefacturaPago

        dgvPreFacturaLineas_SelectionChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The ticket column is shown only when at least one loaded prefactura has a ticket value.
    ''' Annulled rows get a strikeout font and all others a regular one, so rows reused after a
    ''' rebind do not keep a stale style.
    ''' </summary>
    Private Sub dgvPrefacturas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPreFacturas.DataBindingComplete
        colTicketProforma.Visible = ClsFV.LstPreFacturas.Exists(Function(x) Not String.IsNullOrWhiteSpace(x.ticket_proforma))
        For Each r As DataGridViewRow In dgvPreFacturas.Rows
            With DirectCast(r.DataBoundItem, prefactura)
                If .v_estaAnulada Then
                    r.DefaultCellStyle.Font = New Font(dgvPreFacturas.DefaultCellStyle.Font.FontFamily, dgvPreFacturas.DefaultCellStyle.Font.Size, FontStyle.Strikeout)
                Else
                    r.DefaultCellStyle.Font = New Font(dgvPreFacturas.DefaultCellStyle.Font.FontFamily, dgvPreFacturas.DefaultCellStyle.Font.Size, FontStyle.Regular)
                End If
            End With
        Next
    End Sub

#Region "Manejo de botones"
    ''' <summary>
    ''' Enter in either date picker runs the same search as btnBuscar.
    ''' </summary>
    Private Sub dtpVenta_KeyPress(sender As Object, e As Windows.Forms.KeyPressEventArgs) Handles dtpHasta.KeyPress, dtpDesde.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            btnBuscar_Click(btnBuscar, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Overridable so a derived form can replace how a new prefactura is created. With a client in
    ''' context, the creation form gets that client's entity and extra flags; otherwise only the
    ''' entity and the "PREFACTURA" type.
    ''' </summary>
    Protected Overridable Sub btnNuevaPrefac_Click(sender As Object, e As EventArgs) Handles btnNuevaPrefac.Click
        Dim frm As Form
        If ClsFV.Cliente.id > 0 Then
            frm = ClsPermisos.loadMForm(New FrmFacturaExistencia("PREFACTURA", True, False, ClsFV.Cliente.Entidad, True, Nothing, "", False))
        Else
            frm = ClsPermisos.loadMForm(New FrmFacturaExistencia(ClsFV.Cliente.Entidad, False, "PREFACTURA"))
        End If

        frm.MdiParent = Nothing
        If frm.ShowDialog = DialogResult.OK Then
            If ClsFV.Cliente.id > 0 Then
                ' The client is reloaded from the database after the dialog in both outcomes, so
                ' client data that the creation form may have changed is picked up.
                ClsFV.Cliente.FillBycliente(ClsFV.Cliente.id, ClsVariablesSesion.Instancia.getConn)
                btnBuscar_Click(btnBuscar, Nothing)
            Else
                btnBuscar_Click(btnActualizarPrefacturas, Nothing)
            End If
            dgvPreFacturas_SelectionChanged(Nothing, Nothing)
            RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.ALTA)
        Else
            ClsFV.Cliente.FillBycliente(ClsFV.Cliente.id, ClsVariablesSesion.Instancia.getConn)
        End If
    End Sub
    ''' <summary>
    ''' Enables menu entries for the current row just before the menu opens. The row is refreshed
    ''' first. If, outside client mode, it has been invoiced in the meantime (factura_id &gt; 0),
    ''' the list is reloaded and the menu is cancelled rather than offering actions on stale data.
    ''' </summary>
    Private Sub cmsPrefacturas_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsPreFacturas.Opening
        btnPfDistBelvitix.Visible = ClsVariablesSesion.Instancia.cfg.proyecto = cfg_Configuracion.cfg_proyecto.DIST_BELVITIX
        If dgvPreFacturas.CurrentRow IsNot Nothing Then
            PrefacturaSeleccionada.Refresh()
            If ClsFV.Cliente.id = 0 AndAlso PrefacturaSeleccionada.factura_id > 0 Then
                MessageBox.Show("Otro proceso modifico los datos del formulario. Se van a refrescar los datos.")
                btnBuscar_Click(btnActualizarPrefacturas, Nothing)
                e.Cancel = True
                Exit Sub
            End If

            ' Non-credit-note prefacturas are always editable. A credit note becomes editable at
            ' the first line that points through its "factura_linea_id" adicional to a line of a
            ' non-annulled invoice, where that line either has no credit/debit record yet or its
            ' latest one belongs to an annulled invoice. For example, one line whose invoice was
            ' already credited by a still-valid note keeps it locked.
            Dim sePuedeEditar As Boolean
            If PrefacturaSeleccionada.tipo_factura = "NOTA DE CREDITO" Then
                For Each l In PrefacturaSeleccionada.lst_PrefacturaLinea
                    Dim facLinea As New factura_linea
                    Dim s As String = l.getAdicional("factura_linea_id")
                    If IsNumeric(s) AndAlso Val(s) > 0 Then
                        facLinea.FillByfactura_linea(Val(s), ClsVariablesSesion.Instancia.getConn)
                        If facLinea IsNot Nothing AndAlso facLinea.id = 0 Then Continue For
                        If facLinea.Factura.anulado = 0 Then
                            If Not facLinea.lst_CredDeb.Any OrElse Not facLinea.lst_CredDeb.Last.Cred_Deb_Linea.Factura.anulado = 0 Then
                                sePuedeEditar = True
                                Exit For
                            End If
                        End If
                    End If
                Next
            Else
                sePuedeEditar = True
            End If

            ' A line that uses an advance payment already reconciled blocks only the test-invoice
            ' action.
            Dim tieneAnticipoConciliado = PrefacturaSeleccionada.lst_PrefacturaLinea.Exists(Function(x) x.vEsAnticipoUtilizado AndAlso x.vFacturaAnticipoAdic.conciliado)
            ' Test invoicing is blocked when any payment method has operacion_conciliada = "SI",
            ' while real invoicing just below is blocked when any has "NO". Both also need the
            ' prefactura to be not annulled, not invoiced (factura_id = 0), soloPropias to be
            ' False and sePuedeEditar to be True.
            btnCargarFacturaPrueba.Enabled = Not tieneAnticipoConciliado AndAlso Not PrefacturaSeleccionada.v_estaAnulada AndAlso PrefacturaSeleccionada.factura_id = 0 AndAlso Not soloPropias AndAlso Not PrefacturaSeleccionada.lst_PrefacturaPago.Exists(Function(x) x.FormaPago.operacion_conciliada = "SI") AndAlso sePuedeEditar
            btnCargarFactura.Enabled = Not PrefacturaSeleccionada.v_estaAnulada AndAlso PrefacturaSeleccionada.factura_id = 0 AndAlso Not soloPropias AndAlso Not PrefacturaSeleccionada.lst_PrefacturaPago.Exists(Function(x) x.FormaPago.operacion_conciliada = "NO") AndAlso sePuedeEditar
            btnModificar.Enabled = If(PrefacturaSeleccionada.v_estaAnulada OrElse PrefacturaSeleccionada.factura_id <> 0, False, sePuedeEditar)
            btnFacturarConGarantiaSeparada.Visible = cfg_Configuracion.Param_FACTURAR_GARANTIA_SEPARADA
            btnFacturarConGarantiaSeparada.Enabled = If(PrefacturaSeleccionada.v_estaAnulada OrElse PrefacturaSeleccionada.factura_id <> 0 OrElse soloPropias, False, sePuedeEditar)

            Dim message = ""
            ' sePuedeAnularPrefac returns the reason through message, which becomes the tooltip so
            ' a disabled annul entry explains itself.
            btnAnularPrefactura.Enabled = ClsFV.sePuedeAnularPrefac(PrefacturaSeleccionada, message)
            btnAnularPrefactura.ToolTipText = message

            ' Invoicing to another client mirrors the availability of the matching same-client
            ' actions.
            btnFacturarAOtroCliente.Enabled = btnCargarFactura.Enabled
            btnFacturarPruebaAOtroCliente.Enabled = btnCargarFacturaPrueba.Enabled

            btnImprimir.Visible = cfg_Configuracion.Param_IMPRIME_COMPROBANTE_PREFACTURA
            btnImprimir.Enabled = True

            ' These remito entries are visible only for the project configuration checked at the
            ' top of this handler; annulled prefacturas cannot print them.
            If btnPfDistBelvitix.Visible Then
                btnPfDistBelvitix.Enabled = True
                btnPfImprimirRemito.Enabled = Not PrefacturaSeleccionada.v_estaAnulada
                btnPfImprimirRemitoSinValor.Enabled = Not PrefacturaSeleccionada.v_estaAnulada
                btnPfImprimirRemitoPrefactura.Enabled = Not PrefacturaSeleccionada.v_estaAnulada
            End If

            'Imprimir contrato de Adhesión
            btnImprimirContrato.Visible = cfg_Configuracion.Param_USA_CONTRATO_CTA_CTE
            ' The contract entry is enabled only when at least one payment uses the "CTA CTE"
            ' payment type; otherwise the tooltip states why.
            If cfg_Configuracion.Param_USA_CONTRATO_CTA_CTE AndAlso Not IsNothing(PrefacturaSeleccionada) Then
                If PrefacturaSeleccionada.lst_PrefacturaPago.Exists(Function(x) x.FormaPago.tipo = "CTA CTE") Then
                    btnImprimirContrato.Enabled = True
                    btnImprimirContrato.ToolTipText = "Imprimir contrato de adhesión y/o apertura de crédito"
                Else
                    btnImprimirContrato.Enabled = False
                    btnImprimirContrato.ToolTipText = String.Format("La prefactura no tiene un pago realizado en {0}", "CTA CTE")
                End If
            End If
        Else
            ' With no current row every menu entry is disabled, but the menu still opens.
            For Each it As ToolStripItem In cmsPreFacturas.Items
                it.Enabled = False
            Next
        End If

    End Sub
    ''' <summary>
    ''' The line object is read from the colLinPrefacturaLinea cell; TryCast leaves
    ''' ClsFV.PrefacturaLinea as Nothing if the cell holds anything else.
    ''' </summary>
    Private Sub dgvPreFacturaLineas_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPreFacturaLineas.SelectionChanged
        If dgvPreFacturaLineas.CurrentRow IsNot Nothing Then
            ClsFV.PrefacturaLinea = TryCast(dgvPreFacturaLineas.CurrentRow.Cells(colLinPrefacturaLinea.Index).Value, prefactura_linea)
        Else
            ClsFV.PrefacturaLinea = Nothing
        End If
    End Sub

    Private Sub dgvFacturaLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPreFacturaLineas.DataBindingComplete
        ' The interest column appears only when some line not marked deleted (EstadoFila "D") has
        ' non-zero interest; the bultos column appears when some product has a bulto property
        ' value above zero.
        colPrefacLinInteres.Visible = ClsFV.Prefactura.lst_PrefacturaLinea.Exists(Function(x) Not x.EstadoFila = "D" And Not x.interes = 0)
        colBultos.Visible = ClsFV.Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.Producto.vPropiedadProductoBultoValor > 0)
    End Sub

    ''' <summary>
    ''' Users without the stored "ANULAR PREFACTURA" authorization must pass the authorization
    ''' dialog. The confirmation defaults to No. Annulment runs in one transaction that is rolled
    ''' back on any exception.
    ''' </summary>
    Private Sub btnAnularPrefactura_Click(sender As Object, e As EventArgs) Handles btnAnularPrefactura.Click
        If dgvPreFacturas.CurrentRow IsNot Nothing Then
            Dim frm As FrmAutorizar = New FrmAutorizar(ClsVariablesSesion.Instancia, "ANULAR PREFACTURA", "")

            If Not usuario_autorizado.EstaAutorizado("ANULAR PREFACTURA", 0) Then
                If Not frm.ShowDialog() = DialogResult.OK Then
                    Exit Sub
                End If
            End If

            If MessageBox.Show("¿Está seguro de que desea anular la Prefactura?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ClsFV.Prefactura = PrefacturaSeleccionada()
                Dim esNotaCredito As Boolean = ClsFV.Prefactura.tipo_factura = "NOTA DE CREDITO"
                Dim anula As Boolean = False

                ClsFV.IniciarTrn()
                Try
                    ClsFV.AnularPrefactura(anula, esNotaCredito)
                    ClsFV.gettrn.Commit()
                Catch ex As Exception
                    ClsFV.gettrn.Rollback()
                    MessageBox.Show("Ha ocurrido un error." & vbNewLine & ex.Message, "Atención")
                End Try

                ' The success message and reload run only when anula comes back True from
                ' AnularPrefactura; a failed or declined annulment leaves the list untouched.
                If anula Then
                    MessageBox.Show("La prefactura ha sido anulada.", "Éxito")
                    ' IIf picks whichever search button is visible, so the reload uses the same
                    ' mode that filled the grid.
                    btnBuscar_Click(IIf(btnBuscar.Visible, btnBuscar, btnActualizarPrefacturas), Nothing)
                End If
            End If

        End If
    End Sub
    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click

        If dgvPreFacturas.CurrentRow IsNot Nothing Then
            ClsFV.ImprimirComprobantePrefactura()
        End If
    End Sub

    Private Sub btnImprimirContrato_Click(sender As Object, e As EventArgs) Handles btnImprimirContrato.Click
        ' Prints a contract for the selected prefactura, using the fixed report name passed here.
        If dgvPreFacturas.CurrentRow IsNot Nothing Then ClsFV.ImprimirContrato("CONTRATO TALRIRIO CONFORT", PrefacturaSeleccionada)
    End Sub
    ''' <summary>
    ''' Opens a non-modal viewer with the sale-voucher report loaded from the current row; False
    ''' requests the version with values.
    ''' </summary>
    Private Sub btnPfImprimirRemito_Click(sender As Object, e As EventArgs) Handles btnPfImprimirRemito.Click
        If dgvPreFacturas.CurrentRow IsNot Nothing AndAlso dgvPreFacturas.CurrentRow.DataBoundItem IsNot Nothing Then
            Dim frm As New FrmConsultaReports
            Dim Rpt As New rptComprobanteVenta(ClsVariablesSesion.Instancia)
            'Remito
            Rpt.CargarDatos(Nothing, False, dgvPreFacturas.CurrentRow.DataBoundItem)
            frm.ReportViewer1.Report = Rpt
            frm.ReportViewer1.RefreshReport()

            frm.Show()
        End If
    End Sub

    ''' <summary>
    ''' Same report as the one with values, but True asks CargarDatos for the version without
    ''' values.
    ''' </summary>
    Private Sub btnPfImprimirRemitoSinValor_Click(sender As Object, e As EventArgs) Handles btnPfImprimirRemitoSinValor.Click
        If dgvPreFacturas.CurrentRow IsNot Nothing AndAlso dgvPreFacturas.CurrentRow.DataBoundItem IsNot Nothing Then
            Dim frm As New FrmConsultaReports
            Dim Rpt As New rptComprobanteVenta(ClsVariablesSesion.Instancia)
            'Remito S/Valor
            Rpt.CargarDatos(Nothing, True, dgvPreFacturas.CurrentRow.DataBoundItem)
            frm.ReportViewer1.Report = Rpt
            frm.ReportViewer1.RefreshReport()

            frm.Show()
        End If
    End Sub

    ''' <summary>
    ''' The remito values printed last are kept as adicionales on the prefactura. With no stored
    ''' declared value, the user is asked for everything. Otherwise the user may choose to edit them
    ''' or, by default, reuse them. On reuse, an empty or zero stored declared value falls back to
    ''' v_Total, and an empty stored quantity becomes 0.
    ''' </summary>
    Private Sub btnPfImprimirRemitoPrefactura_Click(sender As Object, e As EventArgs) Handles btnPfImprimirRemitoPrefactura.Click
        If dgvPreFacturas.CurrentRow IsNot Nothing AndAlso dgvPreFacturas.CurrentRow.DataBoundItem IsNot Nothing Then
            Dim preFac As prefactura = DirectCast(dgvPreFacturas.CurrentRow.DataBoundItem, prefactura)
            Dim frm As New FrmConsultaReports
            Dim descripcion As String = Nothing
            Dim Cantidad As Integer = 0
            Dim transporte As String = Nothing
            Dim valorDeclarado As Decimal

            If String.IsNullOrWhiteSpace(preFac.getAdicional("valor_declarado_remito")) Then
                CargarDatosRemitoPrefBelvitix(frm, preFac, Cantidad, valorDeclarado, transporte, descripcion, False)
            ElseIf MessageBox.Show("¿Desea modificar los datos del último remito impreso?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                CargarDatosRemitoPrefBelvitix(frm, preFac, Cantidad, valorDeclarado, transporte, descripcion, False)
            Else
                descripcion = preFac.getAdicional("descripcion_linea_remito")
                Cantidad = If(preFac.getAdicional("cantidad_linea_remito") = "", 0, preFac.getAdicional("cantidad_linea_remito"))
                transporte = preFac.getAdicional("transporte_remito")
                If preFac.getAdicional("valor_declarado_remito") = "" Then
                    valorDeclarado = preFac.v_Total
                ElseIf preFac.getAdicional("valor_declarado_remito") = 0 Then
                    valorDeclarado = preFac.v_Total
                Else
                    valorDeclarado = preFac.getAdicional("valor_declarado_remito")
                End If
                CargarDatosRemitoPrefBelvitix(frm, preFac, Cantidad, valorDeclarado, transporte, descripcion)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Cantidad, valorDeclarado, transporte and descripcion are ByVal here, so the prompt functions
    ''' update local copies only. Any prompt returning False aborts before anything is stored or
    ''' printed. The resulting values are written back as adicionales. A quantity of 0 is stored as
    ''' "" and a non-positive declared value as 0, which is what the reuse branch of the caller
    ''' reads. The list is then reloaded.
    ''' </summary>
    Private Sub CargarDatosRemitoPrefBelvitix(ByRef frm As FrmConsultaReports, preFac As prefactura, Cantidad As Integer, valorDeclarado As Decimal, transporte As String, descripcion As String, Optional reimpresion As Boolean = True)
        If Not reimpresion Then
            If Not DescripcionLineaRemPrefBelvitix(descripcion, Cantidad, preFac) Then Exit Sub
            If Not TransporteRemPrefBelvitix(transporte, preFac) Then Exit Sub
            If Not ValorDeclaradoRemPrefBelvitix(valorDeclarado, preFac) Then Exit Sub
        End If

        Dim Rpt As New rptRemitoDistrBelvitix
        Dim clsFacVta As New ClsFacturaVta
        clsFacVta.Prefactura = preFac
        clsFacVta.Prefactura.setAdicional("descripcion_linea_remito", descripcion)
        If Cantidad > 0 Then clsFacVta.Prefactura.setAdicional("cantidad_linea_remito", Cantidad) Else clsFacVta.Prefactura.setAdicional("cantidad_linea_remito", "")
        If valorDeclarado > 0 Then clsFacVta.Prefactura.setAdicional("valor_declarado_remito", valorDeclarado) Else clsFacVta.Prefactura.setAdicional("valor_declarado_remito", 0D)
        clsFacVta.Prefactura.setAdicional("transporte_remito", transporte)
        ' The observation text passed to the report is built from the prefactura's entity data,
        ' not from the values entered in the prompts.
        Rpt.CargarDatos(preFac, ObservacionRemPrefFactBelvitix(preFac), descripcion, Cantidad, valorDeclarado, transporte)
        frm.ReportViewer1.Report = Rpt
        frm.ReportViewer1.RefreshReport()

        frm.Show()
        btnBuscar_Click(IIf(btnBuscar.Visible, btnBuscar, btnActualizarPrefacturas), Nothing)
    End Sub

#Region "FUNCIONALIDAD PARA Dist. Curuzú"
    ''' <summary>
    ''' Answering Yes to a detailed print (the default) clears the description and sets the quantity
    ''' to 0. Answering No asks for a description, where blank becomes "Bulto". It then asks for a
    ''' quantity that defaults to the stored quantity, or to the count of lst_Productos_stk when
    ''' none is stored. Cancelling either dialog returns False.
    ''' </summary>
    Private Function DescripcionLineaRemPrefBelvitix(ByRef descripcion As String, ByRef cantidad As Integer, preFac As prefactura) As Boolean
        If MessageBox.Show("¿Desea Imprimir Detallado?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.No Then
            Dim f2 As New modFunciones.FrmIngresar("Cargue los datos del producto", "Descripción", preFac.getAdicional("descripcion_linea_remito"), "S"c, 0D, True, True)
            Dim f2Parent = CType(f2, Form)
            modEstilos.ClsEstilo.AplicarEstilo(f2Parent, ClsVariablesSesion.Instancia)
            f2 = CType(f2Parent, FrmIngresar)

            If f2.ShowDialog = DialogResult.OK Then
                If String.IsNullOrWhiteSpace(f2.Tag) Then
                    descripcion = "Bulto"
                Else
                    descripcion = f2.Tag
                End If

                Dim defaultCant As Integer = If(preFac.getAdicional("cantidad_linea_remito") = "", preFac.lst_Productos_stk.Count, preFac.getAdicional("cantidad_linea_remito"))
                Dim f3 As New modFunciones.FrmIngresar("Cargue la cantidad del producto", "Cantidad", defaultCant, "I"c, 0D, True, False)
                Dim f3Parent = CType(f3, Form)
                modEstilos.ClsEstilo.AplicarEstilo(f3Parent, ClsVariablesSesion.Instancia)
                f3 = CType(f3Parent, FrmIngresar)

                If f3.ShowDialog = DialogResult.OK Then
                    ' Tag carries the entered value back from FrmIngresar and is converted to
                    ' Integer implicitly.
                    cantidad = f3.Tag
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            descripcion = ""
            cantidad = 0
        End If

        Return True
    End Function
    ''' <summary>
    ''' Keeping the transport (the default answer) uses the client's "Transporte" adicional and asks
    ''' for confirmation when it is blank. Changing it opens an input that defaults to the stored
    ''' transporte_remito, or to the client's value when none is stored. Cancelling returns False.
    ''' </summary>
    Private Function TransporteRemPrefBelvitix(ByRef transporte As String, preFac As prefactura) As Boolean
        If MessageBox.Show("¿Desea Cambiar el Transporte?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
            transporte = preFac.Cliente.getAdicional("Transporte")
            If String.IsNullOrWhiteSpace(transporte) Then
                If MessageBox.Show("¿No se cargaron los datos de la transportadora para este cliente desea seguir?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then Return False
            End If
        Else
            Dim defaultTransporte As String = If(String.IsNullOrWhiteSpace(preFac.getAdicional("transporte_remito")), preFac.Cliente.getAdicional("Transporte"), preFac.getAdicional("transporte_remito"))
            Dim Fs1 As New modFunciones.FrmIngresar("Indique los datos del transporte", "Descripción", defaultTransporte, "V"c, 0D, False, True)
            Dim FsParent = CType(Fs1, Form)
            modEstilos.ClsEstilo.AplicarEstilo(FsParent, ClsVariablesSesion.Instancia)
            Fs1 = CType(FsParent, FrmIngresar)

            If Fs1.ShowDialog = DialogResult.OK Then
                transporte = Fs1.Tag
            Else : Return False : End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Changing the value opens an input seeded with the stored declared value, or v_Total when
    ''' that is empty or 0. Keeping it, the default answer, always uses v_Total, even when an
    ''' earlier remito stored a different value.
    ''' </summary>
    Private Function ValorDeclaradoRemPrefBelvitix(ByRef valorDeclarado As Decimal, preFac As prefactura) As Boolean
        If MessageBox.Show("¿Desea cambiar el valor Declarado?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Dim defaultValDeclarado As Decimal
            If preFac.getAdicional("valor_declarado_remito") = "" Then
                defaultValDeclarado = preFac.v_Total
            ElseIf preFac.getAdicional("valor_declarado_remito") = 0 Then
                defaultValDeclarado = preFac.v_Total
            Else
                defaultValDeclarado = preFac.getAdicional("valor_declarado_remito")
            End If

            Dim f2 As New modFunciones.FrmIngresar("Declare el Valor de los Productos", "Valor", defaultValDeclarado, "D"c, 0D, True, True)
            Dim f2Parent = CType(f2, Form)
            modEstilos.ClsEstilo.AplicarEstilo(f2Parent, ClsVariablesSesion.Instancia)
            f2 = CType(f2Parent, FrmIngresar)

            If f2.ShowDialog = DialogResult.OK Then
                valorDeclarado = f2.Tag
            Else : Return False : End If
        Else
            valorDeclarado = preFac.v_Total
        End If
        Return True
    End Function
    ''' <summary>
    ''' Produces four lines of entity data: tax id and name, address with province and locality,
    ''' phone numbers, and tax condition.
    ''' </summary>
    Private Function ObservacionRemPrefFactBelvitix(Fac As prefactura) As String
        Return String.Format("CUIT:{0} / Cliente: {1}{2}", Fac.Entidad.cuitOdni, Fac.Entidad.ApeyNom, Environment.NewLine) +
                      String.Format("Domicilio: {0} / {1} / {2}{3}",
                                    Fac.Entidad.domicilio, Fac.Entidad.Localidad.Provincia.nombre, Fac.Entidad.Localidad.nombre, Environment.NewLine) +
                      String.Format("Teléfono: {0}{1}", Fac.Entidad.v_telefonosLinea, Environment.NewLine) +
                      String.Format("Condición Cliente: {0} ", Fac.Entidad.iva)

    End Function
#End Region
    ''' <summary>
    ''' Editing is allowed when the prefactura was registered by the session user, when the user
    ''' holds the stored authorization, or when the authorization dialog succeeds. OrElse shows the
    ''' dialog only if both earlier checks fail. Sales and returns open the invoice form with a
    ''' clone; other types open the credit/debit note form.
    ''' </summary>
    Private Sub btnModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
        If dgvPreFacturas.CurrentRow IsNot Nothing Then
            Dim frmAutorizar As FrmAutorizar = New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PREFACTURA OTRO VENDEDOR", "")
            If ClsFV.Prefactura.usuario_registra_id = ClsVariablesSesion.Instancia.Usuario.id OrElse usuario_autorizado.EstaAutorizado("MODIFICAR PREFACTURA OTRO VENDEDOR", 0) OrElse frmAutorizar.ShowDialog = DialogResult.OK Then
                If ClsFV.Prefactura.tipo_factura = "VENTA" Or ClsFV.Prefactura.vEsDevolucion Then
                    Dim frm = ClsPermisos.loadForm(New FrmFacturaExistencia(ClsFV.Prefactura.Clone(), ClsFV.Prefactura.conciliado), True)
                    frm.MdiParent = Nothing

                    If frm.ShowDialog Then
                        If ClsFV.Cliente.id > 0 Then
                            btnBuscar_Click(btnBuscar, Nothing)
                        Else
                            btnBuscar_Click(btnActualizarPrefacturas, Nothing)
                        End If
                    End If
                Else

                    Dim frm As New FrmPreNotaCD(ClsFV.Prefactura)
                    frm.MdiParent = Nothing

                    If frm.ShowDialog Then
                        If ClsFV.Cliente.id > 0 Then
                            btnBuscar_Click(btnBuscar, Nothing)
                        Else
                            btnBuscar_Click(btnActualizarPrefacturas, Nothing)
                        End If
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both buttons share this handler: the real-invoice button passes esFactura True, the test
    ''' button False. The form gets Clone() of ClsFV.Prefactura. After OK the list is reloaded in
    ''' the current mode and CARGA_FACTURA is raised.
    ''' </summary>
    Private Sub btnCargarFactura_Click(sender As Object, e As EventArgs) Handles btnCargarFactura.Click, btnCargarFacturaPrueba.Click
        Dim esFactura As Boolean = (sender Is btnCargarFactura)
        Dim frm As Form
        frm = ClsPermisos.loadMForm(New FrmFacturaExistencia(ClsFV.Prefactura.Clone(), esFactura, "FACTURA", Nothing, True, Nothing))
        frm.MdiParent = Nothing

        If frm.ShowDialog = DialogResult.OK Then
            If ClsFV.Cliente.id > 0 Then
                btnBuscar_Click(btnBuscar, Nothing)
            Else
                btnBuscar_Click(btnActualizarPrefacturas, Nothing)
            End If
            RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.CARGA_FACTURA)
        End If
    End Sub

    ''' <summary>
    ''' The target client comes from DlgCliente's Tag as an entidad. Cancelling that dialog ends the
    ''' action before the invoice form opens.
    ''' </summary>
    Private Sub btnFacturarAOtroCliente_Click(sender As Object, e As EventArgs) Handles btnFacturarAOtroCliente.Click, btnFacturarPruebaAOtroCliente.Click
        Dim esFactura As Boolean = (sender Is btnFacturarAOtroCliente)

        Dim frmCliente As New DlgCliente
        Dim dr As DialogResult = frmCliente.ShowDialog()
        Dim cliente As entidad
        If dr = Windows.Forms.DialogResult.OK Then
            cliente = CType(frmCliente.Tag, entidad)

            Dim frm As Form
            frm = ClsPermisos.loadForm(New FrmFacturaExistencia(ClsFV.Prefactura.Clone(), esFactura, "FACTURA", cliente, True, Nothing), True)
            frm.MdiParent = Nothing

            If frm.ShowDialog = DialogResult.OK Then
                If ClsFV.Cliente.id > 0 Then
                    btnBuscar_Click(btnBuscar, Nothing)
                Else
                    btnBuscar_Click(btnActualizarPrefacturas, Nothing)
                End If
                RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.CARGA_FACTURA)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Reads the current row's bound item directly from the grid, so it can differ from
    ''' ClsFV.Prefactura until the selection handler runs; Nothing when no row is current.
    ''' </summary>
    Public Function PrefacturaSeleccionada() As prefactura
        Dim esPrefactura As prefactura
        If dgvPreFacturas.CurrentRow IsNot Nothing Then
            esPrefactura = dgvPreFacturas.CurrentRow.DataBoundItem
        Else
            esPrefactura = Nothing
        End If
        Return esPrefactura
    End Function

    ''' <summary>
    ''' Invoices a prefactura with its guarantee billed separately. The session user must have a
    ''' valid cash register, and the point of sale for the separate invoice must resolve without
    ''' error. The invoice form fills FacturaGarantiaSeparada. After OK that object is persisted
    ''' and, depending on the point of sale, authorised electronically or sent to a fiscal printer,
    ''' all in one transaction.
    ''' </summary>
    Private Sub btnFacturarConGarantiaSeparada_Click(sender As Object, e As EventArgs) Handles btnFacturarConGarantiaSeparadaFiscal.Click, btnFacturarConGarantiaSeparadaPrueba.Click
        If Not ClsVariablesSesion.Instancia.Usuario.CajaValida(True) Then Exit Sub

        Dim mensajeErrorFE As String = ""
        Dim isSuccess As Boolean = False
        Dim esFiscal As Boolean = (sender Is btnFacturarConGarantiaSeparadaFiscal)
        Dim FacturaGarantiaSeparada As New factura
        Dim errorFacGarantiaSeparada As String = ""
        ' The error text comes back through errorFacGarantiaSeparada; any non-blank text stops the
        ' action before the invoice form opens.
        Dim ptoVtaGarantiaSeparada As pto_vta = ClsFV.ObtenerPtoVtaFacturaGarantiaSeparada(esFiscal, errorFacGarantiaSeparada)

        If Not String.IsNullOrWhiteSpace(errorFacGarantiaSeparada) Then
            MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & errorFacGarantiaSeparada, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim frm As Form
        frm = ClsPermisos.loadMForm(New FrmFacturaExistencia(ClsFV.Prefactura.Clone(), False, "FACTURA", Nothing, False, FacturaGarantiaSeparada))
        frm.MdiParent = Nothing

        If frm.ShowDialog = DialogResult.OK Then
            Dim barraProg As Form = New Form()
            ClsFV.IniciarTrn()
            Try
                barraProg = FuncUtiles.CargarBarraDeProgreso()

                ClsFV.Factura = FacturaGarantiaSeparada
                ClsFV.CargarYPersistirFacturaGarantiaSeparada(esFiscal, ptoVtaGarantiaSeparada)
                ' Points of sale with TIPO_FACTURA "E" are authorised electronically. The returned
                ' number is saved inside the transaction. Any error message from the service is
                ' turned into an exception so that everything rolls back.
                If ClsFV.FacturaDeProductos.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then
                    Dim iFiscalAr As New modFiscal.ClsFiscal
                    Dim isConnectedAr As Boolean = iFiscalAr.ControlarSiTieneFiscal(ClsFV.FacturaDeProductos.Pto_vta.PtoVtaFiscal)
                    If isConnectedAr Then
                        Dim aux As String = ClsFV.FacturaDeProductos.vNroComprobanteContable
                        ClsFV.FacturaDeProductos.nro_factura = iFiscalAr.FacturaFiscal(ClsFV.FacturaDeProductos)
                        ClsFV.FacturaDeProductos.Update(ClsFV.getConn, ClsFV.gettrn)

                        If iFiscalAr.oFiscalElectronica.Errmensaje IsNot Nothing Then
                            If iFiscalAr.oFiscalElectronica._objFECAEResponse IsNot Nothing AndAlso iFiscalAr.oFiscalElectronica._objFECAEResponse.FeDetResp IsNot Nothing Then
                                ' The first observation of the first detail response is kept
                                ' before throwing, so the Catch block can pass it to
                                ' controlarMsjErrorFE after the rollback.
                                mensajeErrorFE = CType(iFiscalAr.oFiscalElectronica._objFECAEResponse.FeDetResp.First, modFiscal.wsfev1.FEDetResponse).Observaciones.First.Msg
                            End If
                            Throw New Exception(iFiscalAr.oFiscalElectronica.Errmensaje)
                        End If

                        ' If authorisation changed the accounting voucher number, the ledger entry
                        ' saved under the old number (aux) is updated to match.
                        If aux <> ClsFV.FacturaDeProductos.vNroComprobanteContable Then
                            ClsFV.Factura = ClsFV.FacturaDeProductos.CloneAll()
                            ClsFV.ModificaComprobanteAsientoFc(aux)
                        End If
                    Else
                        Throw New Exception(iFiscalAr.oFiscalElectronica.Errmensaje)
                    End If
                ElseIf ClsFV.FacturaDeProductos.Pto_vta.vEsFiscal AndAlso ClsFV.FacturaDeProductos.Pto_vta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                    Dim iFiscalEpson As New modFiscal.ClsFiscalEPSONTICKET(ClsFV.FacturaDeProductos.Pto_vta)
                    iFiscalEpson.GenerarDocumentoFiscalCantidad(ClsFV.FacturaDeProductos)
                ElseIf ClsFV.FacturaDeProductos.Pto_vta.vEsFiscal AndAlso ClsFV.iFiscal.ControlarSiTieneFiscal(ClsFV.FacturaDeProductos.Pto_vta.PtoVtaFiscal) Then
                    If ClsFV.FacturaDeProductos.tipo_factura = "VENTA" Then
                        ClsFV.iFiscal.FacturaFiscal(ClsFV.FacturaDeProductos)
                    ElseIf ClsFV.FacturaDeProductos.tipo_factura = "NOTA DE CREDITO" Then
                        ' A fiscal credit note must quote the type and number of the invoice it
                        ' credits, read from the first line's credit/debit link.
                        ClsFV.iFiscal.NotaCreditoFiscal(ClsFV.FacturaDeProductos, ClsFV.FacturaDeProductos.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.tipo, ClsFV.FacturaDeProductos.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.nro_factura)
                    ElseIf ClsFV.FacturaDeProductos.tipo_factura = "NOTA DE DEBITO" Then
                        ClsFV.iFiscal.NotaDebitoFiscal(ClsFV.FacturaDeProductos)
                    End If
                End If
                ClsFV.gettrn.Commit()
                isSuccess = True

                FuncUtiles.CerrarBarraDeProgreso(barraProg)
            Catch ex As Exception
                ClsFV.gettrn.Rollback()
                FuncUtiles.CerrarBarraDeProgreso(barraProg)

                isSuccess = False

                If mensajeErrorFE <> "" Then
                    ClsFV.controlarMsjErrorFE(mensajeErrorFE)
                End If

                MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            ' Runs only after a commit. A non-fiscal point of sale prints the voucher. The e-mail
            ' copy goes out when the point of sale has mail enabled and a matching template exists
            ' (existePlantillaMail). Both steps work on a full clone of FacturaDeProductos.
            If isSuccess Then
                If Not ClsFV.FacturaDeProductos.Pto_vta.vEsImpresoraFiscal Then
                    ClsFV.Factura = ClsFV.FacturaDeProductos.CloneAll()
                    ClsFV.ImprimirReporteComprobanteVenta(False, False, True, False, False, True, "", True, "")
                End If

                If ClsFV.FacturaDeProductos.Pto_vta.vEnviaMailAdic AndAlso existePlantillaMail Then
                    ClsFV.Factura = ClsFV.FacturaDeProductos.CloneAll()
                    ClsFV.ImprimirReporteComprobanteVenta(True, True, False, True, False, True, "", True, "")
                End If
            End If

            ' The reload and CARGA_FACTURA run even when saving failed, so the grid reflects
            ' whatever state the database now holds.
            If ClsFV.Cliente.id > 0 Then
                btnBuscar_Click(btnBuscar, Nothing)
            Else
                btnBuscar_Click(btnActualizarPrefacturas, Nothing)
            End If
            RaiseEvent RefreshNeeded(ClsEnumerados.MotivoRefresh.CARGA_FACTURA)
        End If
    End Sub

#Region " filtros "
    ''' <summary>
    ''' Showing the checkbox turns on administrative mode: btnBuscar_Click and AcomodarFiltros both
    ''' test its visibility.
    ''' </summary>
    Private Sub PrepararFiltrosAdm()
        chkActivarFiltros.Visible = True
        HabilitarFiltros()
        tsPrefactura.Visible = False
    End Sub

    ''' <summary>
    ''' Flows the filter controls left to right as groups that never split. Visible widths plus
    ''' 6-pixel gaps are summed, and a group wraps to the next 30-pixel row when it would pass
    ''' maxRight. The box height is then fitted to the rows used. Hidden controls take no space.
    ''' </summary>
    Private Sub AcomodarFiltros()
        If chkActivarFiltros.Visible AndAlso Not acomodandoFiltros Then
            acomodandoFiltros = True
            Try
                ' filtros
                Dim lineas As New List(Of Control())
                lineas.Add({chkActivarFiltros})
                lineas.Add({Label2, dtpDesde})
                lineas.Add({Label1, dtpHasta})
                lineas.Add({Label3, cbxSucursal})
                lineas.Add({lblVendedor, cbxVendedor})
                lineas.Add({btnBuscar})

                ' calcular la cantidad de líneas, partiendo de la izq, acomodar
                Dim clArr = lineas

                Dim clSize = GroupBox1.ClientSize
                ' The right limit keeps 6 pixels of margin and, when the refresh button is
                ' visible, also reserves its width plus a gap. For example, a 500-pixel client
                ' width with a 100-pixel button leaves 388.
                Dim maxRight = clSize.Width - 6
                If btnActualizarPrefacturas.Visible Then
                    maxRight -= (btnActualizarPrefacturas.Width + 6)
                End If

                Dim maxLeft = 10
                Dim nrLinea = 0
                For Each clLinea In clArr
                    ' primer calculo

                    Dim anchoTotal = 0
                    For Each ctrl In clLinea
                        If ctrl.Visible Then
                            anchoTotal += ctrl.Width + 6
                        End If
                    Next
                    If anchoTotal <> 0 Then
                        anchoTotal -= 6 ' Quitar el 6 final innecesario

                        ' The first group on a row is never wrapped, even if it is wider than the
                        ' limit. For example, with maxLeft at 298 and a 176-pixel group against a
                        ' limit of 388, 474 > 388 starts row 1 at left 10.
                        If maxLeft > 10 AndAlso maxLeft + anchoTotal > maxRight Then
                            nrLinea += 1
                            maxLeft = 10
                        End If

                        For Each ctrl As Control In clLinea
                            If ctrl.Visible Then
                                ctrl.Left = maxLeft
                                ' Each control is centred vertically in a 28-pixel band. The first
                                ' row starts at 15, and each later row adds 30.
                                ctrl.Top = 15 + (nrLinea * 30) + ((28 - ctrl.Height) \ 2)
                                maxLeft += ctrl.Width + 6
                            End If
                        Next
                    End If
                Next
                ' calcular tamaño
                Dim hNeeded As Integer = 15 + ((nrLinea + 1) * 30) + 6
                If GroupBox1.Height <> hNeeded Then
                    GroupBox1.Height = hNeeded
                End If
            Finally
                acomodandoFiltros = False
            End Try
        End If
    End Sub
    Private Sub GroupBox1_SizeChanged(sender As Object, e As EventArgs) Handles GroupBox1.SizeChanged
        AcomodarFiltros()
    End Sub

    ''' <summary>
    ''' Applies only in administrative mode, where the checkbox enables or disables the date, branch
    ''' and vendor filters together.
    ''' </summary>
    Private Sub HabilitarFiltros()
        If chkActivarFiltros.Visible Then
            Dim ena = chkActivarFiltros.Checked
            dtpDesde.Enabled = ena
            dtpHasta.Enabled = ena
            cbxSucursal.Enabled = ena
            cbxVendedor.Enabled = ena
        End If
    End Sub

    Private Sub chkActivarFiltros_CheckedChanged(sender As Object, e As EventArgs) Handles chkActivarFiltros.CheckedChanged
        HabilitarFiltros()
    End Sub

    Private Sub CargarVendedores()
        Dim lst = (From u In ClsEnumerados.Instancia.lst_Usuario Where u.lst_UsuarioSucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) _
                                                                     And u.lst_UsuarioRol.Exists(Function(x) x.Rol.hasAdicional("PERMISOS", "VENDEDOR")) _
                                                                     And u.activo = True).ToList
        lblVendedor.Visible = chkActivarFiltros.Visible AndAlso lst.Any
        cbxVendedor.Visible = lblVendedor.Visible
        If cbxVendedor.Visible Then
            Dim l = lst.OrderBy(Function(x) x.ApeyNom).ToList
            Dim u As New usuario
            u.id = 0
            u.apellido = "(TODOS)"
            u.nombre = ""
            l.Insert(0, u)

            With cbxVendedor
                .ValueMember = "id"
                .DisplayMember = "ApeyNom"
                .DataSource = l
                .SelectedValue = 0
            End With

            ' Re-applied because the vendor combo has just become visible and must take the
            ' checkbox's current enabled state.
            HabilitarFiltros()
        End If
    End Sub
    Private Function VendedorFiltroId() As Integer
        If Not cbxVendedor.Visible OrElse cbxVendedor.SelectedValue Is Nothing Then
            Return 0
        End If
        Return CInt(cbxVendedor.SelectedValue)
    End Function
#End Region

    ''' <summary>
    ''' True also installs the shared key-down handling and basic hotkeys on the hosting form; both
    ''' calls always bind btnNuevaPrefac to "NUEVO" and "ACCION 1".
    ''' </summary>
    Private Sub ColocarHotKeys(ByVal agregarTodo As Boolean)
        If agregarTodo Then
            ClsEst.ManejarKeyDown(tbpPrefacturas.FindForm, True)


            ClsEst.HotKeysBasicas(tbpPrefacturas, tbpPrefacturas.FindForm)
        End If


        ClsEst.AddHotKey(tbpPrefacturas.FindForm, btnNuevaPrefac, "NUEVO", "Nueva Factura")

        ClsEst.AddHotKey(tbpPrefacturas.FindForm, btnNuevaPrefac, "ACCION 1", btnNuevaPrefac.Text)

    End Sub
    Private Sub QuitarHotKeys()
        ' Only the key-down handling is removed; the hotkey registrations themselves are not
        ' touched here.
        ClsEst.ManejarKeyDown(tbpPrefacturas.FindForm, False)

    End Sub

    ''' <summary>
    ''' Reacts to the parent TabControl. Selecting the prefacturas tab reloads the list in the
    ''' current mode and installs the hotkeys; selecting any other tab removes the key handling so
    ''' shortcuts do not fire from other tabs.
    ''' </summary>
    Public Sub tbcPestanias_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tbcPestanias.SelectedIndexChanged
        If CType(tbpPrefacturas.Parent, TabControl).SelectedTab Is tbpPrefacturas Then
            If ClsFV.Cliente.id > 0 Then
                btnBuscar_Click(btnBuscar, Nothing)
            Else
                btnBuscar_Click(btnActualizarPrefacturas, Nothing)

            End If
            ColocarHotKeys(True)
        Else
            QuitarHotKeys()
        End If
    End Sub

End Class
