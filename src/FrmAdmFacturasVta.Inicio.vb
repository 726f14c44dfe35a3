' Lists sales invoices for a date range and branch, optionally restricted to one client or one
' cash-register session, and shows the lines, payments and taxes of the selected invoice. The
' constructors put the client or cash-operation filter on ClsFV; Load applies styles, fills the
' branch combo, locks filters for a cash session, runs the first search and then trims menus and
' columns. Searching fills ClsFV.lstFactura and binds it to the invoice grid; each selection
' change makes that row ClsFV.Factura and refreshes the detail grids from it. With Option Compare
' Text, string "=" comparisons such as the "FACTURA CLIENTE" and "1" checks ignore case.
Option Compare Text

Imports modEntities
Imports modEntities.ClsVariablesSesion
Imports Telerik.Reporting
Imports Telerik.Reporting.Processing

Partial Public Class FrmAdmFacturasVta
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared state for the whole form: filters (client, cash operation), the loaded invoice list
    ''' and the current invoice all live here.
    ''' </summary>
    Dim ClsFV As New ClsFacturaVta
    Dim ClsEst As New modEstilos.ClsEstilo
    Dim esHeredada As Boolean = False
    Dim usaProductoCalculo As Boolean = False
    Dim usaProductoStock As Boolean = False
    Dim filtrarPorFechaCreacion As Boolean = False
    ''' <summary>
    ''' Set to True once Load has run its initial search.
    ''' </summary>
    Dim omitirBusquedaAlSeleccionarPestania As Boolean = False
    ''' <summary>
    ''' Snapshot of the invoice grid's default colours taken in AdecuarEstilos; colBack is what
    ''' CellFormatting restores for real invoices.
    ''' </summary>
    Dim colFore As Color, colBack As Color, colSelFore As Color, colSelBack As Color
    ''' <summary>
    ''' True when an active greeting template of category "FACTURA CLIENTE" exists.
    ''' </summary>
    Dim existePlantillaMail As Boolean

    ''' <summary>
    ''' No client or cash-operation filter; the date range starts at today.
    ''' </summary>
    Public Sub New()
        existePlantillaMail = ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        desde = ClsMain.FechaHoy
        hasta = ClsMain.FechaHoy
    End Sub

    ''' <summary>
    ''' Restricts the list to one client; AdecuarControles then hides the client column.
    ''' </summary>
    Public Sub New(Cliente As cliente)
        existePlantillaMail = ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        ClsFV.Cliente = Cliente
        desde = ClsMain.FechaHoy
        hasta = ClsMain.FechaHoy
    End Sub

    ''' <summary>
    ''' Restricts the list to one cash operation; MostrarInfoCajaOperacion later takes the dates
    ''' from its opening and closing and locks the filters.
    ''' </summary>
    Public Sub New(ByVal CajaOperacion As caja_operacion)
        existePlantillaMail = ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE")
        'Llamada necesaria para el diseñador.
        InitializeComponent()

        ClsFV.CajaOperacionFiltro = CajaOperacion
    End Sub

    ''' <summary>
    ''' Dates are set before the load handler runs so its search uses them.
    ''' </summary>
    Public Sub Iniciar(ByVal desde As Date, ByVal hasta As Date)
        setFechas(desde, hasta)
        FrmAdmFacturasVta_Load(Me, Nothing)
    End Sub

    Public Sub Iniciar()
        FrmAdmFacturasVta_Load(Me, Nothing)

    End Sub

    Public ReadOnly Property Pestaña As System.Windows.Forms.TabPage
        Get
            Return tbpFacturas
        End Get
    End Property

    ''' <summary>
    ''' Order matters: styles first so the grid colours are captured, the branch combo filled before
    ''' MostrarInfoCajaOperacion sets its value, the search after all filters are set, and control
    ''' trimming last.
    ''' </summary>
    Private Sub FrmAdmFacturasVta_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        AdecuarEstilos()

        With cbxSucursal
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsEnumerados.Instancia.lst_SucursalesSesionTodas(False, True, False)
            ' Defaults to the session's branch.
            .SelectedValue = Instancia.Sucursal.id
        End With
        modFunciones.FuncUtiles.cbxAjustaAncho(cbxSucursal)

        MostrarInfoCajaOperacion()

        ' The perception-tax panel is only shown when the company acts as a perception agent.
        spcDetalleLineas.Panel2Collapsed = Not cfg_Configuracion.Param_ES_AGENTE_DE_PERCEPCION

        ' Without decimal quantities the column shows whole numbers, e.g. 12.00 displays as 12.
        If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
            dgvFacturaLineas.Columns.Item(Cantidad.Index).DefaultCellStyle.Format = "N0"
        End If

        Call btnBuscarVentas_Click(Nothing, Nothing)
        omitirBusquedaAlSeleccionarPestania = True

        AdecuarControles()
    End Sub

    ''' <summary>
    ''' Passing the TabControl as sender runs the tab-selection logic for the initially shown tab.
    ''' </summary>
    Private Sub FrmAdmFactuasVta_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        tbcPestanias_SelectedIndexChanged(tbpFacturas.Parent, New EventArgs())
    End Sub

    Private Sub AdecuarEstilos()

        ClsEst.AplicarEstilo(Me, False)
        ColocarHotKeys(False)

        btnEnviarMailFactura.Image = My.Resources.Resources.lock
        btnConciliarPrueba.Image = My.Resources.Resources.lock
        btnAnularFactura.Image = My.Resources.Resources.lock
        btnEliminarFactura.Image = My.Resources.Resources.lock
        btnDevolverChequeRechazado.Image = My.Resources.Resources.lock
        btnModificarNro.Image = My.Resources.Resources.lock
        btnModifFormaPago.Image = My.Resources.Resources.lock
        btnModificarVencimiento.Image = My.Resources.Resources.lock
        btnModificarObservacion.Image = My.Resources.Resources.lock
        btnFacModificarVendedor.Image = My.Resources.Resources.lock
        btnFacModificarVendedor.Image = My.Resources.Resources.lock
        btnEnviarFiscal.Image = My.Resources.Resources.lock

        ' arreglar color de fondo del checkbox de visibilidad de foto
        chkFoto.BackColor = chkFoto.Parent.BackColor

        colFore = dgvFacturas.DefaultCellStyle.ForeColor
        colBack = dgvFacturas.DefaultCellStyle.BackColor
        colSelFore = dgvFacturas.DefaultCellStyle.SelectionForeColor
        colSelBack = dgvFacturas.DefaultCellStyle.SelectionBackColor
    End Sub

    Private Sub MostrarInfoCajaOperacion()
        Dim co = ClsFV.CajaOperacionFiltro

        ' An id above 0 means a cash-operation filter is active; the range runs from opening to
        ' closing, or to today while the session is still open.
        If co.id > 0 Then
            dtpDesde.Value = co.apertura
            dtpDesde.Enabled = False
            dtpHasta.Enabled = False
            cbxSucursal.Enabled = False

            cbxSucursal.SelectedValue = co.Caja.sucursal_id
            If co.vCerrada Then
                dtpHasta.Value = co.cierre
            Else
                dtpHasta.Value = ClsMain.FechaHoy
            End If

            gbxFacturas.Text = String.Format("Facturas de la Caja {0} abierta el {1} por {2}",
                                             co.Caja.nombre,
                                             co.apertura.ToString("g"),
                                             co.Usuario.ApeyNom
                                            )

            ' los botones no se deben usar
            tsFactura.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Most options are removed from their menus rather than hidden, so they cannot appear later.
    ''' </summary>
    Private Sub AdecuarControles()
        pbxFoto.Visible = False
        If Not ClsVentaAgilProdCant.UsaTipoComanda Then
            cmsFacturas.Items.Remove(btnImprimirComanda)
        End If

        ' Cliente.id = 0 means no client filter: the cheque-return button and its separator are
        ' dropped; with a client, the client column is hidden.
        If ClsFV.Cliente.id = 0 Then
            tsFactura.Items.Remove(btnDevolverChequeRechazado)
            tsFactura.Items.Remove(tsSeparadorCheques)
        Else
            colCliente.Visible = False
        End If

        btnFacturaAzul.Visible = modPermisos.ClsPermisos.EstaAutorizadoPara(Instancia.Usuario, "GENERAR FACTURA VENTA FICTICIA", False, "", "Creado dinamicamente, agregar descripcion")

        If ClsFV.UsaVentaAgil Then
            tsdFactura.DropDownItems.Remove(btnFacturaPrueba)
        End If

        ' The comparison is evaluated first, so Checked gets True only when the parameter (default
        ' "1") equals "1".
        chkFoto.Checked = "1" = parametro.GetValor("MOSTRAR IMAGEN EN FACTURA", "1", "Valor POR DEFECTO para indicar si se muestran o no las imágenes de productos en una Prefactura/Factura, o Gestión Cliente.", ClsEnumerados.Acceso.Usuario, "VENTA")


        If Not ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "FACTURA CLIENTE") Then cmsFacturas.Items.Remove(btnEnviarMailFactura)

        If Not ClsEnumerados.Instancia.lstCaracteristica.Exists(Function(x) x.tipo = "FACTURA CLIENTE.OBSERVACION" And x.descripcion.ToUpper.Contains("TEXTO COMANDA")) Then
            cmsFacturas.Items.Remove(btnImprimirComanda)
        End If

        If "1" <> parametro.GetValor("USA ORDEN ENTREGA", "0", "1=Si el sistema utiliza Ordenes de Entrega. 0=No utiliza.", ClsEnumerados.Acceso.Administrador, "SISTEMA") Then
            cmsFacturas.Items.Remove(tsSepOrdenEntrega)
            cmsFacturas.Items.Remove(btnGenerarOrdenEntrega)
        End If
        ' The CAE column stays visible only if some point of sale of the session company has the
        ' TIPO_FACTURA extra value "E".
        If Not ClsEnumerados.Instancia.lstPtoVta.Exists(Function(x) x.Sucursal.empresa_id = Instancia.Empresa.id AndAlso x.hasAdicional("TIPO_FACTURA", "E")) Then colCae.Visible = False
        If Not cfg_Configuracion.Param_USA_NOTA_CREDITO_CONCEPTO_DIRECTA Then btnNotaDeCreditoPrueba.Visible = False
    End Sub

    Public Sub setFechas(desde As Date, hasta As Date)
        dtpDesde.Value = desde
        dtpHasta.Value = hasta
    End Sub

    ''' <summary>
    ''' Shows just one invoice: the range collapses to its process date, filtering switches to
    ''' creation date, filters are disabled, and after searching the matching row is selected.
    ''' </summary>
    Public Sub UbicarFactura(unaFactura As factura)
        dtpDesde.Value = unaFactura.Proceso.fechahora
        dtpHasta.Value = unaFactura.Proceso.fechahora

        spcInfoFacturas.Panel1Collapsed = False
        lblTextoInformativo.Text = String.Format("Solo se muestra la Factura Nro. {0} buscada. Para volver a activar los filtros haga clic en 'Activar Filtros'.", unaFactura.vNroComprobanteContable)
        lblTextoInformativo.ForeColor = Color.Red
        chbActivarFiltros.Visible = True
        filtrarPorFechaCreacion = True
        pnlFiltros.Enabled = False

        ' Whether the combo finds a 0 entry or ends with no selection, CInt gives 0 to the search.
        cbxSucursal.SelectedValue = 0
        btnBuscarVentas_Click(Nothing, Nothing)

        ' Clears the selection first so only the target row ends up selected.
        For Each unaFila As DataGridViewRow In dgvFacturas.SelectedRows
            unaFila.Selected = False
        Next

        For Each unaFila As DataGridViewRow In dgvFacturas.Rows
            If DirectCast(unaFila.DataBoundItem, factura).id = unaFactura.id Then
                unaFila.Selected = True
                dgvFacturas.CurrentCell = unaFila.Cells(colFacNro.Index)
                Exit For
            End If
        Next

        ' Called explicitly so the detail grids refresh even if setting CurrentCell raised no
        ' selection event.
        dgvFacturas_SelectionChanged(Nothing, Nothing)
    End Sub

    Protected Sub btnBuscarVentas_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click

        ' Each search binds a new SortList, which raises DataBindingComplete and reapplies row
        ' processing.
        ClsFV.CargarFacturasDeEntidad(dtpDesde.Value, dtpHasta.Value, CInt(cbxSucursal.SelectedValue), Integer.MaxValue, ClsFV.CajaOperacionFiltro.id, filtrarPorFechaCreacion)
        dgvFacturas.DataSource = New SortList(Of factura)(ClsFV.lstFactura)
    End Sub

    Protected Sub dgvFacturas_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvFacturas.SelectionChanged

        If Not dgvFacturas.CurrentRow Is Nothing Then
            ' The bound item becomes ClsFV.Factura, which ActualizarGrilla and the payment and tax
            ' grids read.
            ClsFV.Factura = CType(dgvFacturas.CurrentRow.DataBoundItem, factura)
            gbxLineas.Text = "Items de la Factura Nro: " & CType(dgvFacturas.CurrentRow.DataBoundItem, factura).nro_factura
        Else
            ClsFV.Factura = Nothing
            gbxLineas.Text = "Items de la Factura"
        End If

        ClsFV.ActualizarGrilla(dgvFacturaLineas)

        dgvPagos.DataSource = ClsFV.Factura.lst_Pago
        dgvFacturaImpuesto.DataSource = ClsFV.Factura.lst_FacturaImpuesto

        ' Cascades the refresh to the line-level detail.
        dgvFacturaLineas_SelectionChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Builds the regular and strikeout fonts once from the grid's default font and reuses them for
    ''' every formatted cell instead of creating a Font per paint.
    ''' </summary>
    Private Sub InitializeFonts()
        If fontRegular Is Nothing Then
            ' Get the font from the DefaultCellStyle
            Dim baseFont As Font = dgvFacturas.DefaultCellStyle.Font

            ' Create fonts with different styles
            fontRegular = New Font(baseFont.FontFamily, baseFont.Size, FontStyle.Regular)
            fontStrikeout = New Font(baseFont.FontFamily, baseFont.Size, FontStyle.Strikeout)
        End If
    End Sub

    Private Sub dgvFacturas_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvFacturas.CellFormatting
        ' Header cells arrive with RowIndex -1 and are skipped.
        If e.RowIndex >= 0 AndAlso e.RowIndex < dgvFacturas.Rows.Count Then
            Dim row As factura = TryCast(dgvFacturas.Rows(e.RowIndex).DataBoundItem, factura)
            If row IsNot Nothing Then
                InitializeFonts()

                ' Aplicar fuente tachada si la factura está anulada
                If row.anulado > 0 Then
                    e.CellStyle.Font = fontStrikeout
                Else
                    e.CellStyle.Font = fontRegular
                End If

                ' Aplicar color de fondo si la factura no es real
                If Not row.vRealAdic Then
                    e.CellStyle.BackColor = Color.LightSteelBlue
                Else
                    e.CellStyle.BackColor = colBack
                End If
            End If
        End If
    End Sub

    Private Sub dgvFacturas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvFacturas.DataBindingComplete
        ' Work inside may rebind the grid and raise this event again; the static flag makes nested
        ' calls return at once, and Finally clears it even after the early Return.
        Static processing As Boolean = False
        If processing Then Return

        processing = True
        Try
            ' Check if there are items to process before running UI operations
            If ClsFV.lstFactura Is Nothing OrElse ClsFV.lstFactura.Count = 0 Then Return

            SetColumnVisibility()
            ProcessFacturaRowsImagesOnly()
        Finally
            processing = False
        End Try
    End Sub
    Private Sub ProcessFacturaRowsImagesOnly()
        ' Layout is suspended for the loop over all rows and always resumed in Finally.
        dgvFacturas.SuspendLayout()
        Try
            For Each row As DataGridViewRow In dgvFacturas.Rows
                ' Rows with no bound item are skipped.
                If row.DataBoundItem IsNot Nothing Then
                    Dim factura As factura = DirectCast(row.DataBoundItem, factura)

                    ProcessFacturaCaracteristicas(row, factura)
                End If
            Next

        Finally
            dgvFacturas.ResumeLayout()
        End Try
    End Sub
End Class
