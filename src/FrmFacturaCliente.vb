' Holds the form's control references, its running Decimal totals and the Dispose override that
' releases the designer's component container. Because the controls are declared WithEvents,
' methods in the class can attach to their events with Handles clauses. The totals begin at zero
' when the form is constructed and keep whatever value class code last gave them, for as long as
' the form instance lives.
Imports modFiscal
Imports modReportes
Imports modWebServices
Imports modProduccion
Imports modEstilos
Imports modFunciones
Imports modEntidad
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFacturaCliente
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even when disposing the container throws, so the
        ' form's window handle and base resources are still released.
        Try
            ' Managed components are released only on the explicit Dispose path (disposing True),
            ' because on the finalizer path they may already have been collected; the container is
            ' Nothing when the designer created no components, and the Nothing check skips it in
            ' that case.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base call comes last so the form's own cleanup runs after its child components
            ' have been released.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods declared with Handles on this field receive the control's events,
    ''' and assigning a different control to the field moves those handlers to it.
    ''' </summary>
    Friend WithEvents txtServicio As System.Windows.Forms.TextBox
    Friend WithEvents btnAgregarAnticipo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnModificarImporte As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents spcLineas As System.Windows.Forms.SplitContainer
    Friend WithEvents pbxAutorizarVendedor As System.Windows.Forms.PictureBox
    Friend WithEvents cbxPtoVta As System.Windows.Forms.ComboBox
    Friend WithEvents ToolTipValidar As System.Windows.Forms.ToolTip
    Friend WithEvents tmrAbrir As System.Windows.Forms.Timer
    Friend WithEvents chkConsumidorFinal As System.Windows.Forms.CheckBox
    Friend WithEvents lblConsumidorFinal As System.Windows.Forms.Label
    Friend WithEvents pnlFiscal As System.Windows.Forms.Panel
    Friend WithEvents btnModificarCantidad As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnRecargo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkOrdenEntrega As System.Windows.Forms.CheckBox
    Friend WithEvents lblObservPie As System.Windows.Forms.Label
    Friend WithEvents btnPromocion As System.Windows.Forms.Button
    Friend WithEvents btnCheques As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnModificarCliente As System.Windows.Forms.Button
    Friend WithEvents erpInfo As System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' Keeping each grid column as a field lets code refer to the column object directly instead of
    ''' looking it up by name or index in the Columns collection.
    ''' </summary>
    Friend WithEvents Cantidad As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFacturaLinea As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents codBarra As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents descripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents depositocolumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Precio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents bonificacion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colInteres As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IVA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SubTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents producto_id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents trabajo_orden_id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents promocion_linea_id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLstLineas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents formapagoDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents importeDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ImportePesos As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents loteDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cuponDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Conciliado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnModificarDescuento As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnVerAgrupacion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents cmsObservaciones As ContextMenuStrip
    Friend WithEvents btnCopiarPropProductos As ToolStripMenuItem

    'VARIABLES PRIVADAS DEL FORMULARIO
    '-------------------------------------------------------------------------    

    Private colorFore, colorBack, colorSelFore, colorSelBack As Object

    ''' <summary>
    ''' Decimal keeps money sums in base ten, so adding amounts such as 0.1 and 0.2 gives exactly
    ''' 0.3, with none of the binary rounding drift that Double would add.
    ''' </summary>
    Private TotalPedido As Decimal
    Private TotalPago As Decimal
    Private TotalIntereses As Decimal
    Private Total As Decimal
    Private TotalPromo As Decimal

End Class
