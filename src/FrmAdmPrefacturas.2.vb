' Administers pending prefacturas in a tab page: it loads them into a grid through the shared
' ClsFacturaVta instance, shows the selected one's lines and payments, and offers a context menu
' to modify, annul, print or turn them into fiscal or test invoices. The data-changing actions end
' by calling btnBuscar_Click with btnBuscar or btnActualizarPrefacturas as sender. That sender
' picks between the date/branch/seller query and the plain pending list.
' dgvPreFacturas_SelectionChanged then resynchronises ClsFV.Prefactura with the current row. ClsFV
' holds the shared state: customer and cash-register filters, the loaded list, the selected
' prefactura and line, and the transaction. Hosts receive RefreshNeeded after new prefacturas or
' invoices are saved.
Option Compare Text

Imports modEntities
Imports modEntidad
Imports modPermisos
Imports modReportes
Imports modComunicacion

Imports Telerik.Reporting
Imports Telerik.Reporting.Processing
Imports Telerik.ReportViewer.WinForms
Imports modEstilos
Imports modFunciones
Imports System.ComponentModel
Imports modRecursos
Imports System.Collections.Generic
Imports modFiscal
Imports modFiscal.wsfev1

Public Class FrmAdmPrefacturas

	''' <summary>
	''' Working object shared by every handler: it holds the customer filter, the cash-register
	''' filter, LstPreFacturas, the selected Prefactura and PrefacturaLinea, and the transaction
	''' opened with IniciarTrn.
	''' </summary>
	Protected ClsFV As New ClsFacturaVta
	Dim ClsEst As New modEstilos.ClsEstilo()
	''' <summary>
	''' Default range set by the constructors; only the parameterless constructor pushes it into the
	''' date pickers through setFechas.
	''' </summary>
	Dim desde As Date
	Dim hasta As Date
	Dim colFore As Color
	Dim colBack As Color
	Dim colSelFore As Color
	Dim colSelBack As Color

	Dim facturaAUbicar As factura

	''' <summary>
	''' Raised after a new prefactura or a new invoice is saved so the hosting form can reload what
	''' depends on them; the argument says which of the two happened.
	''' </summary>
	Public Event RefreshNeeded(ByVal motivo As ClsEnumerados.MotivoRefresh)

	Protected esHeredada As Boolean = False
	Protected usaProductoCalculo As Boolean = False
	Protected usaProductoStock As Boolean = False

	''' <summary>
	''' Re-entrancy guard for AcomodarFiltros: setting GroupBox1.Height there raises SizeChanged,
	''' which would call AcomodarFiltros again.
	''' </summary>
	Dim acomodandoFiltros As Boolean = False

	''' <summary>
	''' Used only for the unfiltered pending list; the filtered path binds a SortList straight to
	''' the grid instead.
	''' </summary>
	Dim bgsPrefactura As New BindingSource

	''' <summary>
	''' When True, the pending list is loaded with CargarPrefacturasPendientes(True), and the
	''' invoicing items in the context menu stay disabled.
	''' </summary>
	Protected soloPropias As Boolean = False

	''' <summary>
	''' Computed once per instance: True when an active greeting template exists for the FACTURA
	''' CLIENTE category, which gates the billing email sent after a separated-warranty invoice.
	''' </summary>
	Private existePlantillaMail = modEntities.ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")

	''' <summary>
	''' Filter-strip mode: both dates start at today, the filter checkbox and seller combo become
	''' available, and the toolbar is hidden.
	''' </summary>
	Public Sub New()

		Me.InitializeComponent()
		desde = ClsMain.FechaHoy
		hasta = ClsMain.FechaHoy
		Me.setFechas(desde, hasta)

		PrepararFiltrosAdm()

	End Sub

	''' <summary>
	''' Customer mode: with ClsFV.Cliente set, Load and later refreshes go through btnBuscar, so
	''' loads use CargarPrefacturasDeEntidad; the refresh button is hidden, which also widens the
	''' space AcomodarFiltros uses.
	''' </summary>
	Public Sub New(ByVal Cliente As cliente)

		Me.InitializeComponent()

		Me.ClsFV.Cliente = Cliente
		desde = ClsMain.FechaHoy.AddMonths(-5)
		hasta = ClsMain.FechaHoy
		btnActualizarPrefacturas.Visible = False

	End Sub

	''' <summary>
	''' Cash-register mode: the operation kept in CajaOperacionFiltro is applied to dates, branch
	''' and caption by MostrarInfoCajaOperacion during Load.
	''' </summary>
	Public Sub New(ByVal CajaOperacion As caja_operacion)

		Me.InitializeComponent()

		Me.ClsFV.CajaOperacionFiltro = CajaOperacion

	End Sub

	''' <summary>
	''' Sets the range and runs the same initialisation as the Load event directly, so a host can
	''' populate the page without relying on Load firing.
	''' </summary>
	Public Sub Iniciar(ByVal desde As Date, ByVal hasta As Date)
		setFechas(desde, hasta)
		Me.FrmAdmPrefacturas_Load(Me, Nothing)
	End Sub

	''' <summary>
	''' Exposes the page so a host can place these controls in its own TabControl;
	''' tbcPestanias_SelectedIndexChanged casts Parent to TabControl, so the page must sit inside
	''' one.
	''' </summary>
	Public ReadOnly Property Pestaña() As TabPage
		Get
			Return Me.tbpPrefacturas
		End Get
	End Property

	''' <summary>
	''' Order matters: styles and hot keys first, then the branch combo defaulting to the session
	''' branch, then the seller combo that AcomodarFiltros needs for layout, then cash-register
	''' overrides, and last the first query, whose sender chooses filtered or pending mode.
	''' </summary>
	Private Sub FrmAdmPrefacturas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		AdecuarEstilos()
		With cbxSucursal
			.ValueMember = "id"
			.DisplayMember = "nombre"
			.DataSource = ClsEnumerados.Instancia.get_lst_SucursalesSesionTodas()
			.SelectedValue = ClsVariablesSesion.Instancia.Sucursal.id
		End With
		modFunciones.FuncUtiles.cbxAjustaAncho(cbxSucursal)

		CargarVendedores()
		AcomodarFiltros()

		AdecuarPermisos()
		MostrarInfoCajaOperacion()

		If ClsFV.Cliente.id > 0 Then
			btnBuscar_Click(btnBuscar, Nothing)
		Else
			btnBuscar_Click(btnActualizarPrefacturas, Nothing)
		End If

	End Sub

	''' <summary>
	''' Runs the tab-selected logic once on show, so the grid loads and hot keys are attached even
	''' when this page is already selected and no SelectedIndexChanged fires.
	''' </summary>
	Private Sub FrmAdmFactuasVta_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
		tbcPestanias_SelectedIndexChanged(tbpPrefacturas.Parent, New EventArgs())
	End Sub

	Private Sub AdecuarEstilos()
		ClsEst.AplicarEstilo(Me, False)

		' Registers only the NUEVO and ACCION 1 keys here; the full key handling is attached when
		' the tab becomes selected.
		Me.ColocarHotKeys(False)

		Me.btnAnularPrefactura.Image = My.Resources.lock

		' Read after AplicarEstilo so the saved colours are the styled ones, not the designer
		' defaults.
		Me.colFore = Me.dgvPreFacturas.DefaultCellStyle.ForeColor
		Me.colBack = Me.dgvPreFacturas.DefaultCellStyle.BackColor
		Me.colSelFore = Me.dgvPreFacturas.DefaultCellStyle.SelectionForeColor
		Me.colSelBack = Me.dgvPreFacturas.DefaultCellStyle.SelectionBackColor

	End Sub

	Private Sub AdecuarPermisos()

	End Sub

	''' <summary>
	''' Acts only when an operation was given (id &gt; 0): the range runs from its opening to its
	''' closing, or to today while it is still open, and dates and branch are locked so the query
	''' stays bound to that operation.
	''' </summary>
	Private Sub MostrarInfoCajaOperacion()

		With ClsFV.CajaOperacionFiltro
			If .id > 0 Then
				Me.dtpDesde.Value = .apertura
				Me.dtpDesde.Enabled = False
				Me.dtpHasta.Enabled = False
				Me.cbxSucursal.Enabled = False
				Me.cbxSucursal.SelectedValue = .Caja.sucursal_id
				If .vCerrada Then
					Me.dtpHasta.Value = .cierre
				Else
					Me.dtpHasta.Value = ClsMain.FechaHoy
				End If

				' Caption shows the register name, the opening time in short general format and
				' the full name of the opening user, cast to entidad.
				Me.gbxFacturas.Text = String.Format("Facturas de la Caja {0} abierta el {1} por {2}", .Caja.nombre, .apertura.ToString("g"), DirectCast(.Usuario, entidad).ApeyNom)
				Me.tsPrefactura.Visible = False
			End If

		End With
	End Sub

	Public Sub setFechas(ByVal desde As Date, ByVal hasta As Date)
		Me.dtpDesde.Value = desde
		Me.dtpHasta.Value = hasta
	End Sub

	''' <summary>
	''' Shows the prefactura behind a given invoice: narrows both dates to the invoice date, sets
	''' the branch value to 0, runs the btnBuscar search, then selects the row whose factura_id
	''' matches the invoice id.
	''' </summary>
	Public Sub UbicarFactura(ByVal unaFactura As factura)
		Me.dtpDesde.Value = unaFactura.fecha
		Me.dtpHasta.Value = unaFactura.fecha
		cbxSucursal.SelectedValue = 0

		Me.btnBuscar_Click(Me.btnBuscar, Nothing)

		' Clears the default selection first so only the matching row ends up selected.
		For Each row As DataGridViewRow In dgvPreFacturas.SelectedRows
			row.Selected = False
		Next

		For Each row As DataGridViewRow In dgvPreFacturas.Rows
			If DirectCast(row.DataBoundItem, prefactura).factura_id = unaFactura.id Then
				row.Selected = True
				' Setting CurrentCell moves CurrentRow, which the detail refresh and
				' PrefacturaSeleccionada read; setting Selected alone would not.
				Me.dgvPreFacturas.CurrentCell = row.Cells(Me.colFacNro.Index)
				Exit For
			End If
		Next

		' Called explicitly so ClsFV.Prefactura and the detail grids follow the new current row;
		' if no row matched, the current row left by the reload stays.
		Me.dgvPreFacturas_SelectionChanged(Nothing, Nothing)

	End Sub

	''' <summary>
	''' Single entry point for reloading the grid. With the filter checkbox visible, its state
	''' decides the mode whatever the sender; otherwise btnBuscar means filtered,
	''' btnActualizarPrefacturas means unfiltered, and any other sender returns without loading.
	''' </summary>
	Protected Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click, btnActualizarPrefacturas.Click
		Dim aplicaFiltro As Boolean

		' Determina si aplica filtro o no
		If chkActivarFiltros.Visible Then
			aplicaFiltro = chkActivarFiltros.Checked ' La variable esta atada al checkbox visual
		Else
			If sender Is btnBuscar Then
				aplicaFiltro = True
			ElseIf sender Is btnActualizarPrefacturas Then
				aplicaFiltro = False
			Else
				Exit Sub
			End If
		End If

		' Aplica filtro
		If aplicaFiltro Then
			If chkActivarFiltros.Visible Then
				ClsFV.CargarPrefacturasPendientesFiltradas(dtpDesde.Value, dtpHasta.Value, CInt(cbxSucursal.SelectedValue), VendedorFiltroId())
			Else
				' Customer or cash-register query by dates and branch, also passing the id of
				' CajaOperacionFiltro.
				ClsFV.CargarPrefacturasDeEntidad(dtpDesde.Value, dtpHasta.Value, CInt(cbxSucursal.SelectedValue), Integer.MaxValue, Me.ClsFV.CajaOperacionFiltro.id)
			End If
			' Assigning DataSource raises DataBindingComplete, which restyles annulled rows and
			' decides whether the proforma ticket column shows.
			dgvPreFacturas.DataSource = New SortList(Of prefactura)(ClsFV.LstPreFacturas)
		Else ' No aplica filtro
			Me.ClsFV.CargarPrefacturasPendientes(Me.soloPropias) 'Carga y muestra las facturas
			Me.bgsPrefactura.DataSource = ClsFV.LstPreFacturas
			Me.dgvPreFacturas.DataSource = Me.bgsPrefactura
		End If
		' Rebinding does not always raise SelectionChanged, so the detail panes are refreshed
		' explicitly.
		dgvPreFacturas_SelectionChanged(Nothing, Nothing)

	End Sub

	''' <summary>
	''' Cambia la informacion de la prefactura, la tarea, el detalle de items y las imagenes
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Protected Sub dgvPreFacturas_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPreFacturas.SelectionChanged

		' Keeps ClsFV.Prefactura in step with the current row; modify, invoice and warranty
		' invoicing read ClsFV.Prefactura, so they depend on this having run.
		If Me.dgvPreFacturas.CurrentRow IsNot Nothing Then
			Me.ClsFV.Prefactura = DirectCast(Me.dgvPreFacturas.CurrentRow.DataBoundItem, prefactura)
			gbxLineas.Text = "Items de la Prefactura Nro: " + DirectCast(dgvPreFacturas.CurrentRow.DataBoundItem, prefactura).nro_prefactura
		Else
			Me.ClsFV.Prefactura = Nothing
			gbxLineas.Text = "Items de la Prefactura"
		End If

		' Rebuilds the line grid from ClsFV.Prefactura, which raises its DataBindingComplete, then
		' binds the payments of the same prefactura.
		Me.ClsFV.ActualizarGrillaPrefactura(Me.dgvPreFacturaLineas)

		dgvPagos.DataSource = Me.ClsFV.Prefactura.lst_PrefacturaPago

		' Cascades to the line grid so ClsFV.PrefacturaLinea belongs to the prefactura just
		' selected.
		dgvPreFacturaLineas_SelectionChanged(Nothing, Nothing)
	End Sub

	''' <summary>
	''' Runs after each rebinding: the proforma ticket column appears only if some loaded prefactura
	''' has one, and annulled prefacturas are struck through while the rest are set to the regular
	''' style.
	''' </summary>
	Private Sub dgvPrefacturas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPreFacturas.DataBindingComplete
		colTicketProforma.Visible = Me.ClsFV.LstPreFacturas.Exists(Function(x) Not String.IsNullOrWhiteSpace(x.ticket_proforma))
		For Each fila As DataGridViewRow In Me.dgvPreFacturas.Rows
			' Implicit conversion from Object; it expects every row to be bound to a prefactura.
			Dim pref As prefactura = fila.DataBoundItem
			If pref.v_estaAnulada Then
				fila.DefaultCellStyle.Font = New Font(Me.dgvPreFacturas.DefaultCellStyle.Font.FontFamily, Me.dgvPreFacturas.DefaultCellStyle.Font.Size, FontStyle.Strikeout)
			Else
				fila.DefaultCellStyle.Font = New Font(Me.dgvPreFacturas.DefaultCellStyle.Font.FontFamily, Me.dgvPreFacturas.DefaultCellStyle.Font.Size, FontStyle.Regular)
			End If

		Next
	End Sub

	Private Sub dtpVenta_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dtpDesde.KeyPress, dtpHasta.KeyPress
		' Enter in either date picker reloads as if btnBuscar were clicked; when the filter
		' checkbox is visible, its state still decides the mode.
		If e.KeyChar = ChrW(13) Then
			Me.btnBuscar_Click(Me.btnBuscar, Nothing)
		End If
	End Sub


	Protected Overridable Sub btnNuevaPrefac_Click(sender As Object, e As EventArgs) Handles btnNuevaPrefac.Click
		Dim Formulario As Form
		' With a customer set, the editor opens in PREFACTURA mode with that customer's entity
		' preloaded; otherwise it gets ClsFV.Cliente.Entidad through the shorter constructor.
		If ClsFV.Cliente.id > 0 Then
			Formulario = loadMForm(New FrmFacturaExistencia("PREFACTURA", True, False, ClsFV.Cliente.Entidad, True, Nothing, "", False))
		Else
			Formulario = loadMForm(New FrmFacturaExistencia(ClsFV.Cliente.Entidad, False, "PREFACTURA"))
		End If
		With Formulario
			' Cleared because WinForms refuses ShowDialog on a form that is an MDI child.
			.MdiParent = Nothing
			If .ShowDialog() = Windows.Forms.DialogResult.OK Then
				If ClsFV.Cliente.id > 0 Then
					' Both outcomes reload the customer with FillBycliente, so ClsFV.Cliente
					' matches the database once the dialog closes.
					ClsFV.Cliente.FillBycliente(ClsFV.Cliente.id, ClsVariablesSesion.Instancia.getConn)
					btnBuscar_Click(btnBuscar, Nothing)
				Else
					btnBuscar_Click(btnActualizarPrefacturas, Nothing)
				End If

				Me.dgvPreFacturas_SelectionChanged(Nothing, Nothing)
				RaiseEvent RefreshNeeded(modEntities.ClsEnumerados.MotivoRefresh.PREFACTURA_NUEVA)
			Else
				ClsFV.Cliente.FillBycliente(ClsFV.Cliente.id, ClsVariablesSesion.Instancia.getConn)
			End If
		End With
	End Sub

	Private Sub cmsPrefacturas_Opening(sender As Object, e As CancelEventArgs) Handles cmsPreFacturas.Opening

		' Recomputes every item's state each time the menu opens; the distributor remito items are
		' shown only for the DIST_BELVITIX project configuration.
		btnPfDistBelvitix.Visible = ClsVariablesSesion.Instancia.cfg.proyecto = cfg_Configuracion.cfg_proyecto.DIST_BELVITIX

		If Me.dgvPreFacturas.CurrentRow IsNot Nothing Then
			' Re-reads the prefactura so the checks see changes made elsewhere; outside customer
			' mode, one invoiced meanwhile (factura_id > 0) no longer belongs in the pending list,
			' so the grid reloads and the menu is cancelled.
			PrefacturaSeleccionada.Refresh()
			If ClsFV.Cliente.id = 0 AndAlso PrefacturaSeleccionada.factura_id > 0 Then
				MessageBox.Show("Otro proceso modifico los datos del formulario. Se van a refrescar los datos.")
				btnBuscar_Click(sender, e)
				e.Cancel = True
				Exit Sub
			End If
			Dim puedeModificarCargar As Boolean = False

			' A credit note may be modified or invoiced only if at least one line points, via its
			' factura_linea_id additional value, to an original invoice line whose invoice is not
			' annulled and that has no credit/debit records or whose last one belongs to an
			' annulled invoice. Example: two lines both pointing to lines covered by a live credit
			' note leave puedeModificarCargar False. Option Compare Text makes this comparison
			' ignore case.
			If PrefacturaSeleccionada.tipo_factura = "NOTA DE CREDITO" Then
				For Each linPre As modEntities.prefactura_linea In PrefacturaSeleccionada.lst_PrefacturaLinea
					Dim LP As New factura_linea
					Dim linFacOrigen As String = linPre.getAdicional("factura_linea_id")
					' IsNumeric guards Val, and Val > 0 skips lines with no origin line.
					If IsNumeric(linFacOrigen) AndAlso Val(linFacOrigen) > 0 Then
						LP.FillByfactura_linea(Val(linFacOrigen), ClsVariablesSesion.Instancia.getConn)
						If LP IsNot Nothing AndAlso LP.id <> 0 AndAlso LP.Factura.anulado = 0 AndAlso (Not LP.lst_CredDeb.Any OrElse LP.lst_CredDeb.Last.Cred_Deb_Linea.Factura.anulado <> 0) Then 'Asumiendo que la última ND o NC contiene los datos de la última situacion de la factura
							puedeModificarCargar = True  'Si todas las lineas estan en una NC, no permitir modificar o cargar la factura
							Exit For
						End If

					End If
				Next
			Else
				'Si es una prefactura de venta (no nota de credito), siempre puede carga la factura para modificarla y/o anularla
				puedeModificarCargar = True
			End If
			' Test invoicing is blocked by any line using an advance whose invoice is reconciled,
			' or any payment whose method has operacion_conciliada = SI; fiscal invoicing is
			' blocked instead by any payment with NO. Both also need a prefactura that is not
			' annulled and not yet invoiced, soloPropias off, and the credit-note check above.
			Dim tieneAnticiposConciliados As Boolean = PrefacturaSeleccionada.lst_PrefacturaLinea.Exists(Function(x As prefactura_linea) x.vEsAnticipoUtilizado AndAlso x.vFacturaAnticipoAdic.conciliado)
			btnCargarFacturaPrueba.Enabled = Not tieneAnticiposConciliados AndAlso Not PrefacturaSeleccionada.v_estaAnulada AndAlso PrefacturaSeleccionada.factura_id = 0 AndAlso Not soloPropias AndAlso Not PrefacturaSeleccionada.lst_PrefacturaPago.Exists(Function(x As prefactura_pago) x.FormaPago.operacion_conciliada = "SI") AndAlso puedeModificarCargar
			btnCargarFactura.Enabled = Not PrefacturaSeleccionada.v_estaAnulada AndAlso PrefacturaSeleccionada.factura_id = 0 AndAlso Not soloPropias AndAlso Not PrefacturaSeleccionada.lst_PrefacturaPago.Exists(Function(x As prefactura_pago) x.FormaPago.operacion_conciliada = "NO") AndAlso puedeModificarCargar
			btnModificar.Enabled = Not PrefacturaSeleccionada.v_estaAnulada AndAlso PrefacturaSeleccionada.factura_id = 0 AndAlso puedeModificarCargar
			btnFacturarConGarantiaSeparada.Visible = cfg_Configuracion.Param_FACTURAR_GARANTIA_SEPARADA
			btnFacturarConGarantiaSeparada.Enabled = Not PrefacturaSeleccionada.v_estaAnulada AndAlso PrefacturaSeleccionada.factura_id = 0 AndAlso Not soloPropias AndAlso puedeModificarCargar
			Dim msjError As String = ""
			' sePuedeAnularPrefac fills msjError, and that text becomes the button tooltip.
			btnAnularPrefactura.Enabled = ClsFV.sePuedeAnularPrefac(PrefacturaSeleccionada, msjError)
			btnAnularPrefactura.ToolTipText = msjError
			' The other-customer variants follow the same rules as invoicing to the prefactura's
			' own customer.
			btnFacturarAOtroCliente.Enabled = btnCargarFactura.Enabled
			btnFacturarPruebaAOtroCliente.Enabled = btnCargarFacturaPrueba.Enabled
			btnImprimir.Visible = cfg_Configuracion.Param_IMPRIME_COMPROBANTE_PREFACTURA
			btnImprimir.Enabled = True
			' Each remito item needs a prefactura that is not annulled; these items only matter
			' when the project configuration made them visible.
			If btnPfDistBelvitix.Visible Then
				btnPfDistBelvitix.Enabled = True
				btnPfImprimirRemito.Enabled = Not PrefacturaSeleccionada.v_estaAnulada
				btnPfImprimirRemitoSinValor.Enabled = Not PrefacturaSeleccionada.v_estaAnulada
				btnPfImprimirRemitoPrefactura.Enabled = Not PrefacturaSeleccionada.v_estaAnulada
			End If
			btnImprimirContrato.Visible = cfg_Configuracion.Param_USA_CONTRATO_CTA_CTE
			' The contract prints only when some payment uses a CTA CTE method; otherwise the
			' tooltip gives the reason.
			If cfg_Configuracion.Param_USA_CONTRATO_CTA_CTE AndAlso PrefacturaSeleccionada IsNot Nothing Then
				Dim tieneCtaCtePago As Boolean = PrefacturaSeleccionada.lst_PrefacturaPago.Exists(Function(x) x.FormaPago.tipo = "CTA CTE")
				If tieneCtaCtePago Then
					btnImprimirContrato.Enabled = True
					btnImprimirContrato.ToolTipText = "Imprimir contrato de adhesión y/o apertura de crédito"
				Else
					btnImprimirContrato.Enabled = False
					btnImprimirContrato.ToolTipText = String.Format("La prefactura no tiene un pago realizado en {0}", "CTA CTE")
				End If
			End If

		Else
			' With no current row every item is disabled, including those made visible by
			' configuration.
			For Each item As ToolStripItem In cmsPreFacturas.Items
				item.Enabled = False
			Next
		End If
	End Sub

	''' <summary>
	''' Descubre cual fue el elemento cambiado y actualiza el control correspondiente con los datos del elemento
	''' sin necesidad de una carga pesada
	''' </summary>
	''' <param name="sender"></param>
	''' <param name="e"></param>
	''' <remarks></remarks>
	Private Sub dgvPreFacturaLineas_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPreFacturaLineas.SelectionChanged
		If Me.dgvPreFacturaLineas.CurrentRow IsNot Nothing Then
			' Takes the line object from the colLinPrefacturaLinea cell value rather than from
			' DataBoundItem.
			Me.ClsFV.PrefacturaLinea = DirectCast(Me.dgvPreFacturaLineas.CurrentRow.Cells(Me.colLinPrefacturaLinea.Index).Value, prefactura_linea)
		Else
			Me.ClsFV.PrefacturaLinea = Nothing
		End If
	End Sub

	Private Sub dgvFacturaLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPreFacturaLineas.DataBindingComplete
		' Uses ClsFV.Prefactura, which dgvPreFacturas_SelectionChanged sets before rebuilding this
		' grid. Interest shows only if a line not marked D has non-zero interest; bulks show only
		' if some product has a positive bulk value.
		colPrefacLinInteres.Visible = Me.ClsFV.Prefactura.lst_PrefacturaLinea.Exists(Function(x As prefactura_linea) x.EstadoFila <> "D" And x.interes <> 0)
		colBultos.Visible = Me.ClsFV.Prefactura.lst_PrefacturaLinea.Exists(Function(x As prefactura_linea) x.Producto.vPropiedadProductoBultoValor > 0)

	End Sub

	Private Sub btnAnularPrefactura_Click(sender As Object, e As EventArgs) Handles btnAnularPrefactura.Click
		If dgvPreFacturas.CurrentRow IsNot Nothing Then
			Dim FrmAut As modPermisos.FrmAutorizar = New FrmAutorizar(ClsVariablesSesion.Instancia, "ANULAR PREFACTURA", "")

			' OrElse short-circuits, so the authorisation dialog appears only when the user lacks
			' ANULAR PREFACTURA; the confirmation that follows defaults to No.
			If usuario_autorizado.EstaAutorizado("ANULAR PREFACTURA", 0) OrElse FrmAut.ShowDialog = Windows.Forms.DialogResult.OK Then
				If MessageBox.Show("¿Está seguro de que desea anular la Prefactura?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
					Me.ClsFV.Prefactura = PrefacturaSeleccionada()
					' Credit notes are flagged so AnularPrefactura handles them as such.
					Dim AnulaNC As Boolean = (ClsFV.Prefactura.tipo_factura = "NOTA DE CREDITO")
					Dim exito As Boolean = False
					' AnularPrefactura runs inside the ClsFV transaction and reports through
					' exito; an exception rolls everything back, shows the message and leaves the
					' grid as it was.
					Me.ClsFV.IniciarTrn()
					Try
						Me.ClsFV.AnularPrefactura(exito, AnulaNC)
						Me.ClsFV.gettrn().Commit()
					Catch ex As Exception
						Me.ClsFV.gettrn().Rollback()
						MessageBox.Show("Ha ocurrido un error." & vbCrLf & ex.Message, "Atención")
					End Try
					If exito Then
						MessageBox.Show("La prefactura ha sido anulada.", "Éxito")
						' Reloads with whichever button is visible, so the reload matches the mode
						' the page is in.
						btnBuscar_Click(IIf(btnBuscar.Visible, btnBuscar, btnActualizarPrefacturas), Nothing)
					Else 'Error
					End If
				End If
			End If
		End If

	End Sub

	Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
		If Me.dgvPreFacturas.CurrentRow IsNot Nothing Then
			' Prints from ClsFV.Prefactura, which the selection handler keeps equal to the current
			' row.
			Me.ClsFV.ImprimirComprobantePrefactura()
		End If
	End Sub

	Private Sub btnImprimirContrato_Click(sender As Object, e As EventArgs) Handles btnImprimirContrato.Click
		If Me.dgvPreFacturas.CurrentRow IsNot Nothing Then
			' Prints the contract report named in the first argument for the prefactura in the
			' current row.
			Me.ClsFV.ImprimirContrato("CONTRATO TALRIRIO CONFORT", PrefacturaSeleccionada)
		End If
	End Sub

	Private Sub btnPfImprimirRemito_Click(sender As Object, e As EventArgs) Handles btnPfImprimirRemito.Click
		' Valued remito: rptComprobanteVenta gets the bound prefactura with the second flag False;
		' the valueless variant below differs only by passing True. Both viewers open non-modally.
		If Me.dgvPreFacturas.CurrentRow IsNot Nothing AndAlso Me.dgvPreFacturas.CurrentRow.DataBoundItem IsNot Nothing Then
			Dim frm = New modReportes.FrmConsultaReports
			Dim frmRep As New modReportes.rptComprobanteVenta(ClsVariablesSesion.Instancia)
			frmRep.CargarDatos(Nothing, False, Me.dgvPreFacturas.CurrentRow.DataBoundItem)
			frm.ReportViewer1.Report = frmRep
			frm.ReportViewer1.RefreshReport()
			frm.Show()
		End If
	End Sub

	Private Sub btnPfImprimirRemitoSinValor_Click(sender As Object, e As EventArgs) Handles btnPfImprimirRemitoSinValor.Click
		'Hay que tomar los datos no constantes de la ultima Impresion   (Creada en comprobanteVenta)

		If Me.dgvPreFacturas.CurrentRow IsNot Nothing AndAlso Me.dgvPreFacturas.CurrentRow.DataBoundItem IsNot Nothing Then
			Dim frm = New modReportes.FrmConsultaReports
			Dim frmRep As New modReportes.rptComprobanteVenta(ClsVariablesSesion.Instancia)
			frmRep.CargarDatos(Nothing, True, Me.dgvPreFacturas.CurrentRow.DataBoundItem)
			frm.ReportViewer1.Report = frmRep
			frm.ReportViewer1.RefreshReport()
			frm.Show()
		End If
	End Sub

	Private Sub btnPfImprimirRemitoPrefactura_Click(sender As Object, e As EventArgs) Handles btnPfImprimirRemitoPrefactura.Click
		'Hay que tomar los datos no constantes de la ultima Impresion   (Creada en comprobanteVenta)

		If Me.dgvPreFacturas.CurrentRow IsNot Nothing AndAlso Me.dgvPreFacturas.CurrentRow.DataBoundItem IsNot Nothing Then

			'Primero verificar si hubo un remito impreso anteriormente para traerse los datos del mismo

			Dim pre As prefactura = CType(Me.dgvPreFacturas.CurrentRow.DataBoundItem, prefactura)
			' Remito data are kept as additional values on the prefactura. With none stored, or
			' when the user asks to change them, the prompts run; otherwise the stored
			' description, quantity, carrier and declared value are reused as a reprint.
			Dim frm As New modReportes.FrmConsultaReports
			Dim Descripcion As String = Nothing
			Dim Cantidad As Integer = 0
			Dim Transporte As String = Nothing
			Dim valorDec As Decimal
			If String.IsNullOrWhiteSpace(pre.getAdicional("valor_declarado_remito")) Then 'Aun no se ha impreso ningun remito para Dist Curuzú
				CargarDatosRemitoPrefBelvitix(frm, pre, Cantidad, valorDec, Transporte, Descripcion, False)
			Else 'Pregunta si los datos del ultimo remito son los mismos para el nuevo
				If MessageBox.Show("¿Desea modificar los datos del último remito impreso?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
					'Completar con los datos nuevos
					CargarDatosRemitoPrefBelvitix(frm, pre, Cantidad, valorDec, Transporte, Descripcion, False)
				Else
					'Obtiene los datos del Ultimo remito
					Descripcion = pre.getAdicional("descripcion_linea_remito")
					' An empty stored quantity becomes 0, and a declared value that is empty or 0
					' falls back to the total. Example: stored 0 with v_Total 1500 gives valorDec
					' 1500.
					Cantidad = If(pre.getAdicional("cantidad_linea_remito") = "", 0, CInt(pre.getAdicional("cantidad_linea_remito")))
					Transporte = pre.getAdicional("transporte_remito")
					If pre.getAdicional("valor_declarado_remito") = "" Then
						valorDec = pre.v_Total
					Else
						If CDbl(pre.getAdicional("valor_declarado_remito")) = 0 Then
							valorDec = pre.v_Total
						Else
							valorDec = CDec(pre.getAdicional("valor_declarado_remito"))
						End If
					End If
					CargarDatosRemitoPrefBelvitix(frm, pre, Cantidad, valorDec, Transporte, Descripcion, True)
				End If
			End If

		End If
	End Sub

	''' <summary>
	''' Carga los datos del Modelo rptRemitoDistBelvitix
	''' </summary>
	''' <param name="frm"></param>
	''' <param name="preFac"></param>
	''' <param name="Cantidad"></param>
	''' <param name="valorDeclarado"></param>
	''' <param name="transporte"></param>
	''' <param name="descripcion"></param>
	Private Sub CargarDatosRemitoPrefBelvitix(ByRef frm As modReportes.FrmConsultaReports, preFac As modEntities.prefactura, Cantidad As Integer,
								   valorDeclarado As Decimal, transporte As String, descripcion As String, Optional reimpresion As Boolean = True)
		' On a first print the prompts run in order: description and quantity, then carrier, then
		' declared value; any cancel ends here, with nothing stored or printed. On a reprint the
		' given values are used as they are.
		If reimpresion = False Then
			If Not DescripcionLineaRemPrefBelvitix(descripcion, Cantidad, preFac) Then Exit Sub
			If Not TransporteRemPrefBelvitix(transporte, preFac) Then Exit Sub
			If Not ValorDeclaradoRemPrefBelvitix(valorDeclarado, preFac) Then Exit Sub
		End If

		Dim rptRemito As New rptRemitoDistrBelvitix
		Dim preFacVta As New ClsFacturaVta
		' preFacVta.Prefactura is the same object as preFac, so the additional values below land
		' on the prefactura the next print reads.
		preFacVta.Prefactura = preFac
		preFacVta.Prefactura.setAdicional("descripcion_linea_remito", descripcion) 'Se agrega para luego tomar los datos del remito
		' Zero quantity is stored as empty and a non-positive declared value as 0, which the
		' readers treat as missing and replace with the stock product count or the total.
		If Cantidad > 0 Then
			preFacVta.Prefactura.setAdicional("cantidad_linea_remito", Cantidad)
		Else
			preFacVta.Prefactura.setAdicional("cantidad_linea_remito", "")
		End If
		If valorDeclarado > 0 Then
			preFacVta.Prefactura.setAdicional("valor_declarado_remito", valorDeclarado)
		Else
			preFacVta.Prefactura.setAdicional("valor_declarado_remito", 0D)
		End If
		preFacVta.Prefactura.setAdicional("transporte_remito", transporte)
		' The observation block comes from ObservacionRemPrefFactBelvitix; the grid reloads
		' afterwards so it reflects the stored values.
		rptRemito.CargarDatos(preFac, ObservacionRemPrefFactBelvitix(preFac), descripcion, Cantidad, valorDeclarado, transporte)
		frm.ReportViewer1.Report = rptRemito
		frm.ReportViewer1.RefreshReport()
		frm.Show()
		'Actualiza la lista prefacturas pendientes 
		btnBuscar_Click(IIf(btnBuscar.Visible, btnBuscar, btnActualizarPrefacturas), Nothing)
	End Sub

	''' <summary>
	''' Cargas los datos de la Descripcion del remito
	''' </summary>
	''' <param name="descripcion"></param>
	Private Function DescripcionLineaRemPrefBelvitix(ByRef descripcion As String, ByRef cantidad As Integer, preFac As modEntities.prefactura) As Boolean
		' Yes, the default, means a detailed print: description empty and quantity 0. No asks for
		' a description, Bulto when left blank, then a quantity defaulting to the stored one or
		' else the stock product count. Any cancel returns False.
		If MessageBox.Show("¿Desea Imprimir Detallado?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.No Then
			Dim frmIng As New FrmIngresar("Cargue los datos del producto", "Descripción", preFac.getAdicional("descripcion_linea_remito"), "S"c, 0D, True, True)
			ClsEstilo.AplicarEstilo(frmIng, ClsVariablesSesion.Instancia)
			If frmIng.ShowDialog = DialogResult.OK Then
				If String.IsNullOrWhiteSpace(frmIng.Tag) Then
					descripcion = "Bulto"
				Else
					descripcion = CStr(frmIng.Tag)
				End If
				Dim cant As Integer = If(preFac.getAdicional("cantidad_linea_remito") = "", preFac.lst_Productos_stk.Count, CInt(preFac.getAdicional("cantidad_linea_remito")))
				Dim frmCant As New FrmIngresar("Cargue la cantidad del producto", "Cantidad", cant, "I"c, 0D, True, False)
				ClsEstilo.AplicarEstilo(frmCant, ClsVariablesSesion.Instancia)
				If frmCant.ShowDialog = DialogResult.OK Then
					cantidad = CInt(frmCant.Tag)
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

	' ''' <summary>
	' ''' Cargas los datos del transporte para el remito
	' ''' </summary>
	' ''' <param name="transporte"></param>
	Private Function TransporteRemPrefBelvitix(ByRef transporte As String, preFac As modEntities.prefactura) As Boolean
		' No, the default, takes the customer's Transporte value and asks whether to go on when it
		' is blank. Yes opens an editor prefilled with the last remito carrier or else the
		' customer's. Returns False when the user stops.
		If MessageBox.Show("¿Desea Cambiar el Transporte?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
			transporte = preFac.Cliente.getAdicional("Transporte")
			If String.IsNullOrWhiteSpace(transporte) Then
				If MessageBox.Show("¿No se cargaron los datos de la transportadora para este cliente desea seguir?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
					Return False
				End If
			End If
		Else
			Dim opcActual As String = If(String.IsNullOrWhiteSpace(preFac.getAdicional("transporte_remito")), preFac.Cliente.getAdicional("Transporte"), preFac.getAdicional("transporte_remito"))
			Dim frmIng As New FrmIngresar("Indique los datos del transporte", "Descripción", opcActual, "V"c, 0D, False, True)
			ClsEstilo.AplicarEstilo(frmIng, ClsVariablesSesion.Instancia)
			If frmIng.ShowDialog = DialogResult.OK Then
				transporte = CStr(frmIng.Tag)
			Else
				Return False
			End If
		End If
		Return True
	End Function

	Private Function ValorDeclaradoRemPrefBelvitix(ByRef valorDeclarado As Decimal, preFac As modEntities.prefactura) As Boolean

		' No, the default, declares the prefactura total. Yes opens an editor prefilled with the
		' stored value, or the total when it is empty or 0. CDec parses the entry under the
		' current culture.
		If MessageBox.Show("¿Desea cambiar el valor Declarado?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
			Dim valor As Decimal
			If preFac.getAdicional("valor_declarado_remito") = "" Then
				valor = preFac.v_Total
			Else
				If CDbl(preFac.getAdicional("valor_declarado_remito")) = 0 Then
					valor = preFac.v_Total
				Else
					valor = CDec(preFac.getAdicional("valor_declarado_remito"))
				End If
			End If

			Dim frmIng As New FrmIngresar("Declare el Valor de los Productos", "Valor", CStr(valor), "D"c, 0D, True, True)
			ClsEstilo.AplicarEstilo(frmIng, ClsVariablesSesion.Instancia)
			If frmIng.ShowDialog = DialogResult.OK Then
				valorDeclarado = CDec(frmIng.Tag)
			Else
				Return False ' No se agrego el posterior valor Declarado
			End If
		Else
			valorDeclarado = preFac.v_Total
		End If


		Return True
	End Function

	Private Function ObservacionRemPrefFactBelvitix(Fac As modEntities.prefactura) As String
		' Builds four lines: tax id and name, address with province and locality, phones, then VAT
		' condition with no trailing newline.
		Dim obs As String = String.Format("CUIT:{0} / Cliente: {1}{2}", Fac.Entidad.cuitOdni, Fac.Entidad.ApeyNom, Environment.NewLine)
		obs &= String.Format("Domicilio: {0} / {1} / {2}{3}", Fac.Entidad.domicilio, Fac.Entidad.Localidad.Provincia.nombre, Fac.Entidad.Localidad.nombre, Environment.NewLine)
		obs &= String.Format("Teléfono: {0}{1}", Fac.Entidad.v_telefonosLinea, Environment.NewLine)
		obs &= String.Format("Condición Cliente: {0} ", Fac.Entidad.iva)
		Return obs
	End Function


	Private Sub btnModificar_Click(sender As Object, e As EventArgs) Handles btnModificar.Click
		If Me.dgvPreFacturas.CurrentRow IsNot Nothing Then
			Dim FrmAut As modPermisos.FrmAutorizar = New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PREFACTURA OTRO VENDEDOR", "")

			' Reads as Not(other user's prefactura And no permission) OrElse authorised: owners
			' and permitted users skip the dialog, and the others must confirm it.
			If Not (
				ClsFV.Prefactura.usuario_registra_id <> ClsVariablesSesion.Instancia.Usuario.id AndAlso Not usuario_autorizado.EstaAutorizado("MODIFICAR PREFACTURA OTRO VENDEDOR", 0)
			   ) OrElse FrmAut.ShowDialog = Windows.Forms.DialogResult.OK Then
				If ClsFV.Prefactura.tipo_factura = "VENTA" Or ClsFV.Prefactura.vEsDevolucion Then
					'Para el nuevo ABM
					Dim Formulario As Form = loadForm(New FrmFacturaExistencia(ClsFV.Prefactura.Clone, ClsFV.Prefactura.conciliado), True)
					With Formulario
						.MdiParent = Nothing
						If .ShowDialog() Then
							If ClsFV.Cliente.id > 0 Then
								btnBuscar_Click(btnBuscar, Nothing)
							Else
								btnBuscar_Click(btnActualizarPrefacturas, Nothing)
							End If
						End If
					End With
				Else
					Dim Formulario As New FrmPreNotaCD(ClsFV.Prefactura)
					With Formulario
						.MdiParent = Nothing
						If .ShowDialog() Then
							If ClsFV.Cliente.id > 0 Then
								btnBuscar_Click(btnBuscar, Nothing)
							Else
								btnBuscar_Click(btnActualizarPrefacturas, Nothing)
							End If
						End If
					End With
				End If
			End If
		End If

	End Sub

	Private Sub btnCargarFactura_Click(sender As Object, e As EventArgs) Handles btnCargarFactura.Click, btnCargarFacturaPrueba.Click
		' Shared by both buttons: the sender picks fiscal (btnCargarFactura) or test invoice. The
		' editor gets a clone, and on OK the list reloads and hosts learn a new voucher exists.
		Dim fiscal As Boolean = (sender Is btnCargarFactura)
		Dim frmFiscal As Form = loadMForm(New FrmFacturaExistencia(ClsFV.Prefactura.Clone, fiscal, "FACTURA", Nothing, True, Nothing))
		With frmFiscal
			.MdiParent = Nothing
			If frmFiscal.ShowDialog() = DialogResult.OK Then

				If ClsFV.Cliente.id > 0 Then
					btnBuscar_Click(btnBuscar, Nothing)
				Else
					btnBuscar_Click(btnActualizarPrefacturas, Nothing)
				End If
				RaiseEvent RefreshNeeded(modEntities.ClsEnumerados.MotivoRefresh.NUEVO_COMPROBANTE)
			End If
		End With
	End Sub

	Private Sub btnFacturarAOtroCliente_Click(sender As Object, e As EventArgs) Handles btnFacturarAOtroCliente.Click, btnFacturarPruebaAOtroCliente.Click

		' Same as invoicing the prefactura, but DlgCliente first picks another customer, returned
		' in its Tag; cancelling there stops before the editor opens.
		Dim fact_fiscal As Boolean = (sender Is btnFacturarAOtroCliente)
		Dim cli As entidad
		Dim FrmCliente As New modEntidad.DlgCliente
		If FrmCliente.ShowDialog() = DialogResult.OK Then
			cli = DirectCast(FrmCliente.Tag, entidad)
		Else
			Exit Sub
		End If
		Dim frmFiscal As Form = loadForm(New FrmFacturaExistencia(ClsFV.Prefactura.Clone, fact_fiscal, "FACTURA", cli, True, Nothing), True)
		With frmFiscal
			.MdiParent = Nothing
			If frmFiscal.ShowDialog() = DialogResult.OK Then

				If ClsFV.Cliente.id > 0 Then
					btnBuscar_Click(btnBuscar, Nothing)
				Else
					btnBuscar_Click(btnActualizarPrefacturas, Nothing)
				End If
				RaiseEvent RefreshNeeded(modEntities.ClsEnumerados.MotivoRefresh.NUEVO_COMPROBANTE)
			End If
		End With
	End Sub

	''' <summary>
	''' Current row's bound prefactura, or Nothing without a current row; handlers call it to read
	''' the row directly instead of ClsFV.Prefactura.
	''' </summary>
	Public Function PrefacturaSeleccionada() As prefactura
		If Me.dgvPreFacturas.CurrentRow IsNot Nothing Then
			Return Me.dgvPreFacturas.CurrentRow.DataBoundItem
		End If
		Return Nothing
	End Function

	Private Sub btnFacturarConGarantiaSeparada_Click(sender As Object, e As EventArgs) Handles btnFacturarConGarantiaSeparadaFiscal.Click, btnFacturarConGarantiaSeparadaPrueba.Click
		' Splits the warranty into its own invoice: check the user's cash register, get the
		' warranty point of sale (an error aborts), let the editor complete the invoice, then in
		' one transaction persist both invoices and issue the fiscal document. Any failure rolls
		' everything back; tickets and email follow only a commit.
		If Not ClsVariablesSesion.Instancia.Usuario.CajaValida(True) Then Exit Sub
		Dim msjErrorFE As String = ""
		Dim exito As Boolean = False
		Dim elEsFiscal As Boolean = (sender Is btnFacturarConGarantiaSeparadaFiscal)
		Dim laFacturaDeGarantias As New factura

		'Buscar y validar Pto. Vta.
		Dim msjError As String = ""
		Dim ptoVtaFisGs As pto_vta = ClsFV.ObtenerPtoVtaFacturaGarantiaSeparada(elEsFiscal, msjError)
		If Not String.IsNullOrWhiteSpace(msjError) Then
			MessageBox.Show(My.Resources.ERROR_GUARDAR & vbCrLf & msjError, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		'/Buscar y validar Pto. Vta.

		'Cargar Factura a partir de la Prefactura
		Dim frmFiscal As Form = loadMForm(New FrmFacturaExistencia(ClsFV.Prefactura.Clone, False, "FACTURA", Nothing, False, laFacturaDeGarantias))
		With frmFiscal
			.MdiParent = Nothing
			If frmFiscal.ShowDialog() = DialogResult.OK Then

				Dim frmBarraProgreso As New Form
				ClsFV.IniciarTrn()
				Try
					frmBarraProgreso = FuncUtiles.CargarBarraDeProgreso() 'Muestra la barra de progreso trabada
					ClsFV.Factura = laFacturaDeGarantias
					ClsFV.CargarYPersistirFacturaGarantiaSeparada(elEsFiscal, ptoVtaFisGs)

					' Three routes follow the product invoice's point of sale: electronic
					' (TIPO_FACTURA additional value E), a fiscal one with the ticket-printer
					' marca handled by its own class, and other fiscal points with a device.
					If ClsFV.FacturaDeProductos.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then 'FORMATO ELECTRONICO PAPEL POR MODULO ELECTRONICO
						'Generar Factura fiscal electronica
						Dim fiscalErp As New ClsFiscal
						If fiscalErp.ControlarSiTieneFiscal(ClsFV.FacturaDeProductos.Pto_vta.PtoVtaFiscal) Then
							' Keeps the accounting number from before the electronic number is
							' assigned; if it changes, the invoice is re-read with CloneAll and
							' its accounting entry redone under the new number.
							Dim NumCompContable = ClsFV.FacturaDeProductos.vNroComprobanteContable
							'Tengo que obtener el numero de Factura para Modulo Electronico Fiscal
							ClsFV.FacturaDeProductos.nro_factura = fiscalErp.FacturaFiscal(ClsFV.FacturaDeProductos)
							ClsFV.FacturaDeProductos.Update(Me.ClsFV.getConn, Me.ClsFV.gettrn)
							' A non-empty Errmensaje after FacturaFiscal counts as failure: the
							' first observation of the first detail response is kept for
							' controlarMsjErrorFE, and the exception rolls the transaction back.
							If fiscalErp.oFiscalElectronica.Errmensaje IsNot Nothing Then 'Si paso por aqui es porque hubo una advertencia
								'Informar mensaje de Advertencia
								If fiscalErp.oFiscalElectronica._objFECAEResponse IsNot Nothing _
								AndAlso fiscalErp.oFiscalElectronica._objFECAEResponse.FeDetResp IsNot Nothing Then
									msjErrorFE = CType(fiscalErp.oFiscalElectronica._objFECAEResponse.FeDetResp.First(), FEDetResponse).Observaciones.First.Msg
								End If

								Throw New Exception(fiscalErp.oFiscalElectronica.Errmensaje)
							End If

							If NumCompContable <> ClsFV.FacturaDeProductos.vNroComprobanteContable Then
								ClsFV.Factura = ClsFV.FacturaDeProductos.CloneAll  'Busco los datos de la factura desde la BD (incluir la FE)
								ClsFV.ModificaComprobanteAsientoFc(NumCompContable) 'Tengo que rehacerle el Comprobante por tener otro numero de Factura Electronica
							End If
						Else
							' An electronic point of sale without a fiscal setup aborts with the
							' electronic module's message.
							Throw New Exception(fiscalErp.oFiscalElectronica.Errmensaje)
						End If
					ElseIf ClsFV.FacturaDeProductos.Pto_vta.vEsFiscal AndAlso ClsFV.FacturaDeProductos.Pto_vta.PtoVtaFiscal.marca = "EPSON_TICKET" Then
						Dim emergencia As New modFiscal.ClsFiscalEPSONTICKET(ClsFV.FacturaDeProductos.Pto_vta)

						emergencia.GenerarDocumentoFiscalCantidad(ClsFV.FacturaDeProductos)
					Else
						' For other fiscal points of sale with a device, the document type picks
						' the call; credit notes also pass the type and number of the invoice
						' referenced through the first line's credit/debit link.
						If ClsFV.FacturaDeProductos.Pto_vta.vEsFiscal AndAlso ClsFV.iFiscal.ControlarSiTieneFiscal(ClsFV.FacturaDeProductos.Pto_vta.PtoVtaFiscal) Then
							If ClsFV.FacturaDeProductos.tipo_factura = "VENTA" Then
								ClsFV.iFiscal.FacturaFiscal(ClsFV.FacturaDeProductos)
							ElseIf ClsFV.FacturaDeProductos.tipo_factura = "NOTA DE CREDITO" Then
								ClsFV.iFiscal.NotaCreditoFiscal(ClsFV.FacturaDeProductos, ClsFV.FacturaDeProductos.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.tipo, ClsFV.FacturaDeProductos.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.nro_factura)
							ElseIf ClsFV.FacturaDeProductos.tipo_factura = "NOTA DE DEBITO" Then
								ClsFV.iFiscal.NotaDebitoFiscal(ClsFV.FacturaDeProductos)
							End If
						End If
					End If
					ClsFV.gettrn.Commit()
					exito = True
					modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmBarraProgreso) 'Cierra la barra de progreso
				Catch ex As Exception
					ClsFV.gettrn.Rollback()
					modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmBarraProgreso) 'Cierra la barra de progreso
					exito = False
					' The electronic-invoicing observation, when one was captured, goes to
					' controlarMsjErrorFE before the generic error message.
					If msjErrorFE <> "" Then
						ClsFV.controlarMsjErrorFE(msjErrorFE)
					End If
					MessageBox.Show(My.Resources.ERROR_GUARDAR & vbCrLf & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Error)
				End Try
				If exito Then
					' Points of sale without a fiscal printer print a ticket from a fresh full
					' copy of the product invoice.
					If Not ClsFV.FacturaDeProductos.Pto_vta.vEsImpresoraFiscal Then
						ClsFV.Factura = ClsFV.FacturaDeProductos.CloneAll
						'Imprimir Tickets
						ClsFV.ImprimirReporteComprobanteVenta(False, False, True, False, False, True, "", True)
					End If

					'EMAIL DE FACTURACION
					If ClsFV.FacturaDeProductos.Pto_vta.vEnviaMailAdic AndAlso existePlantillaMail Then
						' Email goes only when the point of sale has the mail flag and
						' existePlantillaMail is True.
						ClsFV.Factura = ClsFV.FacturaDeProductos.CloneAll
						'Imprimir Tickets
						ClsFV.ImprimirReporteComprobanteVenta(True, True, False, True, False, True, "", True)
					End If
				End If
				' Reload and RefreshNeeded run whenever the editor returned OK, whether or not the
				' transaction committed.
				If ClsFV.Cliente.id > 0 Then
					btnBuscar_Click(btnBuscar, Nothing)
				Else
					btnBuscar_Click(btnActualizarPrefacturas, Nothing)
				End If
				RaiseEvent RefreshNeeded(modEntities.ClsEnumerados.MotivoRefresh.NUEVO_COMPROBANTE)
			End If
		End With
	End Sub


#Region "Filtros"

	Private Sub PrepararFiltrosAdm()
		' Filter-strip mode: shows the checkbox, applies its state to the filter controls and
		' hides the toolbar.
		chkActivarFiltros.Visible = True
		HabilitarFiltros()
		tsPrefactura.Visible = False
	End Sub

	Private Sub AcomodarFiltros()
		' Lays the filter groups out left to right in GroupBox1, wrapping to a new 30 px row when
		' a group would pass the right limit, then sizes the box to the rows used. Hidden controls
		' take no space and fully hidden groups are skipped. Runs only in filter-strip mode.
		If Not chkActivarFiltros.Visible OrElse acomodandoFiltros Then Exit Sub
		acomodandoFiltros = True

		Try
			' Lista de grupos de controles
			Dim grupos As New List(Of System.Windows.Forms.Control())
			' Each group's controls stay together on one row, such as a label with its picker.
			grupos.Add(New System.Windows.Forms.Control() {chkActivarFiltros})
			grupos.Add(New System.Windows.Forms.Control() {Label2, dtpDesde})
			grupos.Add(New System.Windows.Forms.Control() {Label1, dtpHasta})
			grupos.Add(New System.Windows.Forms.Control() {Label3, cbxSucursal})
			grupos.Add(New System.Windows.Forms.Control() {lblVendedor, cbxVendedor})
			grupos.Add(New System.Windows.Forms.Control() {btnBuscar}) ' No se usa, pero se deja por si hubiera que colocar algo al lado del boton buscar

			' Ultima posición
			Dim ultPos As Integer = GroupBox1.ClientSize.Width - 6
			If btnActualizarPrefacturas.Visible Then
				ultPos -= btnActualizarPrefacturas.Width + 6
			End If
			Dim posX As Integer = 10
			Dim posY As Integer = 0
			For Each grupo As System.Windows.Forms.Control() In grupos

				' Calculo de anchuras del grupo
				Dim nAnchoGrupo As Integer = 0
				' Each visible control adds its width plus 6; the trailing gap is dropped after
				' the empty-group check.
				For Each ctl As System.Windows.Forms.Control In grupo
					If ctl.Visible Then
						nAnchoGrupo += ctl.Width + 6
					End If
				Next
				If nAnchoGrupo = 0 Then Continue For 'Grupo invisible
				nAnchoGrupo -= 6

				' Salto de linea
				If posX > 10 AndAlso posX + nAnchoGrupo > ultPos Then
					posY += 1
					posX = 10
				End If

				' Reubicar grupo
				For Each ctl As System.Windows.Forms.Control In grupo
					If ctl.Visible Then
						ctl.Left = posX
						' Rows start 15 px down, 30 px apart, and each control is centred in a 28
						' px band. Example: a 20 px picker on row 1 gets Top 15 + 30 + 4 = 49.
						ctl.Top = 15 + posY * 30 + (28 - ctl.Height) \ 2
						posX += ctl.Width + 6
					End If
				Next
			Next

			' Ajustar altura del cuadro
			Dim nAltura As Integer = 15 + (posY + 1) * 30 + 6
			If GroupBox1.Height <> nAltura Then
				GroupBox1.Height = nAltura
			End If
		Finally
			acomodandoFiltros = False
		End Try
	End Sub

	Private Sub GroupBox1_SizeChanged(sender As Object, e As EventArgs) Handles GroupBox1.SizeChanged
		' Reflows whenever the box is resized.
		AcomodarFiltros()
	End Sub

	Private Sub HabilitarFiltros()
		' Filter controls are editable only while the checkbox is checked; unchecked,
		' btnBuscar_Click loads the unfiltered pending list.
		If Not chkActivarFiltros.Visible Then Exit Sub
		Dim bEnabled As Boolean = chkActivarFiltros.Checked
		dtpDesde.Enabled = bEnabled
		dtpHasta.Enabled = bEnabled
		cbxSucursal.Enabled = bEnabled
		cbxVendedor.Enabled = bEnabled
	End Sub

	Private Sub chkActivarFiltros_CheckedChanged(sender As Object, e As EventArgs) Handles chkActivarFiltros.CheckedChanged
		HabilitarFiltros()
	End Sub

	Private Sub CargarVendedores()
		Dim usuarios As List(Of usuario)

		' Filtra usuarios que son vendedores y que al menos los tiene asignada la sucursal elegida
		usuarios = (
				From u In ClsEnumerados.Instancia.lst_Usuario
				Where u.lst_UsuarioSucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) _
				  And u.lst_UsuarioRol.Exists(Function(x) x.Rol.hasAdicional("PERMISOS", "VENDEDOR")) _
				  And u.activo
			).ToList()

		' Combobox visible solo si existe algun vendedor
		lblVendedor.Visible = chkActivarFiltros.Visible AndAlso usuarios.Any()
		cbxVendedor.Visible = lblVendedor.Visible
		If Not cbxVendedor.Visible Then Exit Sub

		' Ordenando vendedores
		Dim lst As List(Of usuario) = (From u As usuario In usuarios
									   Order By u.ApeyNom).ToList

		'Completa la lista con la opcion "TODOS"
		Dim itemTodos As New usuario
		itemTodos.id = 0
		itemTodos.apellido = "(TODOS)"
		itemTodos.nombre = ""
		lst.Insert(0, itemTodos)

		' Completando combobox
		With cbxVendedor
			.ValueMember = "id"
			.DisplayMember = "ApeyNom"
			.DataSource = lst
			.SelectedValue = 0
		End With
		' Applies the checkbox state to the combo just made visible.
		HabilitarFiltros()
	End Sub

	Private Function VendedorFiltroId() As Integer
		' 0 whenever the seller combo is hidden or has no value.
		If cbxVendedor.Visible AndAlso cbxVendedor.SelectedValue IsNot Nothing Then
			Return cbxVendedor.SelectedValue
		End If
		Return 0
	End Function

#End Region


	Private Sub ColocarHotKeys(ByVal agregarTodo As Boolean)
		' With agregarTodo, attaches key handling and basic hot keys to whichever form currently
		' contains the tab page (FindForm). The NUEVO and ACCION 1 keys both map to
		' btnNuevaPrefac.
		If agregarTodo Then
			ClsEst.ManejarKeyDown(Me.tbpPrefacturas.FindForm, True)
			Me.ClsEst.HotKeysBasicas(Me.tbpPrefacturas, Me.tbpPrefacturas.FindForm)
		End If

		Me.ClsEst.AddHotKey(Me.tbpPrefacturas.FindForm, Me.btnNuevaPrefac, "NUEVO", "Nueva Factura")

		Me.ClsEst.AddHotKey(Me.tbpPrefacturas.FindForm, Me.btnNuevaPrefac, "ACCION 1", Me.btnNuevaPrefac.Text)
	End Sub

	Private Sub QuitarHotKeys()
		' Detaches key handling from the containing form while the page is not selected.
		Me.ClsEst.ManejarKeyDown(Me.tbpPrefacturas.FindForm, False)
	End Sub

	Public Sub tbcPestanias_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tbcPestanias.SelectedIndexChanged
		' Public so hosts can forward their own tab changes. Whenever this page becomes selected
		' the grid reloads in the current mode and hot keys are attached; otherwise they are
		' removed.
		If DirectCast(Me.tbpPrefacturas.Parent, TabControl).SelectedTab Is Me.tbpPrefacturas Then
			If ClsFV.Cliente.id > 0 Then
				btnBuscar_Click(btnBuscar, Nothing)
			Else
				btnBuscar_Click(btnActualizarPrefacturas, Nothing)
			End If
			Me.ColocarHotKeys(True)
		Else
			Me.QuitarHotKeys()
		End If
	End Sub

End Class
