' Hosts the per-client management window: one tab control gathers pages taken from separately
' built admin forms (invoices, quotes, orders, delivery notes, contracts, account, communications
' and others), its own receipts page and a strip of balance labels. Load builds the pages, applies
' configuration and computes the balances; Shown then picks the starting page, checks relations
' and defers a resize through BeginInvoke. Child forms report changes through RefreshNeeded, which
' recomputes the balances. After a receipt action succeeds, the receipt search runs again;
' creating, voiding, deleting or reconciling a receipt also recomputes the balances. ClsRec.Recibo
' is the shared current receipt: SelectionChanged sets it from the grid, and the context menu,
' printing, editing and voiding act on it. Option Compare Text makes every String comparison
' written with = or Select Case here case-insensitive.
Option Compare Text

Imports System.Drawing
Imports System.Windows.Forms
Imports modEntidad
Imports modComunicacion
Imports modEntities
Imports modPermisos
Imports modFunciones
Imports System.ComponentModel

''' <summary>
''' Shown for one cliente given to the constructor; the optional arguments only decide the opening
''' page, the window state and a record to highlight once the form is visible.
''' </summary>
Public Class FrmGestionCliente
#Region "Atributos y Const"
    ''' <summary>
    ''' Holds the cliente that every page and balance in this window reads; it is created before the
    ''' embedded forms below because their initializers read Cls.Cliente.
    ''' </summary>
    Private Cls As New ClsGestionCliente
    Private ClsFac As New ClsFacturaVta
    ''' <summary>
    ''' Receipt service: it keeps the receipt list of the last search, the current receipt
    ''' (ClsRec.Recibo) and the transaction that the void, delete and edit handlers open and close.
    ''' </summary>
    Private ClsRec As New modTesoreria.ClsCobranzas
    Private ClsEst As New modEstilos.ClsEstilo
    ''' <summary>
    ''' When True, controls whose name contains "_pruebav" are shown and the balance labels add a
    ''' second amount in brackets; the configuration sets it in InicializarLoad and the test key
    ''' toggles it.
    ''' </summary>
    Private visiblePrueba As Boolean = False
    ''' <summary>
    ''' Page key read once by SeleccionarPestania after Shown; an empty or unknown key leaves the
    ''' page that Shown selected.
    ''' </summary>
    Private strPestañaActual As String
    ''' <summary>
    ''' Optional factura, recibo or remito to highlight on the chosen page; it is used only when its
    ''' exact runtime type matches the page and its id is above 0.
    ''' </summary>
    Private objetoAUbicar As Object
    Private maximizada As Boolean = True
    Private backColorCelda As Color
    Private foreColorCelda As Color
    Private selForeColCelda As Color
    Private selBackColCelda As Color
    ''' <summary>
    ''' True until Shown has finished its own page switches, so the receipts page does not run a
    ''' search while the form is still being built.
    ''' </summary>
    Private cargandoPantalla As Boolean = True
    ''' <summary>
    ''' Makes the receipts search run lazily at most once from page selection; after that only
    ''' explicit searches reload the grid.
    ''' </summary>
    Private recibosCargados As Boolean = False
    ''' <summary>
    ''' Created on first use in dgvRecibos_DataBindingComplete and then shared by every row, so
    ''' rebinding does not allocate a new Font per row.
    ''' </summary>
    Private fuenteAnulado As Font
    Private fuenteNormal As Font
    ''' <summary>
    ''' Gap in pixels kept between the tab control and tablaSaldos and the right edge of the client
    ''' area; MARGEN_INFERIOR is the gap below the tab control.
    ''' </summary>
    Const MARGEN_DERECHO As Integer = 5
    Const MARGEN_INFERIOR As Integer = 12
#End Region

#Region "Formularios Incluidos"
    ''' <summary>
    ''' These initializers run before the constructor body assigns Cls.Cliente, and AgregarPestanias
    ''' replaces most of them; they still give every field an instance, so
    ''' tabGestion_SelectedIndexChanged can read .Pestaña without null checks even when a page was
    ''' never added.
    ''' </summary>
    Friend WithEvents frmFac As New FrmAdmFacturasVta(Cls.Cliente)
    Friend WithEvents frmAdmPed As New FrmAdmPedidos(Cls.Cliente)
    ''' <summary>
    ''' Replaced only when "USA ORDEN ENTREGA" is "1"; otherwise this instance stays, its page is
    ''' never added, and the Contains checks in tabGestion_SelectedIndexChanged skip it.
    ''' </summary>
    Friend WithEvents frmOEntrega As New modStock.FrmAdmOrdenesEntega(ClsVariablesSesion.Instancia, Cls.Cliente)
    Friend WithEvents frmRemitosCliente As New modStock.FrmAdmRemitosCliente(ClsVariablesSesion.Instancia, Cls.Cliente)
    Friend WithEvents frmContrato As New FrmContrato
    Friend WithEvents frmCuenta As New FrmAdmCuenta(ClsVariablesSesion.Instancia, Cls.Cliente)
    Friend WithEvents frmOTP As New modServicios.FrmAdmOrdenesProducto(True)
    Friend WithEvents frmPresV As New modLogistica.FrmAdmPresupuestosVehiculos
    Friend WithEvents frmOT As New modLogistica.FrmAdmOrdenesTrabajo(True)
    Friend WithEvents frmOrdenesBeneficio As New FrmOrdenesBeneficio
    Friend WithEvents frmAdmComunicacion As New modComunicacion.FrmAdmComunicacion(ClsVariablesSesion.Instancia, Cls.Cliente)
    Friend WithEvents frmPres As New FrmAdmPresupuestos
#End Region

    ''' <summary>
    ''' Only stores its arguments: the pages are built in Load and the opening page is chosen in
    ''' Shown, so callers pass the page key and the object to locate here rather than selecting them
    ''' afterwards.
    ''' </summary>
    Public Sub New(ByVal cli As cliente, Optional strPestañaActual As String = "", Optional maximizada As Boolean = True, Optional ByVal objetoAUbicar As Object = Nothing)

        ' Llamada necesaria para el diseñador.
        InitializeComponent()
        ' Must be set before Load, because InicializarRecibos and AgregarPestanias read
        ' Cls.Cliente when they build the child forms and the receipt service.
        Cls.Cliente = cli
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.strPestañaActual = strPestañaActual
        Me.maximizada = maximizada
        Me.objetoAUbicar = objetoAUbicar

    End Sub

