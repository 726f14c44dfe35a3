' Runs a client management screen that hosts the client's admin forms as tabs, shows a balance
' summary panel and manages the client's receipts directly. The constructor only stores the client
' and the requested opening tab. Load builds the tabs the user is permitted to see, sizes the
' balance panel and computes the balances. Shown then selects the requested tab and can locate a
' given invoice, receipt or delivery note. Receipts load only when their tab is first viewed, and
' each receipt action runs through ClsRec, whose Recibo always follows the grid's current row.
' Option Compare Text makes "=" and Select Case string tests in this file case-insensitive, so
' "venta" matches "VENTA", but String.Contains stays case-sensitive.
Option Compare Text

Imports modCuentas
Imports modEntidad
Imports modEntities
Imports modFunciones
Imports modFunciones.FuncValidacion
Imports modLogistica
Imports modPermisos
Imports modReportes
Imports modServicios
Imports modStock
Imports modTesoreria

Public Class FrmGestionCliente
    ''' <summary>
    ''' Keeps the current client; every hosted form and helper built in AgregarPestanias and
    ''' RefrescarSaldo reads it from here.
    ''' </summary>
    Private Cls As New ClsGestionCliente
    Private ClsFac As New ClsFacturaVta
    ''' <summary>
    ''' Receipt service for the receipts tab; its Recibo property is kept equal to the grid's
    ''' current row by dgvRecibos_SelectionChanged and is the target of every receipt action and
    ''' menu check.
    ''' </summary>
    Private ClsRec As New ClsCobranzas
    Private ClsEst As New modEstilos.ClsEstilo(Nothing)
    ''' <summary>
    ''' Starts from the field default, but InicializarLoad overwrites it from configuration and the
    ''' key handler toggles it; it drives both "_pruebav" control visibility and the parenthesized
    ''' amounts in the balance labels.
    ''' </summary>
    Dim visiblePrueba As Boolean = False 'Indica si el boton de debe ver o no
    Dim strPestañaActual As String 'Indica la pestaña que debe abrirse
    Dim objetoAUbicar As Object 'Objeto en la pestaña que debe ubicarse
    Dim maximizada As Boolean = True
    Dim backColorCelda As Color
    Dim foreColorCelda As Color
    Dim selForeColCelda As Color
    Dim selBackColCelda As Color
    ''' <summary>
    ''' Stays True through Load so the tab-change handler does not search receipts while tabs are
    ''' still being built; Shown clears it just before selecting the requested tab.
    ''' </summary>
    Dim cargandoPantalla As Boolean = True
    ''' <summary>
    ''' Set by every receipt search and only ever set to True in this file, so the receipts tab
    ''' triggers an automatic search on its first view only.
    ''' </summary>
    Dim recibosCargados As Boolean = False
    ''' <summary>
    ''' These hosted forms are created while fields initialize, before the constructor assigns the
    ''' client; AgregarPestanias replaces them with client-bound instances, and WithEvents moves the
    ''' RefreshNeeded handlers to the new instances. The order-delivery and delivery-note forms are
    ''' replaced only when that feature is on, yet the tab-change handler still reads their Pestaña,
    ''' so these fields must never be Nothing.
    ''' </summary>
    Friend WithEvents frmFac As New FrmAdmFacturasVta(Cls.Cliente)
    Friend WithEvents frmAdmPed As New FrmAdmPedidos(Cls.Cliente)
    Friend WithEvents frmOEntrega As New FrmAdmOrdenesEntega(ClsVariablesSesion.Instancia, Cls.Cliente)
    Friend WithEvents frmRemitosCliente As New FrmAdmRemitosCliente(ClsVariablesSesion.Instancia, Cls.Cliente)
    Friend WithEvents frmContrato As New FrmContrato
    Friend WithEvents frmCuenta As New FrmAdmCuenta(ClsVariablesSesion.Instancia, Cls.Cliente)
    Friend WithEvents frmOTP As New FrmAdmOrdenesProducto(True)
    Friend WithEvents frmPresV As New FrmAdmPresupuestosVehiculos
    Friend WithEvents frmOT As New FrmAdmOrdenesTrabajo(True)
    Friend WithEvents frmOrdenesBeneficio As New FrmOrdenesBeneficio
    Friend WithEvents frmAdmComunicacion As New modComunicacion.FrmAdmComunicacion(ClsVariablesSesion.Instancia, Cls.Cliente)
    Friend WithEvents frmPres As New FrmAdmPresupuestos()

    ''' <summary>
    ''' Constructor de FrmGestionCliente
    ''' </summary>
    ''' <param name="cli">Objeto cliente sobre el cual se va a trabajar</param>
    ''' <param name="strPestañaActual">Nombre de la pestaña que debe mostrarse</param>
    Public Sub New(ByVal cli As cliente, Optional ByVal strPestañaActual As String = "", Optional ByVal maximizada As Boolean = True, Optional ByVal objetoAUbicar As Object = Nothing)
        InitializeComponent()
        ' Only stores the arguments; Load and Shown use them, because the tabs a requested page or
        ' object belongs to do not exist yet.
        Cls.Cliente = cli
        Me.strPestañaActual = strPestañaActual
        Me.maximizada = maximizada
        Me.objetoAUbicar = objetoAUbicar
    End Sub

    Private Sub FrmGestionCliente_Load(sender As Object, e As EventArgs) Handles Me.Load
        If maximizada Then
            Me.WindowState = FormWindowState.Maximized
        Else
            Me.WindowState = FormWindowState.Normal
        End If
        ' Layout is suspended across all the steps below, so adding tabs and resizing the balance
        ' panel cause one layout pass at the end instead of one per change.
        Me.SuspendLayout()
        tabGestion.SuspendLayout()
        ClsEst.AplicarEstilo(Me, False)
        btnEnviarPorMailRecibo.Image = My.Resources.Resources.lock
        ' Must run first so ClsRec has the client before any receipt search; the search itself
        ' waits for Shown or a tab change.
        InicializarRecibos()
        ' Tabs are built before AdecuarControles and RefrescarSaldo; its closing call to the
        ' tab-change handler does not load receipts, because cargandoPantalla is still True.
        AgregarPestanias()
        InicializarControles()
        AdecuarControles()
        InicializarLoad()
        RefrescarSaldo()
        MostrarOcultarPrueba()
        tabGestion.ResumeLayout(False)
        Me.ResumeLayout(True)
    End Sub

    Private Sub InicializarLoad()
        ' Reading the flag here, before RefrescarSaldo runs, decides whether the first balance
        ' display includes the parenthesized second amounts.
        visiblePrueba = cfg_Configuracion.Param_USA_NO_CONCILIADO
        Dim minombre As String = cfg_Configuracion.Param_NOMBRE_CARACTER
        Me.Text = "Gestión del " & minombre & " : " & Cls.Cliente.AyNCliente
        dgvRecibos.AutoGenerateColumns = False
        dgvReciboLinea.AutoGenerateColumns = False
        dgvPagosRecibo.AutoGenerateColumns = False
        backColorCelda = dgvRecibos.DefaultCellStyle.BackColor
        selBackColCelda = dgvRecibos.DefaultCellStyle.SelectionBackColor
        foreColorCelda = dgvRecibos.DefaultCellStyle.ForeColor
        selForeColCelda = dgvRecibos.DefaultCellStyle.SelectionForeColor
    End Sub

    Private Sub SeleccionarPestania()
        ' Only these names are recognized, and under Option Compare Text in any letter case; an
        ' empty or unknown name leaves the tab chosen in Shown unchanged.
        Select Case strPestañaActual
            Case "VENTA"
                tabGestion.SelectedTab = frmFac.Pestaña
                ' The object is located only when its runtime type matches the tab's document type
                ' exactly and it has a positive id, so an unsaved object (id 0) just opens the
                ' tab.
                If objetoAUbicar IsNot Nothing AndAlso objetoAUbicar.GetType Is GetType(factura) AndAlso CType(objetoAUbicar, factura).id > 0 Then
                    frmFac.UbicarFactura(objetoAUbicar)
                End If
            Case "RECIBO", "RECIBOS"
                ' Because cargandoPantalla is already False when this runs, selecting the tab
                ' triggers the default-range search first; UbicarObjetoRecibo then searches again
                ' on the receipt's own date.
                tabGestion.SelectedTab = tabRecibos
                If objetoAUbicar IsNot Nothing AndAlso objetoAUbicar.GetType Is GetType(recibo) AndAlso CType(objetoAUbicar, recibo).id > 0 Then
                    UbicarObjetoRecibo(objetoAUbicar)
                End If
            Case "CUENTA"
                tabGestion.SelectedTab = frmCuenta.tbpCuenta
            Case "ORDENES DE ENTREGA"
                tabGestion.SelectedTab = frmOEntrega.Pestaña
            Case "REMITOS CLIENTE", "REMITOS"
                tabGestion.SelectedTab = frmRemitosCliente.Pestaña
                If objetoAUbicar IsNot Nothing AndAlso objetoAUbicar.GetType Is GetType(remito) AndAlso CType(objetoAUbicar, remito).id > 0 Then
                    frmRemitosCliente.UbicarRemito(objetoAUbicar)
                End If
        End Select
    End Sub

    Private Sub FrmGestionCliente_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        MostrarOcultarPrueba()
        ' Invoices become the default visible tab whenever the user may see them;
        ' SeleccionarPestania may override this right after.
        If tabGestion.TabPages.Contains(frmFac.tbpFacturas) Then tabGestion.SelectedTab = frmFac.tbpFacturas
        ' Must be cleared before SeleccionarPestania, otherwise selecting the receipts tab would
        ' not run its first search and the receipt to locate would not be found.
        cargandoPantalla = False
        SeleccionarPestania()
        ' Reads which optional client tabs are configured; the default "DATOSCOMPLE,RELACIONES"
        ' includes relation checking, and the substring test here is case-sensitive.
        Dim tabs As String = parametro.GetValor("TABS_CLIENTE", "DATOSCOMPLE,RELACIONES", "Especifica que tabs va a mostrar,pueden ser: DATOSCOMPLE,RELACIONES,NUTRICIONALES,FIDELIZACION")
        If tabs.Contains("RELACIONES") Then
            Dim clc As New ClsCliente
            clc.Cliente = Cls.Cliente
            clc.VerificarRelaciones()
        End If
    End Sub

    Private Sub InicializarControles()
        Dim lstSalutacion As List(Of salutacion) = ClsEnumerados.Instancia.lstSalutacionPlantillaActiva
        ' The mail option stays in the receipts menu only if some active salutation template has
        ' category "RECIBO"; the match is case-insensitive because the lambda lives in this file.
        If Not lstSalutacion.Exists(Function(x) x.Salutacion_categoria.vTipoAdic = "RECIBO") Then
            cmsRecibos.Items.Remove(btnEnviarPorMailRecibo)
        End If
        ' The default receipt range spans from the month two back to the month after today through
        ' Cls.get_FirstDay and get_LastDay; for a mid-March today, the inputs are mid-January and
        ' mid-April.
        Dim FechaDesdeDefault As DateTime = Cls.get_FirstDay(ClsMain.FechaHoy.AddMonths(-2))
        Dim FechaHastaDefault As DateTime = Cls.get_LastDay(ClsMain.FechaHoy.AddMonths(1))
        dtpDesdeRecibo.Value = FechaDesdeDefault
        dtpHastaRecibo.Value = FechaHastaDefault
        'Cargar el Cbx de Sucursal
        With Me.cbxSucursal
            .ValueMember = "id"
            .DisplayMember = "nombre"
            ' Public branches are left out; the session branch is preselected, so the first search
            ' covers only that branch's receipts.
            .DataSource = ClsEnumerados.Instancia.lst_SucursalesSesionTodas(incluirPublico:=False)
            .SelectedValue = ClsVariablesSesion.Instancia.Sucursal.id
        End With
        cbxAjustaAncho(Me.cbxSucursal)
    End Sub

    Private Sub AdecuarControles()
        ' Starts with all four balance columns (account, deposit, credit in favor, delivery notes)
        ' and drops one for each feature that is not configured for clients.
        Dim cant As Integer = 4
        ' The form-of-payment type is trimmed and upper-cased, and "CLIENTE" only needs to appear
        ' somewhere in the applicability text.
        If Not ClsEnumerados.Instancia.Formas_Pago.Exists(Function(x) x.tipo.ToUpper.Trim = "CTA CTE" AndAlso x.aplicable.ToUpper.Contains("CLIENTE")) Then
            cant -= 1
            tablaSaldos.ColumnStyles.Item(0).Width = 0
        End If
        If Not ClsEnumerados.Instancia.lstServicio.Exists(Function(x) x.vEsTipo("SENIA") AndAlso x.vAplicableA("CLIENTE")) Then
            cant -= 1
            tablaSaldos.ColumnStyles.Item(1).Width = 0
        End If
        If Not ClsEnumerados.Instancia.Formas_Pago.Exists(Function(x) x.tipo.ToUpper.Trim = "ANTICIPO" AndAlso x.aplicable.ToUpper.Contains("CLIENTE")) Then
            cant -= 1
            tablaSaldos.ColumnStyles.Item(2).Width = 0
        End If
        If Not cfg_Configuracion.Param_USA_REMITO_CLIENTE_DIRECTO Then
            cant -= 1
            tablaSaldos.ColumnStyles.Item(3).Width = 0
        End If
        Dim w As Integer = 0
        If cant > 0 Then
            ' Shares the visible width evenly; storing into an Integer rounds, so 100 / 3 gives 33
            ' for each of three columns. With no column left, w stays 0.
            w = 100 / cant
        End If
        ' A column zeroed above fails this test and stays hidden; only the remaining ones get the
        ' shared width.
        If tablaSaldos.ColumnStyles.Item(0).Width > 0 Then 'CTA.CTE
            tablaSaldos.ColumnStyles.Item(0).Width = w
        End If
        If tablaSaldos.ColumnStyles.Item(1).Width > 0 Then 'SEÑA
            tablaSaldos.ColumnStyles.Item(1).Width = w
        End If
        If tablaSaldos.ColumnStyles.Item(2).Width > 0 Then 'CRED.FAVOR
            tablaSaldos.ColumnStyles.Item(2).Width = w
        End If
        If tablaSaldos.ColumnStyles.Item(3).Width > 0 Then 'REMITO
            tablaSaldos.ColumnStyles.Item(3).Width = w
        End If

        ' Shrinks the panel in proportion to the visible columns, e.g. a 400-wide panel with 3
        ' columns becomes 300, then pins it to the parent's right edge minus its right margin.
        tablaSaldos.Width = tablaSaldos.Width / 4 * cant
        tablaSaldos.Left = tablaSaldos.Parent.Width - tablaSaldos.Width - tablaSaldos.Margin.Right
    End Sub

    Private Sub AgregarPestanias()
        'PESTAÑA DE VENTAS
        Dim busquedaInicialVentas As Integer = parametro.GetValor("BUSQUEDA_INICIAL_DESDE_HASTA_FACTURAS_VENTA", "1", "Valor en semanas para el rango de fecha de busqueda inicial desde-hasta de la pestaña Facturas Venta", ClsVariablesSesion.Instancia.Sucursal.id)
        frmFac = New FrmAdmFacturasVta(Cls.Cliente)
        ' A hosted form is started and its tab added only when the user has permission for it;
        ' otherwise it is never initialized.
        If ClsPermisos.getPermisoForm(frmFac) Then
            frmFac.Iniciar(ClsMain.FechaHoy.AddDays(-7 * busquedaInicialVentas), ClsMain.FechaHoy.AddDays(7 * busquedaInicialVentas))
            ' Inserting at index 0 places invoices before every other tab, whatever order the
            ' designer tabs have.
            tabGestion.TabPages.Insert(0, frmFac.Pestaña)
        End If

        'PESTAÑA DE PRESUPUESTOS
        Dim busquedaInicialPresupuesto As Integer = parametro.GetValor("BUSQUEDA_INICIAL_DESDE_HASTA_PRESUPUESTOS", "1", "Valor en semanas para el rango de fecha de busqueda inicial desde-hasta de la pestaña Presupuestos", ClsVariablesSesion.Instancia.Sucursal.id)
        frmPres = New FrmAdmPresupuestos(Cls.Cliente)
        If ClsPermisos.getPermisoForm(frmPres) Then
            frmPres.Iniciar(ClsMain.FechaHoy.AddDays(-7 * busquedaInicialPresupuesto), ClsMain.FechaHoy.AddDays(7 * busquedaInicialPresupuesto))
            tabGestion.TabPages.Add(frmPres.Pestaña)
        End If

        'PESTAÑA DE PRESUPUESTOS DE VEHICULOS
        frmPresV = New FrmAdmPresupuestosVehiculos(Cls.Cliente)
        If ClsPermisos.getPermisoForm(frmPresV) Then
            frmPresV.Iniciar()
            tabGestion.TabPages.Add(frmPresV.Pestaña)
        End If

        'PESTAÑA DE PEDIDOS
        Dim busquedaInicialPedidos As Integer = parametro.GetValor("BUSQUEDA_INICIAL_DESDE_HASTA_PEDIDOS", "1", "Valor en semanas para el rango de fecha de busqueda inicial desde-hasta de la pestaña Pedidos", ClsVariablesSesion.Instancia.Sucursal.id)
        frmAdmPed = New FrmAdmPedidos(Cls.Cliente)
        If ClsPermisos.getPermisoForm(frmAdmPed) Then
            frmAdmPed.Iniciar(ClsMain.FechaHoy.AddDays(-7 * busquedaInicialPedidos), ClsMain.FechaHoy.AddDays(7 * busquedaInicialPedidos))
            tabGestion.TabPages.Add(frmAdmPed.Pestaña)
        End If

        'PESTAÑA DE ORDENES TRABAJO
        frmOT = New FrmAdmOrdenesTrabajo(Cls.Cliente, False)
        If ClsPermisos.getPermisoForm(frmOT) Then
            frmOT.Iniciar()
            tabGestion.TabPages.Add(frmOT.Pestaña)
        End If

        'PESTAÑA ORDENES PRODUCTO
        frmOTP = New FrmAdmOrdenesProducto(Cls.Cliente, False)
        If ClsPermisos.getPermisoForm(frmOTP) Then
            frmOTP.Iniciar()
            ' Inserted just before the receipts tab rather than appended, so product orders always
            ' sit to its left.
            tabGestion.TabPages.Insert(tabGestion.TabPages.IndexOf(tabRecibos), frmOTP.Pestaña)
        End If

        ' The feature is on only when the parameter equals "1"; "0", an empty value or any other
        ' text turns off both the order-delivery and delivery-note tabs.
        Dim usa_orden_E As Boolean = "1" = parametro.GetValor("USA ORDEN ENTREGA", "0", "1=Si el sistema utiliza Ordenes de Entrega. 0=No utiliza.", ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.ADMINISTRADOR, "SISTEMA")
        If usa_orden_E Then
            'PESTAÑA DE ORDENES DE ENTREGA
            frmOEntrega = New FrmAdmOrdenesEntega(ClsVariablesSesion.Instancia, Cls.Cliente)
            If ClsPermisos.getPermisoForm(frmOEntrega) Then
                frmOEntrega.Iniciar()
                tabGestion.TabPages.Add(frmOEntrega.Pestaña)
            End If

            'PESTAÑA DE REMITOS PROPIOS
            frmRemitosCliente = New FrmAdmRemitosCliente(ClsVariablesSesion.Instancia, Cls.Cliente)
            If ClsPermisos.getPermisoForm(frmRemitosCliente) Then
                frmRemitosCliente.Iniciar()
                tabGestion.TabPages.Add(frmRemitosCliente.Pestaña)
            End If
        End If


        frmContrato = New FrmContrato(Cls.Cliente)
        If ClsPermisos.getPermisoForm(frmContrato) Then
            frmContrato.Iniciar()
            tabGestion.TabPages.Add(frmContrato.Pestaña)
        End If

        'Pestaña de Ordenes De Beneficios
        frmOrdenesBeneficio = New FrmOrdenesBeneficio(Cls.Cliente)
        If ClsPermisos.getPermisoForm(frmOrdenesBeneficio) Then
            frmOrdenesBeneficio.Iniciar()
            tabGestion.TabPages.Add(frmOrdenesBeneficio.tpOrdenesBeneficio)
        End If

        'PESTAÑA DE CUENTA
        frmCuenta = New FrmAdmCuenta(ClsVariablesSesion.Instancia, Cls.Cliente)
        If ClsPermisos.getPermisoForm(frmCuenta) Then
            frmCuenta.Iniciar()
            tabGestion.TabPages.Add(frmCuenta.Pestaña)
        End If

        'PESTAÑA DE COMUNICACIONES
        frmAdmComunicacion = New modComunicacion.FrmAdmComunicacion(ClsVariablesSesion.Instancia, Cls.Cliente)
        If ClsPermisos.getPermisoForm(frmAdmComunicacion) Then
            frmAdmComunicacion.Iniciar()
            tabGestion.TabPages.Add(frmAdmComunicacion.Pestaña)
        End If

        ' Runs the tab-change logic once so the hosted forms sync their inner tab state; receipts
        ' are not searched because cargandoPantalla is still True.
        tabGestion_SelectedIndexChanged(tabGestion, Nothing)
    End Sub

    ''' <summary>
    ''' Hosted forms raise RefreshNeeded after changing the client's documents, so the balance panel
    ''' is recomputed.
    ''' </summary>
    Private Sub frmFac_RefreshNeeded() Handles frmFac.RefreshNeeded
        RefrescarSaldo()
    End Sub

    Private Sub frmOEntrega_RefreshNeeded() Handles frmOEntrega.RefreshNeeded
        RefrescarSaldo()
    End Sub

    Private Sub frmOrdenesBeneficio_RefreshNeeded() Handles frmOrdenesBeneficio.RefreshNeeded
        RefrescarSaldo()
    End Sub

    Private Sub RefrescarSaldo()
        ' Both balances use the same bounds; the second argument separates the main amount (True)
        ' from the one shown in parentheses or merged in multicolor mode (False).
        Dim Saldo As Decimal = Cls.Cliente.Saldo(Date.MaxValue, True, Nothing, Date.MinValue)
        Dim SaldoCC As Decimal = Cls.Cliente.Saldo(Date.MaxValue, False, Nothing, Date.MinValue)

        'Saldo de Anticipos detallados por campo
        Dim CtasBancoAnticipos As New ClsAnticipos(ClsVariablesSesion.Instancia)
        CtasBancoAnticipos.Cliente = Cls.Cliente
        ' The same ClsAnticipos object is loaded twice, and each total must be read right after
        ' its own load because the second load replaces lst_FacturaLinea.
        CtasBancoAnticipos.CargarAnticipos(True, Nothing)
        Dim Seña As Decimal = CtasBancoAnticipos.lst_FacturaLinea.Sum(Function(x) x.precio)
        CtasBancoAnticipos.CargarAnticipos(False, Nothing)
        Dim SeñaCC As Decimal = CtasBancoAnticipos.lst_FacturaLinea.Sum(Function(x) x.precio)

        Dim CredFav As Decimal = ClsVentaContable.getSaldosAFavorCliente(ClsVariablesSesion.Instancia, Cls.Cliente, True).Sum(Function(x) x.importe)
        Dim CredFavCC As Decimal = ClsVentaContable.getSaldosAFavorCliente(ClsVariablesSesion.Instancia, Cls.Cliente, False).Sum(Function(x) x.importe)

        Dim RemitoBalance As Decimal = 0
        Dim lstRemitosRef As New List(Of remito)
        If cfg_Configuracion.Param_USA_REMITO_CLIENTE_DIRECTO Then
            Dim ClsRemStkCliente As New ClsRemitoStkCliente
            ClsRemStkCliente.CargarRemitosCliente(Nothing, Nothing, Cls.Cliente.entidad_id, ClsVariablesSesion.Instancia.Sucursal.id, True, False, False)
            ' Only delivery notes with lines still to invoice count toward the delivery balance.
            lstRemitosRef = ClsRemStkCliente.lstRemito.FindAll(Function(x) x.vTieneLineasSinFacturar)
            Dim TipoPrecio As String = cfg_Configuracion.Param_TIPO_PRECIO_EN_REMITO
            Dim vl_precio As Boolean
            If IsNumeric(TipoPrecio) Then
                ' Modes "1" and "2" value lines at the delivery-note price, "0" and "3" at the
                ' product's sale price; a non-numeric or unlisted value leaves vl_precio False, so
                ' the product price is used.
                Select Case TipoPrecio
                    Case "0" 'Precio vacio
                        vl_precio = False
                    Case "1" 'Precio de Remito, Cliente no lo verá en el mismo.
                        vl_precio = True
                    Case "2" 'Precio de Remito, Cliente lo verá.
                        vl_precio = True
                    Case "3" 'Precio Producto
                        vl_precio = False
                End Select
            End If
            ' The total covers the lines still to invoice (not voided, with no invoice line) of each
            ' kept delivery note. For example, unbilled lines of 3 × 10 and 2 × 5 give 40.
            RemitoBalance = lstRemitosRef.Sum(Function(x) x.vLineasSinFacturar.Sum(Function(l) If(vl_precio, l.precio, l.Producto.vPrecioVta) * l.cantidad))
        End If

        ' In multicolor mode the account label shows one merged total; otherwise each label shows
        ' the main amount and, while visiblePrueba is on, the second amount in parentheses on a
        ' new line.
        If cfg_Configuracion.Param_USA_RECIBO_MULTICOLOR Then
            lblCtaCteValor.Text = String.Format("{0:c}", Math.Round(Saldo + SaldoCC, 2))
            lblSeniaValor.Text = String.Format("{0:c}", Math.Round(Seña, 2)) & vbNewLine & If(visiblePrueba, " (" & String.Format("{0:c}", Math.Round(SeñaCC, 2)) & ")", "")
            lblCredFavorValor.Text = String.Format("{0:c}", Math.Round(CredFav, 2)) & vbNewLine & If(visiblePrueba, " (" & String.Format("{0:c}", Math.Round(CredFavCC, 2)) & ")", "")
        Else
            lblCtaCteValor.Text = String.Format("{0:c}", Math.Round(Saldo, 2)) & vbNewLine & If(visiblePrueba, " (" & String.Format("{0:c}", Math.Round(SaldoCC, 2)) & ")", "")
            lblSeniaValor.Text = String.Format("{0:c}", Math.Round(Seña, 2)) & vbNewLine & If(visiblePrueba, " (" & String.Format("{0:c}", Math.Round(SeñaCC, 2)) & ")", "")
            lblCredFavorValor.Text = String.Format("{0:c}", Math.Round(CredFav, 2)) & vbNewLine & If(visiblePrueba, " (" & String.Format("{0:c}", Math.Round(CredFavCC, 2)) & ")", "")
        End If

        lblRemitoValor.Text = String.Format("{0:c}", Math.Round(RemitoBalance, 2))

        ' Color comes from the sum of both amounts, not from the visible text: with Saldo 0 and
        ' SaldoCC 50 and the second amount hidden, the label reads $0.00 but turns red.
        If (Saldo + SaldoCC) <> 0 Then modEstilos.ClsEstilo.AplicarPropiedad(lblCtaCteValor, "ForeColor", "SEMAFORO_ROJO") Else modEstilos.ClsEstilo.AplicarPropiedad(lblCtaCteValor, "ForeColor", "SEMAFORO_VERDE")
        If (Seña + SeñaCC) <> 0 Then modEstilos.ClsEstilo.AplicarPropiedad(lblSeniaValor, "ForeColor", "SEMAFORO_ROJO") Else modEstilos.ClsEstilo.AplicarPropiedad(lblSeniaValor, "ForeColor", "SEMAFORO_VERDE")
        If (CredFav + CredFavCC) <> 0 Then modEstilos.ClsEstilo.AplicarPropiedad(lblCredFavorValor, "ForeColor", "SEMAFORO_ROJO") Else modEstilos.ClsEstilo.AplicarPropiedad(lblCredFavorValor, "ForeColor", "SEMAFORO_VERDE")
        If (RemitoBalance) <> 0 Then modEstilos.ClsEstilo.AplicarPropiedad(lblRemitoValor, "ForeColor", "SEMAFORO_ROJO") Else modEstilos.ClsEstilo.AplicarPropiedad(lblRemitoValor, "ForeColor", "SEMAFORO_VERDE")
    End Sub

    Private Sub FrmGestionCliente_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        ' Re-syncs the hosted forms' inner tabs each time focus comes back to this form.
        tabGestion_SelectedIndexChanged(Nothing, Nothing)
    End Sub

    Private Sub tabGestion_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tabGestion.SelectedIndexChanged
        If tabGestion.SelectedTab IsNot Nothing Then
            ' Each hosted form present as a tab is told about the change, whichever tab is now
            ' selected, so its own tab logic stays current.
            If tabGestion.TabPages.Contains(frmFac.Pestaña) Then frmFac.tbcPestanias_SelectedIndexChanged(sender, e)
            If tabGestion.TabPages.Contains(frmOEntrega.Pestaña) Then frmOEntrega.tbcPestanias_SelectedIndexChanged(sender, e)
            If tabGestion.TabPages.Contains(frmRemitosCliente.Pestaña) Then frmRemitosCliente.tbcRemitos_SelectedIndexChanged(sender, e)

            Select Case tabGestion.SelectedTab.Name
                Case tabRecibos.Name
                    ' The first view of the receipts tab after loading runs the default search
                    ' once; later views reuse the grid until a button or action searches again.
                    If Not cargandoPantalla Then
                        If Not recibosCargados Then btnBuscarRecibo_Click(Nothing, Nothing)
                    End If

                Case Else

            End Select
        End If
    End Sub

    Private Sub FrmGestionCliente_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        Else
            Select Case tabGestion.SelectedTab.Name
                Case tabRecibos.Name

                Case frmCuenta.tbpCuenta.Name

            End Select
        End If
    End Sub

    Private Sub btnModificarCliente_Click(sender As Object, e As EventArgs) Handles btnModificarCliente.Click
        Dim frm As New Form
        frm = ClsPermisos.loadForm(New FrmAsociado(Cls.Cliente), True)
        ' Only on OK is the client replaced by the edited one returned in the dialog's Tag;
        ' Refresh reloads it, and the characteristic list is set to Nothing.
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            Cls.Cliente = Nothing
            Cls.Cliente = frm.Tag
            Cls.Cliente.Refresh()
            Cls.Cliente.lstEntidadCaracteristica = Nothing
        End If
    End Sub

    Private Sub UbicarObjetoRecibo(ByVal unRecibo As recibo)
        ' Setting both ends to the receipt's date and the branch to 0 narrows the search to that
        ' day, with the value the search also uses when no branch is selected.
        dtpDesdeRecibo.Value = unRecibo.fechahora
        dtpHastaRecibo.Value = unRecibo.fechahora
        cbxSucursal.SelectedValue = 0
        btnBuscarRecibo_Click(Nothing, Nothing)
        ' Clears any earlier selection so that only the located row ends up selected.
        For Each dr As DataGridViewRow In dgvRecibos.SelectedRows
            dr.Selected = False
        Next
        For Each dr As DataGridViewRow In dgvRecibos.Rows
            If DirectCast(dr.DataBoundItem, recibo).id = unRecibo.id Then
                ' Making the image cell current scrolls the row into view and fires
                ' SelectionChanged, which points ClsRec.Recibo at this receipt and fills the
                ' detail grids.
                dgvRecibos.CurrentCell = dr.Cells(colImg.Index)
                dr.Selected = True
                Exit For
            End If
        Next
    End Sub

    Private Sub btnBuscarRecibo_Click(sender As Object, e As EventArgs) Handles btnBuscarRecibo.Click
        ' A missing branch selection is sent as 0.
        ClsRec.BuscarRecibos(dtpDesdeRecibo.Value, dtpHastaRecibo.Value, If(cbxSucursal.SelectedValue Is Nothing, 0, cbxSucursal.SelectedValue))
        ' Results are shown newest first.
        dgvRecibos.DataSource = New SortList(Of recibo)(ClsRec.lstRecibos.OrderByDescending(Function(x) x.fechahora).ToList)
        recibosCargados = True
        ' Called by hand so ClsRec.Recibo and the detail grids match the new current row, or reset
        ' to an empty receipt when the search finds nothing.
        dgvRecibos_SelectionChanged(Nothing, Nothing)
    End Sub

    Private Sub dtpRecibo_KeyPress(sender As Object, e As KeyPressEventArgs) Handles dtpHastaRecibo.KeyPress, dtpDesdeRecibo.KeyPress
        ' Pressing Enter in either date picker runs the search.
        If e.KeyChar = Chr(13) Then
            btnBuscarRecibo_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnNuevoRecibo_Click(sender As Object, e As EventArgs) Handles btnNuevoRecibo.Click, btnRecibo_PruebaV.Click
        ' Shared by both new-receipt buttons; the second argument is True only for btnNuevoRecibo
        ' and False for the "_pruebav" variant.
        Dim frmRec As Form = ClsPermisos.loadForm(New FrmCobranzas(Cls.Cliente, sender Is btnNuevoRecibo, ClsVariablesSesion.Instancia, Nothing, cfg_Configuracion.Param_AGRUPAR_X_CUENTAS_COBRANZAS, True, False), False)
        'PARA QUE NO SE MUESTRE COMO HIJO DEL MAIN
        With frmRec
            ' ShowDialog requires a top-level form, so the MDI parent set by loadForm is removed
            ' first.
            .MdiParent = Nothing
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                btnBuscarRecibo_Click(Nothing, Nothing)
                ' After a saved receipt, both the list and the balance panel are reloaded.
                RefrescarSaldo()
            End If
        End With
    End Sub

    Private Sub btnAnularRecibo_Click(sender As Object, e As EventArgs) Handles btnAnularRecibo.Click
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ANULAR_RECIBO", True, "", "Creado dinamicamente, agregar descripcion") Then
            ' Acts only on a single selected row; ClsRec.Recibo already holds that receipt through
            ' the selection handler, so the prompt shows its number and total.
            If dgvRecibos.SelectedRows.Count = 1 Then
                If MessageBox.Show(String.Format("Esta seguro que desea anular el recibo nro: {0} por un importe total de {1}", ClsRec.Recibo.nro_recibo, String.Format("{0:C2}", ClsRec.Recibo.v_total)), "Anular Recibo", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.OK Then
                    Dim resul As Boolean = False
                    ' The annulment runs in ClsRec's transaction: any exception rolls everything
                    ' back and shows its message, and the list and balances are refreshed only
                    ' after a commit.
                    ClsRec.IniciarTrn()
                    Try
                        ClsRec.AnularReciboControles()
                        ClsRec.gettrn.Commit()
                        resul = True
                    Catch ex As Exception
                        ClsRec.gettrn.Rollback()
                        MessageBox.Show(ex.Message)
                    End Try
                    If resul Then
                        MessageBox.Show("Recibo anulado con exito", "Recibo Anulado", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        btnBuscarRecibo_Click(Nothing, Nothing)
                        RefrescarSaldo()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub cmsRecibos_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsRecibos.Opening
        'PARA DESHABILITAR TODOS LOS MENUITEMS AL ABRIR EL COTEXTMENU
        For Each mnuItem In cmsRecibos.Items
            ' All items start disabled so a right-click with no current row leaves every action
            ' off.
            mnuItem.Enabled = False
        Next
        'UNA VEZ DESHABILITADOS LOS TODOS SE HABILITAN SEGUN CORRESPONDA
        If dgvRecibos.CurrentRow IsNot Nothing Then
            ReImprimirReciboToolStripMenuItem.Enabled = True
            btnEnviarPorMailRecibo.Enabled = True
            With ClsRec.Recibo
                ' Reloads the receipt so its annulled state and branch are current rather than
                ' taken from the possibly stale grid copy.
                .Refresh()
                ' Annulled receipts keep only reprint and mail; every editing action is enabled
                ' just for receipts that are not annulled.
                If .anulado = 0 Then
                    ' Annulment is allowed only for receipts issued by the session's branch.
                    btnAnularRecibo.Enabled = (dgvRecibos.RowCount <> 0 AndAlso ClsRec.Recibo.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id)
                    btnModificarNroRecibo.Enabled = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR NRO RECIBO", False, "", "Creado dinamicamente, agregar descripcion")
                    btnModificarCobradorRecibo.Enabled = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR COBRADOR RECIBO", False, "", "Creado dinamicamente, agregar descripcion")
                    btnModificarFechaRecibo.Enabled = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR FECHA RECIBO", False, "", "Creado dinamicamente, agregar descripcion")
                    ' The parent "modify" entry is enabled when at least one of its three
                    ' sub-actions is allowed.
                    btnModificar.Enabled = btnModificarNroRecibo.Enabled OrElse btnModificarCobradorRecibo.Enabled OrElse btnModificarFechaRecibo.Enabled
                    btnEliminarRecibo.Enabled = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ELIMINAR RECIBO", False, "", "Creado dinamicamente, agregar descripcion") AndAlso ClsRec.Recibo.anulado = 0
                    If Not ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ELIMINAR RECIBO", False, "", "Creado dinamicamente, agregar descripcion") Then
                        btnEliminarRecibo.ToolTipText = "El usuario: " & ClsVariablesSesion.Instancia.Usuario.nombre & " No tiene la autorización: ELIMINAR RECIBO"
                    Else
                        btnEliminarRecibo.ToolTipText = ""
                    End If

                    ' Uses non-short-circuit And, so PuedeConciliarRecibo always runs even when
                    ' permission or branch already fails.
                    btnConciliarRecibo.Enabled = ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "CONCILIAR RECIBO PRUEBA", False, "", "Creado dinamicamente, agregar descripcion") And ClsRec.PuedeConciliarRecibo() And ClsVariablesSesion.Instancia.Sucursal.id = .sucursal_id
                End If

            End With
        End If

    End Sub

    Private Sub dgvRecibos_SelectionChanged(sender As Object, e As EventArgs) Handles dgvRecibos.SelectionChanged
        If dgvRecibos.RowCount > 0 AndAlso dgvRecibos.CurrentRow IsNot Nothing Then
            ' ClsRec.Recibo follows the current row even when several rows are selected, while the
            ' detail grids below fill only for exactly one selected row.
            ClsRec.Recibo = dgvRecibos.CurrentRow.DataBoundItem
        Else
            ClsRec.Recibo = New recibo()
        End If
        If dgvRecibos.SelectedRows.Count = 1 Then
            dgvReciboLinea.DataSource = ClsRec.Recibo.lst_ReciboLinea
            dgvPagosRecibo.DataSource = ClsRec.Recibo.lst_Pago
            gbxReciboLn.Text = "Items del Recibo Nro: " & ClsRec.Recibo.nro_recibo
            gbxReciboPagos.Text = "Pagos del Recibo Nro: " & ClsRec.Recibo.nro_recibo
        Else
            gbxReciboLn.Text = "Items del Recibo Nro: "
            gbxReciboPagos.Text = "Pagos del Recibo Nro: "
            dgvReciboLinea.DataSource = Nothing
            dgvPagosRecibo.DataSource = Nothing
        End If
    End Sub 'Cambia los datos mostrados en detalle recibo dependiendo del recibo seleccionado

    Private Sub ReImprimirReciboToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReImprimirReciboToolStripMenuItem.Click, btnEnviarPorMailRecibo.Click
        ' Both menu items share this handler; the mail item sends only the mail, and the reprint
        ' item also prints.
        Dim SoloMail As Boolean = sender Is btnEnviarPorMailRecibo
        ClsRec.ImprimirRecibo(SoloMail, True, Not SoloMail, True, False, True, True)
        ' Rebinding the grid reruns DataBindingComplete, which redraws the sent-proof icons and
        ' tooltips from the reloaded receipts.
        btnBuscarRecibo_Click(Nothing, Nothing)
    End Sub

    Private Sub btnModificarNroRecibo_Click(sender As Object, e As EventArgs) Handles btnModificarNroRecibo.Click
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR NRO RECIBO", True, "", "Creado dinamicamente, agregar descripcion") Then
            ' The list is searched again only when ClsRec reports that the number changed.
            If ClsRec.ModificarNroRecibo Then
                btnBuscarRecibo_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub btnModificarCobradorRecibo_Click(sender As Object, e As EventArgs) Handles btnModificarCobradorRecibo.Click
        Dim f_autorizar As Form = New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR COBRADOR RECIBO", "")
        ' OrElse means the authorization dialog is shown only when the user lacks the stored
        ' authorization, and the edit proceeds if either one succeeds.
        If usuario_autorizado.EstaAutorizado("MODIFICAR COBRADOR RECIBO", "Permite modificar el cobrador de un Recibo registrado previamente", 0) OrElse (f_autorizar.ShowDialog = Windows.Forms.DialogResult.OK) Then
            ' The picker lists the branch's active users with the receipt's current collector
            ' preselected; on OK its Tag holds the chosen user.
            Dim fIngresar As Form = ClsPermisos.loadForm(New FrmIngresar("Indique el cobrador del Recibo:", "Cobrador", ClsEnumerados.Instancia.lst_UsuariosSucursalActivos, "id", "AyN", ClsRec.Recibo.usuario_id), True)
            If fIngresar.ShowDialog = Windows.Forms.DialogResult.OK Then
                With ClsRec.Recibo
                    ' Both the user object and its id are updated so the header saved below stays
                    ' consistent.
                    .Usuario = fIngresar.Tag
                    .usuario_id = .Usuario.id
                    Dim resul As Boolean = False
                    ' The header is saved in a transaction that rolls back and reports on any
                    ' exception; the list is searched again only after a commit.
                    ClsRec.IniciarTrn()
                    Try
                        ClsRec.PersistirEncabezadoRecibo()
                        ClsRec.gettrn.Commit()
                        resul = True
                    Catch ex As Exception
                        ClsRec.gettrn.Rollback()
                        MessageBox.Show("Ha ocurrido un error. " & vbNewLine & ex.Message)
                    End Try
                    If resul Then
                        MessageBox.Show("Los datos se han guardado correctamente", "Éxito")
                        btnBuscarRecibo_Click(Nothing, Nothing)
                    End If
                End With
            End If
        End If
    End Sub

    Private Sub btnModificarFechaRecibo_Click(sender As Object, e As EventArgs) Handles btnModificarFechaRecibo.Click
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR FECHA RECIBO", True, "", "Creado dinamicamente, agregar descripcion") Then
            If ClsRec.ModificarFechaRecibo Then
                btnBuscarRecibo_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub InicializarRecibos()
        dgvRecibos.AutoGenerateColumns = False
        dgvReciboLinea.AutoGenerateColumns = False
        ' Hands the client to the receipt service; every later search and new receipt depends on
        ' this assignment.
        ClsRec.Cliente = Cls.Cliente
    End Sub

    Private Sub btnEliminarRecibo_Click(sender As Object, e As EventArgs) Handles btnEliminarRecibo.Click
        If ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "ELIMINAR RECIBO", False, "", "Creado dinamicamente, agregar descripcion") Then
            If MessageBox.Show("¿Está seguro de que desea eliminar el recibo?", "Atención!", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                ' Takes the receipt from the current row again right before deleting, instead of
                ' relying on the earlier selection.
                ClsRec.Recibo = dgvRecibos.CurrentRow.DataBoundItem
                Dim resul As Boolean = False
                ' Deletion follows the same commit-or-rollback pattern as annulment and refreshes
                ' list and balances only on success.
                ClsRec.IniciarTrn()
                Try
                    ClsRec.EliminarRecibo()
                    ClsRec.gettrn.Commit()
                    resul = True
                Catch ex As Exception
                    ClsRec.gettrn.Rollback()
                    MessageBox.Show(ex.Message)
                End Try
                If resul Then
                    MessageBox.Show("Se ha eliminado el recibo.", "Exito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    btnBuscarRecibo_Click(Nothing, Nothing)
                    RefrescarSaldo()
                End If
            End If
        Else
            MessageBox.Show("Ud. No esta autorizado para la operacion que desea realizar", "Cancelado", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub btnConciliarRecibo_Click(sender As Object, e As EventArgs) Handles btnConciliarRecibo.Click
        If dgvRecibos.SelectedRows.Count = 1 Then
            ' The dialog is disposed by Using once closed; the list and balances reload only when
            ' it returns OK.
            Using frm As New FrmConciliarReciboPrueba(ClsVariablesSesion.Instancia, dgvRecibos.CurrentRow.DataBoundItem)
                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    btnBuscarRecibo_Click(Nothing, Nothing)
                    RefrescarSaldo()
                End If
            End Using
        End If
    End Sub

    Private Sub FrmGestionCliente_KeyDown_1(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If modEstilos.ClsEstilo.PresionoPrueba(e) Then
            ' The configured hidden key toggles the hidden controls and, through RefrescarSaldo,
            ' the parenthesized amounts.
            visiblePrueba = Not visiblePrueba
            MostrarOcultarPrueba()
            RefrescarSaldo()
        End If
    End Sub

    Private Sub MostrarOcultarPrueba()
        ' Walks the whole form so every control or menu item whose name contains "_pruebav"
        ' follows visiblePrueba.
        VisibleHijos(Me)
        If cfg_Configuracion.Param_USA_RECIBO_MULTICOLOR Then
            ' Runs after the walk, so configuration decides this button's visibility: with
            ' multicolor off it is shown even when visiblePrueba is False.
            btnRecibo_PruebaV.Visible = False
        Else
            btnRecibo_PruebaV.Visible = True
        End If
    End Sub

    Private Sub VisibleControl(ByVal c As Object)
        If c.Name.ToLower.Contains("_pruebav") Then
            c.Visible = visiblePrueba
        End If
    End Sub

    Private Sub dgvGrillas_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvRecibos.KeyDown
        Select Case e.KeyCode
            Case Keys.F12
                ' F12 opens the accounting-entry report for the selected receipt, only for
                ' authorized users with a current row; ClsRec.Recibo already holds that receipt.
                If usuario_autorizado.EstaAutorizado("REPORTE ASIENTO CONTABLE", "Habilita a ver el asiento contable de una operación.", 0) Then
                    If sender Is dgvRecibos Then
                        If dgvRecibos.CurrentRow IsNot Nothing Then
                            ClsReportes.reporteOperacionInterna(ClsRec.Recibo, ClsVariablesSesion.Instancia)
                        End If
                    End If
                End If

            Case Else

        End Select
    End Sub

    Private Sub dgvRecibos_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvRecibos.DataBindingComplete
        For Each dgr As DataGridViewRow In dgvRecibos.Rows
            Dim oRecibo As recibo = dgr.DataBoundItem
            Dim lstImgToShow As New List(Of Image)
            ' Annulled receipts are drawn with strikethrough; others are reset to regular so a
            ' reused row style does not keep an old strikethrough.
            If oRecibo.anulado > 0 Then
                dgr.DefaultCellStyle.Font = New Font(dgvRecibos.DefaultCellStyle.Font.FontFamily, dgvRecibos.DefaultCellStyle.Font.Size, FontStyle.Strikeout)

            Else
                dgr.DefaultCellStyle.Font = New Font(dgvRecibos.DefaultCellStyle.Font.FontFamily, dgvRecibos.DefaultCellStyle.Font.Size, FontStyle.Regular)
            End If
            ' Only "RECIBO.COMPROBANTE_ENVIADO" characteristics are collected, oldest first; each
            ' adds its image, if it has one, and one tooltip line with date, description and any
            ' trimmed observation.
            For Each asig As recibo_caracteristica In oRecibo.lst_ReciboCaracteristica.FindAll(Function(x) x.Caracteristica.tipo = "RECIBO.COMPROBANTE_ENVIADO").OrderBy(Function(x) x.inicio).ToList
                If asig.Caracteristica.vImagen(True, False) IsNot Nothing Then lstImgToShow.Add(asig.Caracteristica.vImagen(True, False))
                dgr.Cells(colImg.Index).ToolTipText &= asig.inicio.ToString("g") & " " & asig.Caracteristica.descripcion & IIf(asig.observacion_inicio.Trim.Length = 0, "", ": " & asig.observacion_inicio.Trim) & vbNewLine
            Next


            If lstImgToShow.Count > 0 Then
                ' Several images are merged into one cell image; with none, the "vacio" resource
                ' fills the cell.
                dgr.Cells(colImg.Index).Value = UnirImagenes(lstImgToShow, 1)
            Else
                dgr.Cells(colImg.Index).Value = My.Resources.Resources.vacio
            End If
        Next
    End Sub

    Private Sub lklCuotasPendientes_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        ' Opens DlgCuotasCliente for the current client as a modeless window in normal state, so
        ' this form stays usable.
        Dim ct As New DlgCuotasCliente(Cls.Cliente, Nothing, Nothing, False, True, True, False, False)
        ct.WindowState = FormWindowState.Normal
        ct.Show()
    End Sub

    Private Sub VisibleHijos(ByVal c As Object)
        Dim ctrl As Control = TryCast(c, Control)
        If ctrl IsNot Nothing Then
            ' Mostrar/ocultar el control actual si cumple la condición
            If Not String.IsNullOrEmpty(ctrl.Name) AndAlso ctrl.Name.ToLower.Contains("_pruebav") Then
                ctrl.Visible = visiblePrueba
            End If

            ' Recorrer controles hijos de forma recursiva
            For Each child As Control In ctrl.Controls
                VisibleHijos(child)
            Next

            ' Si el control es un ToolStrip, recorrer sus ToolStripItems
            Dim unToolStrip = TryCast(ctrl, ToolStrip)
            If unToolStrip IsNot Nothing Then
                For Each toolItem As ToolStripItem In unToolStrip.Items
                    VisibleHijos(toolItem)
                Next
            End If

            ' Si hay un ContextMenuStrip asignado, revisar sus ToolStripItem
            If ctrl.ContextMenuStrip IsNot Nothing Then
                For Each toolItem As ToolStripItem In ctrl.ContextMenuStrip.Items
                    VisibleHijos(toolItem)
                Next
            End If
        Else
            ' No es un control; tal vez sea un ToolStripItem o algo similar.
            ' Comprobar si es un ToolStripItem
            Dim toolItem = TryCast(c, ToolStripItem)
            If toolItem IsNot Nothing Then
                ' Mostrar/ocultar el item si cumple la condición
                If Not String.IsNullOrEmpty(toolItem.Name) AndAlso toolItem.Name.ToLower.Contains("_pruebav") Then
                    toolItem.Visible = visiblePrueba
                End If

                ' Si el ToolStripItem tiene DropDownItems (ToolStripDropDownItem), recorrer esos sub-items
                Dim dropDownProp = toolItem.GetType().GetProperty("DropDownItems")
                If dropDownProp IsNot Nothing Then
                    Dim items = TryCast(dropDownProp.GetValue(toolItem, Nothing), IEnumerable)
                    If items IsNot Nothing Then
                        For Each subItem In items
                            VisibleHijos(subItem)
                        Next
                    End If
                End If
            End If
        End If
    End Sub


    Private Function getConciliado(ByRef cbx As Windows.Forms.ComboBox) As Nullable(Of Boolean)
        If cbx.Text = "SI" Then
            getConciliado = False
        ElseIf cbx.Text = "NO" Then
            getConciliado = True
        Else
            getConciliado = Nothing
        End If
    End Function
End Class
