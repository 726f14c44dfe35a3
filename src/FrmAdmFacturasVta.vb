' Designer-generated part of the form that declares its menu items and grid columns and releases
' its component container when disposed. It also holds a date range, a factura entity, two fonts
' shared by every instance and an event that other code can subscribe to.
Imports modEntities
Imports modEstilos

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmAdmFacturasVta
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes the base Dispose run even if disposing the components throws.
        Try
            ' components is disposed only on an explicit Dispose (disposing True), not during
            ' finalization, and it may be Nothing if no component was ever added.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Base disposal runs in both cases and releases the form's own resources.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets Handles clauses bind click handlers to these menu items.
    ''' </summary>
    Friend WithEvents btnActualizarElvafen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colCondicionVenta As DataGridViewTextBoxColumn
    Friend WithEvents colTicketProforma As DataGridViewTextBoxColumn
    Friend WithEvents colEstado As DataGridViewTextBoxColumn
    Friend WithEvents colPago As DataGridViewTextBoxColumn
    Friend WithEvents colCuotas As DataGridViewTextBoxColumn
    Friend WithEvents colCuotaImporte As DataGridViewTextBoxColumn
    Friend WithEvents colDeuda As DataGridViewTextBoxColumn
    Friend WithEvents colFechaUltCobro As DataGridViewTextBoxColumn
    Friend WithEvents colUltLiq As DataGridViewTextBoxColumn
    Friend WithEvents colLegajo As DataGridViewTextBoxColumn
    Friend WithEvents SucursalNombre As DataGridViewTextBoxColumn
    Friend WithEvents UsuarioNombre As DataGridViewTextBoxColumn
    Friend WithEvents colFacSucursal As DataGridViewTextBoxColumn
    Friend WithEvents observacion As DataGridViewTextBoxColumn
    Friend WithEvents colOE As DataGridViewTextBoxColumn
    Friend WithEvents colFacturaRelacionada As DataGridViewTextBoxColumn
    Friend WithEvents colCae As DataGridViewTextBoxColumn
    Friend WithEvents btnImprimirSinGarantia As ToolStripMenuItem
    Friend WithEvents btnImprimirSinPrecios As ToolStripMenuItem
    Friend WithEvents btnDistBelvitix As ToolStripMenuItem
    Friend WithEvents btnCzImprimirChequera As ToolStripMenuItem
    Friend WithEvents btnCzImprimirRemito As ToolStripMenuItem
    Friend WithEvents btnCzImprimirRemitoSinValor As ToolStripMenuItem
    Friend WithEvents btnCzImprimirRemitoFactura As ToolStripMenuItem
    Friend WithEvents btnCzModificarLegajo As ToolStripMenuItem
    Friend WithEvents btnCzModificarFecha As ToolStripMenuItem

    ''' <summary>
    ''' desde and hasta are Protected, so derived forms can read and set the date range.
    ''' </summary>
    Protected desde As Date
    Protected hasta As Date
    ''' <summary>
    ''' Stays Nothing until code assigns a factura.
    ''' </summary>
    Protected facturaAUbicar As factura


    ''' <summary>
    ''' Because these fonts are Shared, one Font object serves all instances of the form, and both
    ''' start as Nothing until assigned.
    ''' </summary>
    Private Shared fontRegular As Font = Nothing
    Private Shared fontStrikeout As Font = Nothing

    ''' <summary>
    ''' Handlers attach with AddHandler or Handles, and raising the event with no subscriber does
    ''' nothing.
    ''' </summary>
    Public Event RefreshNeeded As RefreshNeededEventHandler

End Class