#Region "Formulario"
    ''' <summary>
    ''' Layout is suspended while pages are inserted and controls are hidden, so the tab control
    ''' lays itself out once at the end rather than once per page.
    ''' </summary>
    Private Sub FrmGestionCliente_Load(sender As Object, e As EventArgs) Handles Me.Load

        If maximizada = True Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.WindowState = FormWindowState.Normal
        End If

        Me.SuspendLayout()
        Me.tabGestion.SuspendLayout()

        ' The style is applied before the pages from other forms are inserted, so those pages keep
        ' their own styling.
        ClsEst.AplicarEstilo(Me, False)
        btnEnviarPorMailRecibo.Image = My.Resources.Resources.lock
        ' Sets ClsRec.Cliente before anything can trigger a receipt search.
        InicializarRecibos()

        ' Order matters: the pages must exist before InicializarControles and AdecuarControles,
        ' and InicializarLoad reads the test-mode flag that MostrarOcultarPrueba and
        ' RefrescarSaldo use below.
        Me.AgregarPestanias()
        Me.InicializarControles()
        Me.AdecuarControles()
        Me.InicializarLoad()

        ' Activated after AutoGenerateColumns is off, so the user column settings apply only to
        ' the designer columns.
        ClsColumnasUsuario.Activar(Me.dgvRecibos, Me.Name, True, True)

        ' First computation of the four balance labels, after AdecuarControles has hidden the
        ' columns that do not apply.
        Me.RefrescarSaldo()

        Me.MostrarOcultarPrueba()

        Me.tabGestion.ResumeLayout(False)
        Me.ResumeLayout(True)
    End Sub

    ''' <summary>
    ''' Reads configuration into visiblePrueba, titles the window with the cliente name and captures
    ''' the receipt grid's default cell colours.
    ''' </summary>
    Private Sub InicializarLoad()

        'cargar form con datos
        visiblePrueba = cfg_Configuracion.Param_USA_NO_CONCILIADO

        ' Configured name for the cliente role, used only in the window title.
        Dim nRC As String = cfg_Configuracion.Param_NOMBRE_CARACTER

        'da un nombre al form
        Me.Text = "Gestión del " & nRC & " : " & Cls.Cliente.AyNCliente

        'inicializo los grid para que no genren columnas por su cuenta
        Me.dgvRecibos.AutoGenerateColumns = False
        Me.dgvReciboLinea.AutoGenerateColumns = False
        Me.dgvPagosRecibo.AutoGenerateColumns = False

        ' The receipt grid's colours are captured here, after ClsEst.AplicarEstilo has run in
        ' Load.
        backColorCelda = Me.dgvRecibos.DefaultCellStyle.BackColor
        selBackColCelda = Me.dgvRecibos.DefaultCellStyle.SelectionBackColor
        foreColorCelda = Me.dgvRecibos.DefaultCellStyle.ForeColor
        selForeColCelda = Me.dgvRecibos.DefaultCellStyle.SelectionForeColor

    End Sub

    ''' <summary>
    ''' Runs after cargandoPantalla is False, so choosing the receipts page here does trigger its
    ''' first search through SelectedIndexChanged.
    ''' </summary>
    Private Sub SeleccionarPestania()
        ' Because of Option Compare Text, "venta" and "VENTA" both match; the plural keys are
        ' aliases of the same page.
        Select Case strPestañaActual
            Case "VENTA"
                tabGestion.SelectedTab = frmFac.Pestaña
                ' GetType Is GetType(factura) needs the exact type, so a subclass instance is not
                ' located; id 0 or below is taken as a record that was never saved.
                If objetoAUbicar IsNot Nothing AndAlso objetoAUbicar.GetType Is GetType(factura) AndAlso CType(objetoAUbicar, factura).id > 0 Then
                    frmFac.UbicarFactura(CType(objetoAUbicar, factura))
                End If
            Case "RECIBO", "RECIBOS"
                tabGestion.SelectedTab = tabRecibos
                If objetoAUbicar IsNot Nothing AndAlso objetoAUbicar.GetType Is GetType(recibo) AndAlso CType(objetoAUbicar, recibo).id > 0 Then
                    UbicarObjetoRecibo(CType(objetoAUbicar, recibo))
                End If
            Case "CUENTA"
                tabGestion.SelectedTab = frmCuenta.tbpCuenta
            Case "ORDENES DE ENTREGA"
                tabGestion.SelectedTab = frmOEntrega.Pestaña
            Case "REMITOS CLIENTE", "REMITOS"
                tabGestion.SelectedTab = frmRemitosCliente.Pestaña
                If objetoAUbicar IsNot Nothing AndAlso objetoAUbicar.GetType Is GetType(remito) AndAlso CType(objetoAUbicar, remito).id > 0 Then
                    frmRemitosCliente.UbicarRemito(CType(objetoAUbicar, remito))
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs once after the first paint; Load has already built every page, so only page selection
    ''' and work that needs a visible window happen here.
    ''' </summary>
    Private Sub FrmGestionCliente_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        MostrarOcultarPrueba()
        ' The pages inserted before Recibos leave Mono's selected index on the first of them while
        ' the Recibos page stays shown; selecting Recibos first makes the change below swap the pages.
        tabGestion.SelectedTab = tabRecibos
        ' Both switches happen while cargandoPantalla is still True, so passing through the
        ' receipts page does not start a search.
        If tabGestion.TabPages.Contains(frmFac.tbpFacturas) Then
            tabGestion.SelectedTab = frmFac.tbpFacturas
        End If
        ' From here on, selecting the receipts page loads its grid.
        cargandoPantalla = False
        SeleccionarPestania()
        ' The parameter is created with default "DATOSCOMPLE,RELACIONES" when missing, so by
        ' default the relations check runs on every opening.
        If parametro.GetValor("TABS_CLIENTE", "DATOSCOMPLE,RELACIONES", "Especifica que tabs va a mostrar,pueden ser: DATOSCOMPLE,RELACIONES,NUTRICIONALES,FIDELIZACION").Contains("RELACIONES") Then
            Dim clienteEntidad As New ClsCliente With {.Cliente = Cls.Cliente}
            clienteEntidad.VerificarRelaciones()
        End If
        ' Posted to the message queue so the sizing runs after Shown and the pending layout, using
        ' the final ClientSize of the maximized or normal window.
        BeginInvoke(New MethodInvoker(AddressOf AjustarAlTamanioDeVentana))
    End Sub

    ''' <summary>
    ''' Stretches tabGestion to the client area and pins tablaSaldos to the right. Example:
    ''' ClientSize 1200x800 with tabGestion at Left 10, Top 40 gives width 1200-10-5 = 1185 and
    ''' height 800-40-12 = 748; neither can drop below 100.
    ''' </summary>
    Private Sub AjustarAlTamanioDeVentana()
        Try
            ' A minimized window reports a tiny ClientSize, which would shrink the tab control to
            ' its 100-pixel floor.
            If Me.IsDisposed OrElse Me.WindowState = FormWindowState.Minimized Then Return

            Dim areaCliente As Size = Me.ClientSize

            ' Ajustar el TabControl al tamaño disponible
            tabGestion.SetBounds(
                tabGestion.Left,
                tabGestion.Top,
                Math.Max(100, areaCliente.Width - tabGestion.Left - MARGEN_DERECHO),
                Math.Max(100, areaCliente.Height - tabGestion.Top - MARGEN_INFERIOR)
            )

            ' Mantener tablaSaldos a la derecha
            tablaSaldos.Left = Math.Max(0, areaCliente.Width - tablaSaldos.Width - MARGEN_DERECHO)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes the mail menu item when no active template exists, sets the receipt date range
    ''' around today and fills the branch filter.
    ''' </summary>
    Private Sub InicializarControles()
        ' Removal rather than hiding is used, so cmsRecibos_Opening's loop never reaches this item
        ' later.
        If ClsEnumerados.Instancia.lstSalutacionPlantillaActiva.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "RECIBO") = False Then
            Me.cmsRecibos.Items.Remove(Me.btnEnviarPorMailRecibo)
        End If

        ' The range reaches two months back and one month ahead of ClsMain.FechaHoy, bounded by
        ' Cls.FirstDay and Cls.LastDay.
        Dim primerDia As DateTime = Cls.FirstDay(ClsMain.FechaHoy.AddMonths(-2))
        Dim ultimoDia As DateTime = Cls.LastDay(ClsMain.FechaHoy.AddMonths(1))

        'Pestaña Recibos
        Me.dtpDesdeRecibo.Value = primerDia
        Me.dtpHastaRecibo.Value = ultimoDia

        ' ValueMember and DisplayMember are set before DataSource so the list binds to id and
        ' nombre from the start; the session branch is then preselected.
        With Me.cbxSucursal
            .ValueMember = "id"
            .DisplayMember = "nombre"
            .DataSource = ClsEnumerados.Instancia.lst_SucursalesSesionTodas(False, True, False)
            .SelectedValue = ClsVariablesSesion.Instancia.Sucursal.id
        End With

        ' Resizes the combo for its longest entry once the items are bound.
        modFunciones.FuncUtiles.cbxAjustaAncho(Me.cbxSucursal)
    End Sub

    ''' <summary>
    ''' Collapses the balance columns whose feature is not in use and shares out the width among the
    ''' rest. Example: with advances and delivery notes off, c = 2, columns 0 and 1 get Round(100/2)
    ''' = 50, and a 400-pixel table becomes 400/4*2 = 200 wide.
    ''' </summary>
    Private Sub AdecuarControles()
        ' Starts at 4, the number of columns in tablaSaldos, and counts down once for each feature
        ' that is switched off.
        Dim c As Integer = 4
        ' Current account column: kept only if some payment method of type "CTA CTE" lists CLIENTE
        ' as applicable; the comparison trims and upper-cases the type.
        If ClsEnumerados.Instancia.Formas_Pago.Exists(Function(x) x.tipo.ToUpper.Trim = "CTA CTE" AndAlso x.aplicable.ToUpper.Contains("CLIENTE")) = False Then
            c -= 1
            CType(Me.tablaSaldos.ColumnStyles(0), ColumnStyle).Width = 0
        End If
        If ClsEnumerados.Instancia.lstServicio.Exists(Function(x) x.vEsTipo("SENIA") AndAlso x.vAplicableA("CLIENTE")) = False Then
            c -= 1
            CType(Me.tablaSaldos.ColumnStyles(1), ColumnStyle).Width = 0
        End If
        If ClsEnumerados.Instancia.Formas_Pago.Exists(Function(x) x.tipo.ToUpper.Trim = "ANTICIPO" AndAlso x.aplicable.ToUpper.Contains("CLIENTE")) = False Then
            c -= 1
            CType(Me.tablaSaldos.ColumnStyles(2), ColumnStyle).Width = 0
        End If
        If cfg_Configuracion.Param_USA_REMITO_CLIENTE_DIRECTO = False Then
            c -= 1
            CType(Me.tablaSaldos.ColumnStyles(3), ColumnStyle).Width = 0
        End If

        ' When c is 0 every column stays at 0 and the table width becomes 0.
        Dim anchoCadaUno As Integer = 0
        If c > 0 Then
            anchoCadaUno = CInt(Math.Round(100 / c))
        End If

        ' Zeroed columns fail the > 0 test and keep width 0, so only the columns still in use
        ' receive the shared width.
        If CType(Me.tablaSaldos.ColumnStyles(0), ColumnStyle).Width > 0 Then
            CType(Me.tablaSaldos.ColumnStyles(0), ColumnStyle).Width = anchoCadaUno
        End If
        If CType(Me.tablaSaldos.ColumnStyles(1), ColumnStyle).Width > 0 Then
            CType(Me.tablaSaldos.ColumnStyles(1), ColumnStyle).Width = anchoCadaUno
        End If
        If CType(Me.tablaSaldos.ColumnStyles(2), ColumnStyle).Width > 0 Then
            CType(Me.tablaSaldos.ColumnStyles(2), ColumnStyle).Width = anchoCadaUno
        End If
        If CType(Me.tablaSaldos.ColumnStyles(3), ColumnStyle).Width > 0 Then
            CType(Me.tablaSaldos.ColumnStyles(3), ColumnStyle).Width = anchoCadaUno
        End If
        ' Scales the designer width by the share of visible columns, then moves the table so its
        ' right edge sits inside the parent minus the right margin.
        Me.tablaSaldos.Width = CInt(Me.tablaSaldos.Width / 4 * c)
        Me.tablaSaldos.Left = Me.tablaSaldos.Parent.Width - Me.tablaSaldos.Width - Me.tablaSaldos.Margin.Right

    End Sub

    ''' <summary>
    ''' Builds each embedded form for the current cliente and adds its page only when the user has
    ''' permission for that form; the fields are replaced even when the page is not added.
    ''' </summary>
    Private Sub AgregarPestanias()
        Dim intBusquedaFechas As Integer
        ' Value in weeks, stored per branch; 2 gives a first search from 14 days before to 14 days
        ' after ClsMain.FechaHoy. A value CInt cannot convert raises an exception and stops Load.
        intBusquedaFechas = CInt(parametro.GetValor("BUSQUEDA_INICIAL_DESDE_HASTA_FACTURAS_VENTA", "1", "Valor en semanas para el rango de fecha de busqueda inicial desde-hasta de la pestaña Facturas Venta", ClsVariablesSesion.Instancia.Sucursal.id))
        Me.frmFac = New FrmAdmFacturasVta(Cls.Cliente)
        If ClsPermisos.getPermisoForm(Me.frmFac) Then
            Me.frmFac.Iniciar(ClsMain.FechaHoy.AddDays(-7 * intBusquedaFechas), ClsMain.FechaHoy.AddDays(7 * intBusquedaFechas))
            ' Inserted at index 0, so the invoices page comes before the designer pages; the later
            ' pages are appended after them.
            Me.tabGestion.TabPages.Insert(0, frmFac.Pestaña)
        End If

        intBusquedaFechas = CInt(parametro.GetValor("BUSQUEDA_INICIAL_DESDE_HASTA_PRESUPUESTOS", "1", "Valor en semanas para el rango de fecha de busqueda inicial desde-hasta de la pestaña Presupuestos", ClsVariablesSesion.Instancia.Sucursal.id))
        Me.frmPres = New FrmAdmPresupuestos(Cls.Cliente)
        If ClsPermisos.getPermisoForm(Me.frmPres) Then
            Me.frmPres.Iniciar(ClsMain.FechaHoy.AddDays(-7 * intBusquedaFechas), ClsMain.FechaHoy.AddDays(7 * intBusquedaFechas))
            Me.tabGestion.TabPages.Add(frmPres.Pestaña)
        End If

        Me.frmPresV = New modLogistica.FrmAdmPresupuestosVehiculos(Cls.Cliente)
        If ClsPermisos.getPermisoForm(Me.frmPresV) Then
            Me.frmPresV.Iniciar()
            Me.tabGestion.TabPages.Add(frmPresV.Pestaña)
        End If

        intBusquedaFechas = CInt(parametro.GetValor("BUSQUEDA_INICIAL_DESDE_HASTA_PEDIDOS", "1", "Valor en semanas para el rango de fecha de busqueda inicial desde-hasta de la pestaña Pedidos", ClsVariablesSesion.Instancia.Sucursal.id))
        Me.frmAdmPed = New FrmAdmPedidos(Cls.Cliente)
        If ClsPermisos.getPermisoForm(Me.frmAdmPed) Then
            Me.frmAdmPed.Iniciar(ClsMain.FechaHoy.AddDays(-7 * intBusquedaFechas), ClsMain.FechaHoy.AddDays(7 * intBusquedaFechas))
            Me.tabGestion.TabPages.Add(frmAdmPed.Pestaña)
        End If

        Me.frmOT = New modLogistica.FrmAdmOrdenesTrabajo(Cls.Cliente, False)
        If ClsPermisos.getPermisoForm(Me.frmOT) Then
            Me.frmOT.Iniciar()
            Me.tabGestion.TabPages.Add(frmOT.Pestaña)
        End If

        Me.frmOTP = New modServicios.FrmAdmOrdenesProducto(Cls.Cliente, False)
        If ClsPermisos.getPermisoForm(Me.frmOTP) Then
            Me.frmOTP.Iniciar()
            ' Inserted just before the receipts page instead of at the end, so it always sits next
            ' to it.
            Me.tabGestion.TabPages.Insert(tabGestion.TabPages.IndexOf(tabRecibos), frmOTP.Pestaña)
        End If

        ' Delivery orders and client delivery notes are built together and only when this system
        ' parameter is exactly "1".
        If "1" = parametro.GetValor("USA ORDEN ENTREGA", "0", "1=Si el sistema utiliza Ordenes de Entrega. 0=No utiliza.", ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Sistema, "SISTEMA") Then
            Me.frmOEntrega = New modStock.FrmAdmOrdenesEntega(ClsVariablesSesion.Instancia, Me.Cls.Cliente)
            If ClsPermisos.getPermisoForm(Me.frmOEntrega) Then
                Me.frmOEntrega.Iniciar()
                Me.tabGestion.TabPages.Add(Me.frmOEntrega.Pestaña)
            End If
            Me.frmRemitosCliente = New modStock.FrmAdmRemitosCliente(ClsVariablesSesion.Instancia, Me.Cls.Cliente)
            If ClsPermisos.getPermisoForm(Me.frmRemitosCliente) Then
                Me.frmRemitosCliente.Iniciar()
                Me.tabGestion.TabPages.Add(Me.frmRemitosCliente.Pestaña)
            End If
        End If

        Me.frmContrato = New FrmContrato(Cls.Cliente)
        If ClsPermisos.getPermisoForm(Me.frmContrato) Then
            Me.frmContrato.Iniciar()
            Me.tabGestion.TabPages.Add(Me.frmContrato.Pestaña)
        End If

        Me.frmOrdenesBeneficio = New FrmOrdenesBeneficio(Cls.Cliente)
        If ClsPermisos.getPermisoForm(Me.frmOrdenesBeneficio) Then
            Me.frmOrdenesBeneficio.Iniciar()
            Me.tabGestion.TabPages.Add(Me.frmOrdenesBeneficio.tpOrdenesBeneficio)
        End If

        Me.frmCuenta = New FrmAdmCuenta(ClsVariablesSesion.Instancia, Me.Cls.Cliente)
        If ClsPermisos.getPermisoForm(Me.frmCuenta) Then
            Me.frmCuenta.Iniciar()
            Me.tabGestion.TabPages.Add(Me.frmCuenta.Pestaña)
        End If
        Me.frmAdmComunicacion = New modComunicacion.FrmAdmComunicacion(ClsVariablesSesion.Instancia, Me.Cls.Cliente)
        If ClsPermisos.getPermisoForm(frmAdmComunicacion) Then
            Me.frmAdmComunicacion.Iniciar()
            Me.tabGestion.TabPages.Add(frmAdmComunicacion.Pestaña)
        End If
        ' Called with a Nothing EventArgs so the embedded forms set up for the page selected at
        ' this point; cargandoPantalla is still True, so receipts are not loaded.
        tabGestion_SelectedIndexChanged(tabGestion, Nothing)

    End Sub
