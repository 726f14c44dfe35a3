Partial Class FrmAdmFacturasVta
    Inherits System.Windows.Forms.Form

    Friend WithEvents spcFacturas As System.Windows.Forms.SplitContainer
    Friend WithEvents gbxFacturas As System.Windows.Forms.GroupBox
    Friend WithEvents gbxLineas As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents spcFacAbajo As System.Windows.Forms.SplitContainer
    Friend WithEvents pbxFoto As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents formapagoDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents importeDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ImportePesos As System.Windows.Forms.DataGridViewTextBoxColumn
    Protected Friend WithEvents tsdFactura As System.Windows.Forms.ToolStripDropDownButton
    Protected Friend WithEvents btnNuevaFac As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnFacturaPrueba As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tsSeparadorCheques As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents btnDevolverChequeRechazado As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Protected Friend WithEvents dtpHasta As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents dtpDesde As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents dgvFacturas As System.Windows.Forms.DataGridView
    Protected Friend WithEvents dgvFacturaLineas As System.Windows.Forms.DataGridView
    Protected Friend WithEvents dgvPagos As System.Windows.Forms.DataGridView
    Protected Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Protected Friend WithEvents tsFactura As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents cmsFacturas As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents btnAnularFactura As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnFacNotaCredDevol As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnSepFac2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents btnImprimirFactura As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnImprimirFacturaA4 As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnImprimirGiftCard As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnSepFacSuperUsu As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents tsSepOrdenEntrega As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents btnGenerarOrdenEntrega As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnSuperUsuario As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnFacReasiento As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnConciliarPrueba As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnFacModificarVendedor As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnModifFormaPago As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnModificarNro As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnEnviarFiscal As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnEnviarMailFactura As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cbxSucursal As System.Windows.Forms.ComboBox
    Public WithEvents tbcPestanias As System.Windows.Forms.TabControl
    Public WithEvents tbpFacturas As System.Windows.Forms.TabPage
    Friend WithEvents btnEliminarFactura As ToolStripMenuItem
    Friend WithEvents btnFacNotaCredConc As ToolStripMenuItem
    Friend WithEvents btnFacNotaDebito As ToolStripMenuItem
End Class
