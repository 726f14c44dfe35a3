Imports modPermisos

''' <summary>Ventana principal (MDI): su menú abre cada pantalla del módulo que ninguna otra abre.</summary>
Public Class FrmPrincipal
    Inherits Form

    ''' <summary>
    ''' The only top-level menu item; the constructor fills its drop-down with one entry per element
    ''' of Pantallas, in list order, and it is public, so other code can reach it.
    ''' </summary>
    Public ReadOnly mnuVentas As New ToolStripMenuItem("Ventas")

    ''' <summary>Las pantallas del menú: título y cómo se crea cada una.</summary>
    Public Shared ReadOnly Pantallas As New List(Of KeyValuePair(Of String, Func(Of Form))) From {
        New KeyValuePair(Of String, Func(Of Form))("Venta ágil", Function() New FrmVentaAgilProdCant),
        New KeyValuePair(Of String, Func(Of Form))("Facturas", Function() New FrmAdmFacturasVta),
        New KeyValuePair(Of String, Func(Of Form))("Factura de cliente", Function() New FrmFacturaCliente(New modEntities.entidad, True)),
        New KeyValuePair(Of String, Func(Of Form))("Factura de cliente por cantidades", Function() New FrmFacturaClienteCantidad(New modEntities.entidad, "VENTA", True, modEntities.ClsVariablesSesion.Instancia)),
        New KeyValuePair(Of String, Func(Of Form))("Prefacturas", Function() New FrmAdmPrefacturas),
        New KeyValuePair(Of String, Func(Of Form))("Anular facturas", Function() New FrmAnularFacturas),
        New KeyValuePair(Of String, Func(Of Form))("Correlatividad de facturas", Function() New FrmCorrelatividadFc),
        New KeyValuePair(Of String, Func(Of Form))("Actualizar costos de facturas", Function() New FrmActualizarCostosFacturas),
        New KeyValuePair(Of String, Func(Of Form))("Pedidos", Function() New FrmAdmPedidos),
        New KeyValuePair(Of String, Func(Of Form))("Pedido con alta de cliente", Function() New FrmPedidoDalvoRo(modEntities.ClsVariablesSesion.Instancia)),
        New KeyValuePair(Of String, Func(Of Form))("Presupuesto", Function() New FrmPresupuesto),
        New KeyValuePair(Of String, Func(Of Form))("Presupuestos", Function() New FrmAdmPresupuestos),
        New KeyValuePair(Of String, Func(Of Form))("Contratos", Function() New FrmContrato),
        New KeyValuePair(Of String, Func(Of Form))("Servicios", Function() New FrmServicios),
        New KeyValuePair(Of String, Func(Of Form))("Facturar contratos", Function() New FrmFacturarContratos),
        New KeyValuePair(Of String, Func(Of Form))("Devengamientos", Function() New FrmAdmDevengamientos(New List(Of String) From {"FACTURACION MASIVA", "FACTURAR PEDIDOS"})),
        New KeyValuePair(Of String, Func(Of Form))("Devengamiento de intereses punitorios", Function() New FrmDevengamientoIntPunitorios),
        New KeyValuePair(Of String, Func(Of Form))("Convenios con bancos", Function() New FrmConvenioBanco),
        New KeyValuePair(Of String, Func(Of Form))("Tareas", Function() New FrmAdmTareas),
        New KeyValuePair(Of String, Func(Of Form))("Ventas online", Function() New FrmGestionVentasOnline),
        New KeyValuePair(Of String, Func(Of Form))("Carritos web", Function() New FrmAdmCarritosZalritix),
        New KeyValuePair(Of String, Func(Of Form))("Gift cards", Function() New FrmAdmGiftCards),
        New KeyValuePair(Of String, Func(Of Form))("Configurar gift cards", Function() New FrmConfigurarGiftCard),
        New KeyValuePair(Of String, Func(Of Form))("Nueva promoción", Function() New FrmPromocionNueva),
        New KeyValuePair(Of String, Func(Of Form))("Promoción pronto consumo", Function() New FrmPromocionProntoConsumo),
        New KeyValuePair(Of String, Func(Of Form))("Vencimiento de productos", Function() New FrmAdmVencimientoProductos),
        New KeyValuePair(Of String, Func(Of Form))("Comisiones por rubro", Function() New FrmComisionesRubros),
        New KeyValuePair(Of String, Func(Of Form))("Ranking de vendedores", Function() New FrmReporteRanking),
        New KeyValuePair(Of String, Func(Of Form))("Ventas por vendedor y categoría", Function() New FrmReporteProductoRefinanciacion),
        New KeyValuePair(Of String, Func(Of Form))("Retenciones", Function() New FrmRetencionesMostrar(modEntities.ClsVariablesSesion.Instancia)),
        New KeyValuePair(Of String, Func(Of Form))("Promociones con cupón", Function() New FrmPromocionCupon),
        New KeyValuePair(Of String, Func(Of Form))("Promociones pronto consumo en stock", Function() New FrmAdmPromocionProntoConsumoEnStock),
        New KeyValuePair(Of String, Func(Of Form))("Condiciones de comisión", Function() New FrmComisionCondicion(modEntities.ClsVariablesSesion.Instancia)),
        New KeyValuePair(Of String, Func(Of Form))("Objetivos de ventas", Function() New FrmComisionObjetivoVentas(modEntities.ClsVariablesSesion.Instancia)),
        New KeyValuePair(Of String, Func(Of Form))("Configurar comisión por objetivo", Function() New FrmConfigurarComisionObjetivo),
        New KeyValuePair(Of String, Func(Of Form))("Asignación de comisiones", Function() New FrmAsignacionDeComision(modEntities.ClsVariablesSesion.Instancia)),
        New KeyValuePair(Of String, Func(Of Form))("CAI", Function() New FrmCai),
        New KeyValuePair(Of String, Func(Of Form))("Consultar comprobantes electrónicos", Function() New FrmFECompConsultar),
        New KeyValuePair(Of String, Func(Of Form))("Comprobantes recibidos", Function() New FrmFECompRecibidos)
    }

    ''' <summary>
    ''' Builds the MDI host window and its single menu, wiring each entry in Pantallas to a click
    ''' handler that creates and shows its screen.
    ''' </summary>
    Public Sub New()
        Text = "Ventas"
        ' Turns the window into an MDI container so the screens opened from the menu can be hosted
        ' inside it as child windows.
        IsMdiContainer = True
        Bounds = Screen.PrimaryScreen.WorkingArea ' sin gestor de ventanas (Xvfb) Maximized no se aplica
        ' Maximizing is still requested after the bounds are set, so under a window manager the
        ' form maximizes normally while the explicit bounds already cover the work area.
        WindowState = FormWindowState.Maximized
        ' A new strip is created here and then used both as the form's main menu and as a control
        ' of the form.
        Dim menu As New MenuStrip
        menu.Items.Add(mnuVentas)
        ' Entries are added in the order they appear in Pantallas, so reordering that list
        ' reorders the menu.
        For Each p In Pantallas
            ' The factory is copied into a variable declared inside the loop body, so each click
            ' handler captures its own factory rather than one shared loop variable that would end
            ' on the last entry.
            Dim crear = p.Value
            ' The factory runs on every click, not at startup, so no screen is constructed until
            ' the user picks it, and each click builds a fresh form before loadForm prepares it
            ' and Show opens it modelessly; the Nothing argument means the item has no image.
            mnuVentas.DropDownItems.Add(p.Key, Nothing, Sub() ClsPermisos.loadForm(crear(), False).Show())
        Next
        ' Registering the strip as MainMenuStrip lets Windows Forms merge the menus of MDI child
        ' windows into it.
        MainMenuStrip = menu
        ' A MenuStrip docks to the top by default, so adding it to the controls is enough to place
        ' it above the MDI client area.
        Controls.Add(menu)
    End Sub
End Class
