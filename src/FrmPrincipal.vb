Imports modPermisos

''' <summary>Ventana principal (MDI): su menú abre cada pantalla del módulo que ninguna otra abre.</summary>
Public Class FrmPrincipal
    Inherits Form

    Public ReadOnly mnuVentas As New ToolStripMenuItem("Ventas")

    ''' <summary>Las pantallas del menú: título y cómo se crea cada una.</summary>
    Public Shared ReadOnly Pantallas As New List(Of KeyValuePair(Of String, Func(Of Form))) From {
        New KeyValuePair(Of String, Func(Of Form))("Pedidos", Function() New FrmAdmPedidos),
        New KeyValuePair(Of String, Func(Of Form))("Pedido con alta de cliente", Function() New FrmPedidoDalvoRo(modEntities.ClsVariablesSesion.Instancia)),
        New KeyValuePair(Of String, Func(Of Form))("Presupuesto", Function() New FrmPresupuesto),
        New KeyValuePair(Of String, Func(Of Form))("Presupuestos", Function() New FrmAdmPresupuestos),
        New KeyValuePair(Of String, Func(Of Form))("Factura de cliente", Function() New FrmFacturaCliente(New modEntities.entidad, True)),
        New KeyValuePair(Of String, Func(Of Form))("Factura de cliente por cantidades", Function() New FrmFacturaClienteCantidad(New modEntities.entidad, "VENTA", True, modEntities.ClsVariablesSesion.Instancia))
    }

    Public Sub New()
        Text = "Ventas"
        IsMdiContainer = True
        WindowState = FormWindowState.Maximized
        Dim menu As New MenuStrip
        menu.Items.Add(mnuVentas)
        For Each p In Pantallas
            Dim crear = p.Value
            mnuVentas.DropDownItems.Add(p.Key, Nothing, Sub() ClsPermisos.loadForm(crear(), False).Show())
        Next
        MainMenuStrip = menu
        Controls.Add(menu)
    End Sub
End Class