#End Region

#Region "Pestaña Facturas Venta"

    Private Sub frmFac_RefreshNeeded() Handles frmFac.RefreshNeeded
        RefrescarSaldo()
    End Sub
#End Region

#Region "Pestaña Ordenes de Entrega"

    Private Sub frmOEntrega_RefreshNeeded() Handles frmOEntrega.RefreshNeeded
        RefrescarSaldo()
    End Sub

#End Region

#Region "Pestaña Presupuestos"

    Private Sub frmPres_RefreshNeeded() Handles frmPres.RefreshNeeded
        RefrescarSaldo()
    End Sub

#End Region

#Region "Pestaña Ordenes de Beneficio"

    Private Sub frmOrdenesBeneficio_RefreshNeeded() Handles frmOrdenesBeneficio.RefreshNeeded
        RefrescarSaldo()
    End Sub

#End Region

#Region "Pestaña de Saldos"
    ''' <summary>
    ''' Recomputes the four balance labels and their red/green colour. Called from Load, from child
    ''' RefreshNeeded events and after receipt actions that change amounts.
    ''' </summary>
    Private Sub RefrescarSaldo()
        ' The third argument is the only difference between the two calls; together they give the
        ' two parts of the account balance that the labels show together or split.
        Dim saldoCtaCte As Decimal = Cls.Cliente.Saldo(Date.MaxValue, True, Nothing, Date.MinValue)
        Dim saldoRestoCtaCte As Decimal = Cls.Cliente.Saldo(Date.MaxValue, False, Nothing, Date.MinValue)

        ' One ClsAnticipos object is loaded twice; each sum is taken straight after its load
        ' because the second load replaces lst_FacturaLinea.
        Dim anticipos = New ClsAnticipos(ClsVariablesSesion.Instancia) With {.Cliente = Cls.Cliente}
        anticipos.CargarAnticipos(True, Nothing)
        Dim anticipoSolo As Decimal = anticipos.lst_FacturaLinea.Sum(Function(x) x.precio)
        anticipos.CargarAnticipos(False, Nothing)
        Dim restoAnticipos As Decimal = anticipos.lst_FacturaLinea.Sum(Function(x) x.precio)

        ' Credits in the cliente's favour, split on the same Boolean as the balances above; each
        ' part sums importe.
        Dim credFavorCtaCte As Decimal = ClsVentaContable.getSaldosAFavorCliente(ClsVariablesSesion.Instancia, Cls.Cliente, True).Sum(Function(x) x.importe)
        Dim credFavorRestoCtaCte As Decimal = ClsVentaContable.getSaldosAFavorCliente(ClsVariablesSesion.Instancia, Cls.Cliente, False).Sum(Function(x) x.importe)

        Dim saldoRemito As Decimal
        saldoRemito = 0.00D

        Dim listRemitosCliente As New List(Of remito)
        ' The delivery-note balance stays 0 unless direct client delivery notes are enabled.
        If cfg_Configuracion.Param_USA_REMITO_CLIENTE_DIRECTO Then
            Dim stkCliente As New modStock.ClsRemitoStkCliente
            stkCliente.CargarRemitosCliente(Nothing, Nothing, Cls.Cliente.entidad_id, ClsVariablesSesion.Instancia.Sucursal.id, True, False, False)
            ' Keeps only delivery notes that still have lines to invoice; an empty list leaves
            ' saldoRemito at 0.
            listRemitosCliente = stkCliente.lstRemito.FindAll(Function(x) x.vTieneLineasSinFacturar)

            'asigno el valor del parámetro a una variable para verificar que tipo de precio se va a usar
            Dim strTipo As String = cfg_Configuracion.Param_TIPO_PRECIO_EN_REMITO
            ' Defaults to False, so a non-numeric or unlisted value of the price parameter uses
            ' current product prices.
            Dim UsarSinIva As Boolean

            If IsNumeric(strTipo) Then
                'verifico el parámetro para ver si va a estar discriminado IVA, sin IVA o los precios actuales de productos
                Select Case strTipo
                    Case "0"
                        UsarSinIva = False
                    Case "1"
                        UsarSinIva = True
                    Case "2"
                        UsarSinIva = True
                    Case "3"
                        UsarSinIva = False
                End Select
            End If

            ' A remito is included when vTieneLineasSinFacturar is true, and then only its lines
            ' still to invoice (not voided, with no invoice line) are summed.
            saldoRemito = listRemitosCliente.Sum(
                Function(x)
                    Return x.vLineasSinFacturar.Sum(
                        Function(l)
                            ' Example: a line with precio 100, cantidad 3 and product vPrecioVta
                            ' 120 adds 300 when the parameter is "1" or "2", and 360 for "0", "3"
                            ' or anything else.
                            If UsarSinIva Then
                                Return l.precio * l.cantidad
                            Else
                                Return l.Producto.vPrecioVta * l.cantidad
                            End If
                        End Function)
                End Function)
        End If

        ' In multicolour mode the account label shows both parts added together with no bracket;
        ' the advance and credit labels are built the same way in both modes.
        If cfg_Configuracion.Param_USA_RECIBO_MULTICOLOR = True Then
            Me.lblCtaCteValor.Text = String.Format("{0:c}", Math.Round(saldoCtaCte + saldoRestoCtaCte, 2))
            ' The bracketed second amount appears only while visiblePrueba is True; otherwise the
            ' line after vbNewLine is empty.
            Me.lblSeniaValor.Text = String.Format("{0:c}", Math.Round(anticipoSolo, 2)) & vbNewLine & If(visiblePrueba, " (" & String.Format("{0:c}", Math.Round(restoAnticipos, 2)) & ")", "")
            Me.lblCredFavorValor.Text = String.Format("{0:c}", Math.Round(credFavorCtaCte, 2)) & vbNewLine & If(visiblePrueba, " (" & String.Format("{0:c}", Math.Round(credFavorRestoCtaCte, 2)) & ")", "")

        Else
            Me.lblCtaCteValor.Text = String.Format("{0:c}", Math.Round(saldoCtaCte, 2)) & vbNewLine & If(visiblePrueba, " (" & String.Format("{0:c}", Math.Round(saldoRestoCtaCte, 2)) & ")", "")
            Me.lblSeniaValor.Text = String.Format("{0:c}", Math.Round(anticipoSolo, 2)) & vbNewLine & If(visiblePrueba, " (" & String.Format("{0:c}", Math.Round(restoAnticipos, 2)) & ")", "")
            Me.lblCredFavorValor.Text = String.Format("{0:c}", Math.Round(credFavorCtaCte, 2)) & vbNewLine & If(visiblePrueba, " (" & String.Format("{0:c}", Math.Round(credFavorRestoCtaCte, 2)) & ")", "")
        End If
        ' Always a single amount, since delivery notes have no second part.
        Me.lblRemitoValor.Text = String.Format("{0:c}", Math.Round(saldoRemito, 2))


        ' Each colour reflects the sum of both parts, even when the second part is hidden.
        ' Example: 0 on the visible part and 50 in brackets still shows red.
        If saldoCtaCte + saldoRestoCtaCte <> 0 Then
            modEstilos.ClsEstilo.AplicarPropiedad(Me.lblCtaCteValor, "ForeColor", "SEMAFORO_ROJO")
        Else
            modEstilos.ClsEstilo.AplicarPropiedad(Me.lblCtaCteValor, "ForeColor", "SEMAFORO_VERDE")
        End If

        If anticipoSolo + restoAnticipos <> 0 Then
            modEstilos.ClsEstilo.AplicarPropiedad(Me.lblSeniaValor, "ForeColor", "SEMAFORO_ROJO")
        Else
            modEstilos.ClsEstilo.AplicarPropiedad(Me.lblSeniaValor, "ForeColor", "SEMAFORO_VERDE")
        End If

        If credFavorCtaCte + credFavorRestoCtaCte <> 0 Then
            modEstilos.ClsEstilo.AplicarPropiedad(Me.lblCredFavorValor, "ForeColor", "SEMAFORO_ROJO")
        Else
            modEstilos.ClsEstilo.AplicarPropiedad(Me.lblCredFavorValor, "ForeColor", "SEMAFORO_VERDE")
        End If

        If saldoRemito <> 0 Then
            modEstilos.ClsEstilo.AplicarPropiedad(Me.lblRemitoValor, "ForeColor", "SEMAFORO_ROJO")
        Else
            modEstilos.ClsEstilo.AplicarPropiedad(Me.lblRemitoValor, "ForeColor", "SEMAFORO_VERDE")
        End If
    End Sub

