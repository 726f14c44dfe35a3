<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFacturaClienteCantidad
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents dgvLineas As DataGridView
    Friend WithEvents txtCodigoProducto As TextBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents lblPtoVta As Label
    Friend WithEvents txtNroFact As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents btnSalir As ToolStripButton
    Friend WithEvents ToolStripLabel1 As ToolStripLabel
    Friend WithEvents lblTotalFactura As Label
    Friend WithEvents dtpFecha As DateTimePicker
    Friend WithEvents Label6 As Label
    Friend WithEvents txtObservacion As TextBox
    Friend WithEvents gbxPagos As GroupBox
    Friend WithEvents dgvPago As DataGridView
    Friend WithEvents lblDiferencia As Label
    Friend WithEvents lblTotalPago As Label
    Friend WithEvents erpError As ErrorProvider
    Friend WithEvents lblPromocion As Label
    Friend WithEvents lblTitulo As Label
    Friend WithEvents btnImprimirPrefactura As ToolStripButton
    Friend WithEvents cbxVendedor As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents lblNroFiscal As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents cbxPtoVta As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtDescripcion As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents cmsLinea As ContextMenuStrip
    Friend WithEvents btnPromocion As ToolStripMenuItem
    Friend WithEvents btnPromoTodaLinea As ToolStripMenuItem
    Friend WithEvents btnTodoFacturaProporcion As ToolStripMenuItem
    Friend WithEvents btnAgregarDesc As ToolStripMenuItem
    Friend WithEvents btnSelCantidad As ToolStripMenuItem
    Friend WithEvents cmsPagos As ContextMenuStrip
    Friend WithEvents btnAgregarPago As ToolStripMenuItem
    Friend WithEvents btnModificarPago As ToolStripMenuItem
    Friend WithEvents btnEliminarPago As ToolStripMenuItem
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents gbxLineas As GroupBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents toolOpcion As ToolStripDropDownButton
    Friend WithEvents btnBuscarProducto As ToolStripMenuItem
    Friend WithEvents btnBuscarServicio As ToolStripMenuItem
    Friend WithEvents btnBuscarCheque As ToolStripMenuItem
    Friend WithEvents btnBuscarCombo As ToolStripMenuItem
    Friend WithEvents btnBuscarPromociones As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents btnPromoIndividual As ToolStripMenuItem
    Friend WithEvents lblTipoFactura As Label
    Friend WithEvents splitPrincipal As SplitContainer
    Friend WithEvents gbxFacturaImpuesto As GroupBox
    Friend WithEvents btnFacturaImpuesto As Button
    Friend WithEvents dgvFacturaImpuesto As DataGridView
    Friend WithEvents colImpuestoImporte As DataGridViewTextBoxColumn
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents cmsFacturaImpuesto As ContextMenuStrip
    Friend WithEvents btnAgregarImpuesto As ToolStripMenuItem
    Friend WithEvents btnModificarImpuesto As ToolStripMenuItem
    Friend WithEvents btnQuitarImpuesto As ToolStripMenuItem
    Friend WithEvents btnAgregarAnticipo As ToolStripMenuItem
    Friend WithEvents btnModificarImporte As ToolStripMenuItem
    Friend WithEvents txtExpediente As TextBox
    Friend WithEvents chkExpediente As CheckBox
    Friend WithEvents formapagoDataGridView As DataGridViewTextBoxColumn
    Friend WithEvents importeDataGridView As DataGridViewTextBoxColumn
    Friend WithEvents ImportePesos As DataGridViewTextBoxColumn
    Friend WithEvents loteDataGridView As DataGridViewTextBoxColumn
    Friend WithEvents cuponDataGridView As DataGridViewTextBoxColumn
    Friend WithEvents Conciliado As DataGridViewTextBoxColumn
    Friend WithEvents btnModificarPrecio As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents chkConciliar As CheckBox
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents btnGuardar As ToolStripButton
    Friend WithEvents chkCobrarEnReparto As CheckBox
    Friend WithEvents Cantidad As DataGridViewTextBoxColumn
    Friend WithEvents colCodigo As DataGridViewTextBoxColumn
    Friend WithEvents descripcion As DataGridViewTextBoxColumn
    Friend WithEvents Precio As DataGridViewTextBoxColumn
    Friend WithEvents bonificacion As DataGridViewTextBoxColumn
    Friend WithEvents IVA As DataGridViewTextBoxColumn
    Friend WithEvents SubTotal As DataGridViewTextBoxColumn
    Friend WithEvents colDeposito As DataGridViewTextBoxColumn
    Friend WithEvents producto_id As DataGridViewTextBoxColumn
    Friend WithEvents promocion_linea_id As DataGridViewTextBoxColumn

    Private tipoDeBonificacionUtilizada As String
    Private TotalPedido As Decimal
    Private TotalPago As Decimal
End Class
