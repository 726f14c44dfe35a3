' Declares part of a designer-generated contract form: grid columns, grids, tool-strip menu items,
' a context menu, a split container, a tab page, a label and a button. Alongside these controls it
' keeps six color fields and a list of contract objects, none of which are assigned here. Every
' control field is declared WithEvents, so handlers in other parts of the class can bind to them
' with Handles clauses.
Imports modEstilos
Imports modEntities
Imports MySql.Data.MySqlClient
Imports Telerik.WinControls.UI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmContrato
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, any Handles-clause handler follows the field: assigning a new control to
    ''' the field detaches handlers from the old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents DataGridViewTextBoxColumn18 As DataGridViewTextBoxColumn
    Friend WithEvents colCodigo As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn19 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn20 As DataGridViewTextBoxColumn
    Friend WithEvents btnPrefactura As ToolStripMenuItem
    Friend WithEvents btnPreCuota As ToolStripMenuItem
    Friend WithEvents btnPreGarantia As ToolStripMenuItem
    Friend WithEvents tbpEntidades As TabPage
    Friend WithEvents dgvEntidades As DataGridView
    Friend WithEvents spcTodo As SplitContainer
    Friend WithEvents lblFacturas As Label
    Friend WithEvents dgvFacturas As DataGridView
    Friend WithEvents btnVerComprobantes As Button
    Friend WithEvents colFechaFactura As DataGridViewTextBoxColumn
    Friend WithEvents colNroFactura As DataGridViewTextBoxColumn
    Friend WithEvents colTotalFactura As DataGridViewTextBoxColumn
    Friend WithEvents cmsFacturas As ContextMenuStrip
    Friend WithEvents btnImprimir As ToolStripMenuItem
    Friend WithEvents colApeYNom As DataGridViewTextBoxColumn
    Friend WithEvents colNroDocumento As DataGridViewTextBoxColumn
    Friend WithEvents colRelacion As DataGridViewTextBoxColumn
    Friend WithEvents colDiasCarencia As DataGridViewTextBoxColumn
    Friend WithEvents btnRenovar As ToolStripMenuItem
    Friend WithEvents btnModificarImportes As ToolStripMenuItem
    Friend WithEvents colNroContrato As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn8 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn11 As DataGridViewTextBoxColumn
    Friend WithEvents colClienteApeyNom As DataGridViewTextBoxColumn
    Friend WithEvents colTelefono As DataGridViewTextBoxColumn
    Friend WithEvents colFormaPago As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn12 As DataGridViewTextBoxColumn
    ''' <summary>
    ''' Unlike the text columns around it, this column renders an image in each cell instead of a
    ''' string.
    ''' </summary>
    Friend WithEvents colGarantia As DataGridViewImageColumn
    Friend WithEvents colProxVencimiento As DataGridViewTextBoxColumn
    Friend WithEvents colFechaVencimiento As DataGridViewTextBoxColumn
    Friend WithEvents colCuotasPagas As DataGridViewTextBoxColumn
    Friend WithEvents colCuotasImpagas As DataGridViewTextBoxColumn
    Friend WithEvents btnModificarTitular As ToolStripMenuItem
    Friend WithEvents DataGridViewTextBoxColumn13 As DataGridViewTextBoxColumn
    Friend WithEvents colFechaAlta As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn14 As DataGridViewTextBoxColumn
    Friend WithEvents colServDiasCarencia As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn15 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn16 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn17 As DataGridViewTextBoxColumn

    ''' <summary>
    ''' These are plain fields, not WithEvents, so they raise no events. Each holds the default
    ''' Color value, which equals Color.Empty, until it is assigned.
    ''' </summary>
    Private colFore As Drawing.Color
    Private colBack As Drawing.Color
    Private colSelFore As Drawing.Color
    Private colSelBack As Drawing.Color
    Private colorProximoAVencer As Drawing.Color
    Private colorCuotasImpagas As Drawing.Color

    ''' <summary>
    ''' The list has no initializer, so it is Nothing until it is assigned, and code that reads it
    ''' before then must allow for that.
    ''' </summary>
    Private lstContratoAMostrar As List(Of contrato)
End Class