#End Region

#Region "Codigo de Pestañas"
    Private Sub FrmGestionCliente_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        tabGestion_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards the page change to the invoice, delivery order and delivery note forms whose pages
    ''' are present, then handles the receipts and quotes pages. Also called directly, with Nothing
    ''' arguments, from AgregarPestanias and from Enter.
    ''' </summary>
    Private Sub tabGestion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabGestion.SelectedIndexChanged
        ' SelectedTab is Nothing while the tab control has no pages.
        If tabGestion.SelectedTab IsNot Nothing Then
            ' These forwards run for every page change, not only when their own page is selected;
            ' the pages were added only with permission, hence the Contains checks.
            If tabGestion.TabPages.Contains(frmFac.Pestaña) Then
                frmFac.tbcPestanias_SelectedIndexChanged(sender, e)
            End If
            If tabGestion.TabPages.Contains(frmOEntrega.Pestaña) Then
                frmOEntrega.tbcPestanias_SelectedIndexChanged(sender, e)
            End If

            If tabGestion.TabPages.Contains(frmRemitosCliente.Pestaña) Then
                frmRemitosCliente.tbcRemitos_SelectedIndexChanged(sender, e)
            End If

            ' Compared by Name, so each page must keep a unique name.
            Select Case tabGestion.SelectedTab.Name
                Case Me.tabRecibos.Name
                    ' The first visit after Shown runs the search; later visits keep the grid as
                    ' it is.
                    If Not cargandoPantalla AndAlso Not recibosCargados Then
                        btnBuscarRecibo_Click(Nothing, Nothing)
                    End If
                ' The quotes page loads its list when its page is selected. It gets the change
                ' only then: its handler, run for another page, would drop the hot keys that the
                ' Facturas page has just set.
                Case frmPres.Pestaña.Name
                    frmPres.tbcPestanias_SelectedIndexChanged(sender, e)
            End Select

        End If
    End Sub
    Private Sub FrmGestionCliente_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        Else
            Select Case Me.tabGestion.SelectedTab.Name
                Case Me.tabRecibos.Name
                Case Me.frmCuenta.tbpCuenta.Name

            End Select
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Opens the cliente editor as a dialog; on OK the edited cliente is taken from the dialog's
    ''' Tag.
    ''' </summary>
    Private Sub btnModificarCliente_Click(sender As Object, e As EventArgs) Handles btnModificarCliente.Click

        Dim frmAdmCliente As New Form
        ' The New Form on the line above is replaced here by the result of ClsPermisos.loadForm.
        frmAdmCliente = ClsPermisos.loadForm(New FrmAsociado(Cls.Cliente), True)
        If frmAdmCliente.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Cls.Cliente = Nothing
            ' Only Cls.Cliente is replaced; the window title and the balances are not rebuilt
            ' here.
            Cls.Cliente = CType(frmAdmCliente.Tag, cliente)
            Cls.Cliente.Refresh()
            Cls.Cliente.lstEntidadCaracteristica = Nothing
        End If

    End Sub

#Region "CODIGO PESTAÑA RECIBOS"

    ''' <summary>
    ''' Narrows the search to the receipt's own date, sets the branch filter to 0, searches, then
    ''' makes the matching row the only selected and current row.
    ''' </summary>
    Private Sub UbicarObjetoRecibo(ByVal unRecibo As recibo)
        dtpDesdeRecibo.Value = unRecibo.fechahora
        dtpHastaRecibo.Value = unRecibo.fechahora
        ' btnBuscarRecibo_Click passes 0 also when nothing is selected, so the search runs with
        ' the same branch value in both cases.
        cbxSucursal.SelectedValue = 0
        btnBuscarRecibo_Click(Nothing, Nothing)
        ' Clears the default selection of the first row so that only the receipt found stays
        ' selected.
        For Each r As DataGridViewRow In dgvRecibos.SelectedRows
            r.Selected = False
        Next
        ' Setting CurrentCell raises SelectionChanged, which makes the located receipt the current
        ' ClsRec.Recibo and binds its lines and payments; if no id matches, the first row stays
        ' current but unselected.
        For Each r As DataGridViewRow In dgvRecibos.Rows
            If CType(r.DataBoundItem, recibo).id = unRecibo.id Then
                dgvRecibos.CurrentCell = r.Cells(colImg.Index)
                r.Selected = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the search with the dates and branch on screen and rebinds the grid in a new list, most
    ''' recent first.
    ''' </summary>
    Private Sub btnBuscarRecibo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBuscarRecibo.Click
        ClsRec.BuscarRecibos(dtpDesdeRecibo.Value, dtpHastaRecibo.Value, If(cbxSucursal.SelectedValue Is Nothing, 0, CInt(cbxSucursal.SelectedValue)))
        ' The new DataSource rebuilds the rows, which raises DataBindingComplete and redraws fonts
        ' and status icons.
        dgvRecibos.DataSource = New SortList(Of recibo)(ClsRec.lstRecibos.OrderByDescending(Function(x) x.fechahora).ToList)
        recibosCargados = True
        ' Called by hand so ClsRec.Recibo and the detail grids follow the new data even when
        ' rebinding raises no selection event.
        dgvRecibos_SelectionChanged(Nothing, Nothing)
    End Sub
    Private Sub dtpRecibo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dtpDesdeRecibo.KeyPress, dtpHastaRecibo.KeyPress
        ' ChrW(13) is the Enter key, so pressing Enter in either date picker runs the search.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(13) Then
            btnBuscarRecibo_Click(Nothing, Nothing)
        End If
    End Sub

    'Abre el Form de Cobranzas
    Private Sub btnNuevoRecibo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNuevoRecibo.Click, btnRecibo_PruebaV.Click
        ' Two buttons share this handler; the second constructor argument is True only for
        ' btnNuevoRecibo.
        Dim f As Form = ClsPermisos.loadForm(New modTesoreria.FrmCobranzas(Me.Cls.Cliente, (sender Is btnNuevoRecibo), ClsVariablesSesion.Instancia, Nothing, cfg_Configuracion.Param_AGRUPAR_X_CUENTAS_COBRANZAS, True, False), False)
        ' A form that is an MDI child cannot be shown with ShowDialog, so the parent set by
        ' loadForm is removed first.
        f.MdiParent = Nothing
        If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
            btnBuscarRecibo_Click(Nothing, Nothing)
            RefrescarSaldo()
        End If
    End Sub

    ''' <summary>
    ''' Voids the current receipt inside a transaction after authorization and confirmation. The
    ''' receipt list and balances are refreshed only after the commit.
    ''' </summary>
    Private Sub btnAnularRecibo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnularRecibo.Click
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ANULAR_RECIBO", True, "", "Creado dinamicamente, agregar descripcion") Then
            ' Exactly one selected row is required, since the void acts on the single
            ' ClsRec.Recibo that SelectionChanged set.
            If Me.dgvRecibos.SelectedRows.Count = 1 Then
                If MessageBox.Show("Esta seguro que desea anular el recibo nro: " & ClsRec.Recibo.nro_recibo & " por un importe total de " & String.Format("{0:C2}", ClsRec.Recibo.v_total), "Anular Recibo", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then
                    Dim blnOk As Boolean = False
                    ' IniciarTrn must come before gettrn, and each path ends the transaction
                    ' exactly once: Commit on success, Rollback on any exception.
                    Me.ClsRec.IniciarTrn()
                    Try
                        ClsRec.AnularReciboControles()
                        Me.ClsRec.gettrn.Commit()
                        blnOk = True
                    Catch ex As Exception
                        Me.ClsRec.gettrn.Rollback()
                        MessageBox.Show(ex.Message)
                    End Try
                    ' The refresh stays outside the Try, so an error while refreshing cannot lead
                    ' to a Rollback on a transaction already committed.
                    If blnOk Then
                        MessageBox.Show("Recibo anulado con exito", "Recibo Anulado", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        btnBuscarRecibo_Click(Nothing, Nothing)
                        RefrescarSaldo()
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Enables menu items from the state of the current receipt each time the menu opens.
    ''' </summary>
    Private Sub cmsRecibos_Opening(sender As Object, e As CancelEventArgs) Handles cmsRecibos.Opening

        ' Everything starts disabled, so a grid with no current row, or a voided receipt, leaves
        ' only what the branches below enable.
        For Each menu As ToolStripItem In Me.cmsRecibos.Items
            menu.Enabled = False
        Next

        ' Reprint and mail are enabled for any current receipt, including a voided one.
        If Me.dgvRecibos.CurrentRow IsNot Nothing Then
            ReImprimirReciboToolStripMenuItem.Enabled = True
            btnEnviarPorMailRecibo.Enabled = True
            With ClsRec.Recibo
                .Refresh()
                ' Refresh runs just before anulado is read, so the edit items depend on the
                ' receipt's state at the time the menu opens.
                If .anulado = 0 Then
                    ' Voiding is offered only for receipts from the session branch.
                    btnAnularRecibo.Enabled = dgvRecibos.RowCount <> 0 AndAlso ClsRec.Recibo.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id

                    btnModificarNroRecibo.Enabled = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR NRO RECIBO", False, "", "Creado dinamicamente, agregar descripcion")
                    btnModificarCobradorRecibo.Enabled = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR COBRADOR RECIBO", False, "", "Creado dinamicamente, agregar descripcion")
                    btnModificarFechaRecibo.Enabled = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR FECHA RECIBO", False, "", "Creado dinamicamente, agregar descripcion")
                    btnModificar.Enabled = btnModificarNroRecibo.Enabled OrElse btnModificarCobradorRecibo.Enabled OrElse btnModificarFechaRecibo.Enabled

                    btnEliminarRecibo.Enabled = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ELIMINAR RECIBO", False, "", "Creado dinamicamente, agregar descripcion") AndAlso ClsRec.Recibo.anulado = 0
                    If Not ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ELIMINAR RECIBO", False, "", "Creado dinamicamente, agregar descripcion") Then
                        btnEliminarRecibo.ToolTipText = "El usuario: " & ClsVariablesSesion.Instancia.Usuario.nombre & " No tiene la autorización: ELIMINAR RECIBO"
                    Else
                        btnEliminarRecibo.ToolTipText = ""
                    End If

                    ' Uses And, not AndAlso, so PuedeConciliarRecibo is called even when the
                    ' authorization check fails.
                    btnConciliarRecibo.Enabled = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "CONCILIAR RECIBO PRUEBA", False, "", "Creado dinamicamente, agregar descripcion") And ClsRec.PuedeConciliarRecibo() And ClsVariablesSesion.Instancia.Sucursal.id = .sucursal_id
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Sets ClsRec.Recibo to the current row's receipt, or to a new empty recibo when the grid has
    ''' none; line and payment grids are bound only when exactly one row is selected.
    ''' </summary>
    Private Sub dgvRecibos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvRecibos.SelectionChanged
        If Me.dgvRecibos.RowCount > 0 AndAlso Me.dgvRecibos.CurrentRow IsNot Nothing Then
            ClsRec.Recibo = CType(Me.dgvRecibos.CurrentRow.DataBoundItem, recibo)
        Else
            ClsRec.Recibo = New recibo
        End If

        ' With several rows selected, the details are cleared instead of showing just the current
        ' row's.
        If dgvRecibos.SelectedRows.Count = 1 Then
            Me.dgvReciboLinea.DataSource = ClsRec.Recibo.lst_ReciboLinea
            Me.dgvPagosRecibo.DataSource = ClsRec.Recibo.lst_Pago
            Me.gbxReciboLn.Text = "Items del Recibo Nro: " & ClsRec.Recibo.nro_recibo
            Me.gbxReciboPagos.Text = "Pagos del Recibo Nro: " & ClsRec.Recibo.nro_recibo
        Else
            gbxReciboLn.Text = "Items del Recibo Nro: "
            gbxReciboPagos.Text = "Pagos del Recibo Nro: "
            Me.dgvReciboLinea.DataSource = Nothing
            Me.dgvPagosRecibo.DataSource = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Shared by reprint and send by mail; envioMail is True only when the mail item raised the
    ''' click.
    ''' </summary>
    Private Sub ReImprimirReciboToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ReImprimirReciboToolStripMenuItem.Click, btnEnviarPorMailRecibo.Click
        Dim envioMail As Boolean = If(sender Is btnEnviarPorMailRecibo, True, False)

        ' envioMail and its negation are passed in separate positions, so the printed and mailed
        ' paths differ only in those two flags.
        ClsRec.ImprimirRecibo(envioMail, True, Not envioMail, True, False, True, True)

        ' Rebinding rebuilds the colImg icons and tooltips, which come from the receipt's
        ' characteristics.
        btnBuscarRecibo_Click(Nothing, Nothing)

    End Sub

    Private Sub btnModificarNroRecibo_Click(sender As Object, e As EventArgs) Handles btnModificarNroRecibo.Click
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR NRO RECIBO", True, "", "Creado dinamicamente, agregar descripcion") Then
            If ClsRec.ModificarNroRecibo() Then
                btnBuscarRecibo_Click(Nothing, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The FrmAutorizar dialog is shown only when the stored authorization fails, because OrElse
    ''' stops at the first True; Using disposes it either way.
    ''' </summary>
    Private Sub btnModificarCobradorRecibo_Click(sender As Object, e As EventArgs) Handles btnModificarCobradorRecibo.Click
        Using frmAut As New modPermisos.FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR COBRADOR RECIBO", "")
        If usuario_autorizado.EstaAutorizado("MODIFICAR COBRADOR RECIBO", "Permite modificar el cobrador de un Recibo registrado previamente", 0) OrElse frmAut.ShowDialog = Windows.Forms.DialogResult.OK Then

            ' The user list opens with the receipt's current cobrador preselected, passed as a
            ' String id.
            Dim frm As Form = ClsPermisos.loadForm(New FrmIngresar("Indique el cobrador del Recibo:", "Cobrador", ClsEnumerados.Instancia.lst_UsuariosSucursalActivos, "id", "AyN", CStr(ClsRec.Recibo.usuario_id)), True)
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                With ClsRec.Recibo
                    ' The usuario and usuario_id are both set, so the object and its key agree
                    ' before saving.
                    .Usuario = DirectCast(frm.Tag, usuario)
                    .usuario_id = .Usuario.id
                End With

                Dim blnResultado As Boolean = False
                ClsRec.IniciarTrn()
                Try
                    ' Persists only the receipt header, because only the cobrador changed.
                    ClsRec.PersistirEncabezadoRecibo()
                    ClsRec.gettrn.Commit()
                    blnResultado = True
                Catch ex As Exception
                    ClsRec.gettrn.Rollback()
                    MessageBox.Show("Ha ocurrido un error. " & Microsoft.VisualBasic.vbCrLf & ex.Message)
                End Try

                If blnResultado Then
                    MessageBox.Show("Los datos se han guardado correctamente", "Éxito")
                    btnBuscarRecibo_Click(Nothing, Nothing)
                End If
            End If
            frm.Dispose()
        End If
        End Using
    End Sub


    Private Sub btnModificarFechaRecibo_Click(sender As Object, e As EventArgs) Handles btnModificarFechaRecibo.Click
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR FECHA RECIBO", True, "", "Creado dinamicamente, agregar descripcion") Then
            If ClsRec.ModificarFechaRecibo() Then
                btnBuscarRecibo_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ties the receipt service to the window's cliente; it must run before any receipt search.
    ''' </summary>
    Private Sub InicializarRecibos()
        Me.dgvRecibos.AutoGenerateColumns = False
        Me.dgvReciboLinea.AutoGenerateColumns = False
        ClsRec.Cliente = Cls.Cliente

    End Sub

    ''' <summary>
    ''' Deletes the receipt under the current row inside a transaction; the list and balances are
    ''' refreshed only after the commit.
    ''' </summary>
    Private Sub btnEliminarRecibo_Click(sender As Object, e As EventArgs) Handles btnEliminarRecibo.Click

        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ELIMINAR RECIBO", False, "", "Creado dinamicamente, agregar descripcion") Then

            If MessageBox.Show("¿Está seguro de que desea eliminar el recibo?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then

                ' Re-read from CurrentRow so the deletion acts on the focused row even if
                ' ClsRec.Recibo was set some other way.
                ClsRec.Recibo = CType(Me.dgvRecibos.CurrentRow.DataBoundItem, recibo)

                Dim blnOk As Boolean = False
                ClsRec.IniciarTrn()
                Try
                    ClsRec.EliminarRecibo()
                    ClsRec.gettrn.Commit()
                    blnOk = True
                Catch ex As Exception
                    ClsRec.gettrn.Rollback()
                    MessageBox.Show(ex.Message)
                End Try

                If blnOk Then
                    MessageBox.Show("Se ha eliminado el recibo.", "Exito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    btnBuscarRecibo_Click(Nothing, Nothing)
                    RefrescarSaldo()
                End If
            End If

        Else
            MessageBox.Show("Ud. No esta autorizado para la operacion que desea realizar", "Cancelado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    ''' <summary>
    ''' The reconcile dialog receives the row's recibo directly, not ClsRec.Recibo.
    ''' </summary>
    Private Sub btnConciliarRecibo_Click(sender As Object, e As EventArgs) Handles btnConciliarRecibo.Click
        If Me.dgvRecibos.SelectedRows.Count = 1 Then
            ' Using disposes the dialog whatever its result; list and balances are refreshed only
            ' on OK.
            Using frm As New modTesoreria.FrmConciliarReciboPrueba(ClsVariablesSesion.Instancia, CType(Me.dgvRecibos.CurrentRow.DataBoundItem, recibo))
                If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                    btnBuscarRecibo_Click(Nothing, Nothing)
                    RefrescarSaldo()
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The test key toggles visiblePrueba; the visibility pass and the balance recomputation both
    ''' read the new value.
    ''' </summary>
    Private Sub FrmGestionCliente_KeyDown_1(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If modEstilos.ClsEstilo.PresionoPrueba(e) Then
            visiblePrueba = Not visiblePrueba
            MostrarOcultarPrueba()
            ' Needed because the bracketed amounts in the balance labels depend on visiblePrueba.
            RefrescarSaldo()
        End If

    End Sub

    ''' <summary>
    ''' Applies visiblePrueba to every control and menu item whose name contains "_pruebav", then
    ''' sets btnRecibo_PruebaV from the multicolour setting.
    ''' </summary>
    Private Sub MostrarOcultarPrueba()
        VisibleHijos(Me)
        ' This comes after the walk, so for btnRecibo_PruebaV the multicolour setting wins over
        ' the value VisibleHijos gave it.
        If cfg_Configuracion.Param_USA_RECIBO_MULTICOLOR Then
            btnRecibo_PruebaV.Visible = False
        Else
            btnRecibo_PruebaV.Visible = True
        End If
    End Sub


    Private Sub VisibleControl(ByVal c)

        If c.Name.ToLower.Contains("_pruebav") Then
            c.Visible = visiblePrueba
        End If

    End Sub

    ''' <summary>
    ''' F12 opens the accounting entry report for the current receipt; the report needs both the
    ''' authorization and a current row.
    ''' </summary>
    Private Sub dgvGrillas_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvRecibos.KeyDown
        Select Case e.KeyCode
            Case Keys.F12
                Dim par As String = "REPORTE ASIENTO CONTABLE"
                ' The authorization is checked before the row, so F12 on an empty grid still goes
                ' through the authorization check.
                If usuario_autorizado.EstaAutorizado(par, "Habilita a ver el asiento contable de una operación.", 0) Then
                    If sender Is dgvRecibos AndAlso dgvRecibos.CurrentRow IsNot Nothing Then
                        modReportes.ClsReportes.reporteOperacionInterna(ClsRec.Recibo, ClsVariablesSesion.Instancia)
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Runs after each binding and restyles every row: voided receipts get the strike-through font,
    ''' others the regular one, and colImg shows the merged send-status icons.
    ''' </summary>
    Private Sub dgvRecibos_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvRecibos.DataBindingComplete
        For Each r As DataGridViewRow In Me.dgvRecibos.Rows
            With CType(r.DataBoundItem, recibo)
                Dim lst As New List(Of Image)
                ' Voided receipts are drawn struck through, and all rows share the same Font objects.
                If .anulado > 0 Then
                    ' The font is built from the grid's default font at the first voided row and
                    ' shared afterwards.
                    If fuenteAnulado Is Nothing Then fuenteAnulado = New Font(dgvRecibos.DefaultCellStyle.Font.FontFamily, dgvRecibos.DefaultCellStyle.Font.Size, FontStyle.Strikeout)
                    r.DefaultCellStyle.Font = fuenteAnulado
                Else
                    If fuenteNormal Is Nothing Then fuenteNormal = New Font(dgvRecibos.DefaultCellStyle.Font.FontFamily, dgvRecibos.DefaultCellStyle.Font.Size, FontStyle.Regular)
                    r.DefaultCellStyle.Font = fuenteNormal
                End If
                ' Only characteristics of type RECIBO.COMPROBANTE_ENVIADO count; they are ordered
                ' by inicio, so icons and tooltip lines run oldest first.
                With .lst_ReciboCaracteristica
                    For Each rc In .FindAll(Function(x) x.Caracteristica.tipo = "RECIBO.COMPROBANTE_ENVIADO").OrderBy(Function(x) x.inicio).ToList
                        If rc.Caracteristica.vImagen(True, False) IsNot Nothing Then lst.Add(rc.Caracteristica.vImagen(True, False))
                        ' Each line is the start in general format, the description and, when
                        ' observacion_inicio is not blank, ": " and that note. Lines are appended
                        ' to the cell's current tooltip text.
                        r.Cells(Me.colImg.Index).ToolTipText &= rc.inicio.ToString("g") & " " & rc.Caracteristica.descripcion & IIf(rc.observacion_inicio.Trim.Length = 0, "", ": " & rc.observacion_inicio.Trim()) & vbNewLine
                    Next
                End With
                ' Two or more icons are merged by FuncUtiles.UnirImagenes into one image; with
                ' none, the vacio resource fills the cell.
                If lst.Count > 0 Then
                    r.Cells(Me.colImg.Index).Value = FuncUtiles.UnirImagenes(lst, 1)
                Else
                    r.Cells(Me.colImg.Index).Value = My.Resources.Resources.vacio
                End If
            End With
        Next
    End Sub

#End Region

    Private Sub lklCuotasPendientes_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        Dim frmCuotas As New modTesoreria.DlgCuotasCliente(Cls.Cliente, Nothing, Nothing, False, True, True, False, False)
        frmCuotas.WindowState = FormWindowState.Normal
        frmCuotas.Show()
    End Sub

    ''' <summary>
    ''' Walks a Control or ToolStripItem tree and gives every element whose name contains "_pruebav"
    ''' (any case) the visibility in visiblePrueba.
    ''' </summary>
    Private Sub VisibleHijos(ByVal c)

        ' 1. Verificar si es Control
        Dim ctl As Control = TryCast(c, Control)
        ' Anything that is neither a Control nor a ToolStripItem is ignored, which also ends the
        ' recursion.
        If ctl IsNot Nothing Then
            If Not String.IsNullOrEmpty(ctl.Name) AndAlso
           ctl.Name.ToLower().Contains("_pruebav") Then
                ctl.Visible = visiblePrueba
            End If

            ' Recorrer hijos del Control
            For Each hijo As Control In ctl.Controls
                ' Child controls are visited depth first.
                VisibleHijos(hijo)
            Next

            ' Si es ToolStrip (que en WinForms hereda de Control también),
            ' recorremos sus Items
            Dim strip As ToolStrip = TryCast(ctl, ToolStrip)
            ' ToolStrip items are not members of Controls, so they are walked separately.
            If strip IsNot Nothing Then
                For Each item As ToolStripItem In strip.Items
                    VisibleHijos(item)
                Next
            End If

            ' Si el control tiene un ContextMenuStrip, revisarlo también
            If ctl.ContextMenuStrip IsNot Nothing Then
                ' A context menu is not part of the parent's Controls either; this reaches it
                ' through the control it is attached to.
                For Each item As ToolStripItem In ctl.ContextMenuStrip.Items
                    VisibleHijos(item)
                Next
            End If

        Else
            ' 2. Verificar si es ToolStripItem
            Dim tsi As ToolStripItem = TryCast(c, ToolStripItem)
            ' Items with an empty Name are not matched but their sub-items are still visited.
            If tsi IsNot Nothing Then
                If Not String.IsNullOrEmpty(tsi.Name) AndAlso
               tsi.Name.ToLower().Contains("_pruebav") Then
                    tsi.Visible = visiblePrueba
                End If

                ' Intentar recorrer sub-elementos (solo aplica a tipos con DropDownItems)
                Dim subItemsProp = tsi.GetType().GetProperty("DropDownItems")
                If subItemsProp IsNot Nothing Then
                    Dim dropDownItems As IEnumerable =
                    TryCast(subItemsProp.GetValue(tsi, Nothing), IEnumerable)
                    If dropDownItems IsNot Nothing Then
                        For Each subItem In dropDownItems
                            VisibleHijos(subItem)
                        Next
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Three-state value from the combo text: only "SI" and "NO" give a Boolean, anything else
    ''' gives Nothing; Option Compare Text makes the match case-insensitive.
    ''' </summary>
    Private Function getConciliado(ByRef cbx As ComboBox) As Boolean?
        Dim b As Boolean?
        If cbx.Text = "SI" Then
            b = False
        ElseIf cbx.Text = "NO" Then
            b = True
        Else
            b = Nothing
        End If
        Return b
    End Function

End Class
