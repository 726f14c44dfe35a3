Imports modPermisos

''' <summary>Ventana principal (MDI): su menú abre cada pantalla del módulo que ninguna otra abre.</summary>
Public Class FrmPrincipal
    Inherits Form

    Public ReadOnly mnuVentas As New ToolStripMenuItem("Ventas")

    ''' <summary>Las pantallas del menú: título y cómo se crea cada una.</summary>
    Public Shared ReadOnly Pantallas As New List(Of KeyValuePair(Of String, Func(Of Form))) From {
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
