Partial Public Class FrmFacturaConGarantiaSeparada
    Inherits System.Windows.Forms.Form

    Friend WithEvents spcFacturaDeProductos As System.Windows.Forms.SplitContainer
    Friend WithEvents gbxFacturaProductos As System.Windows.Forms.GroupBox
    Friend WithEvents gbxFacturaProductosLineas As System.Windows.Forms.GroupBox
    Protected Friend WithEvents dgvFacturaProductos As System.Windows.Forms.DataGridView
    Protected Friend WithEvents dgvFacturaProductosLinea As System.Windows.Forms.DataGridView
    Protected Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents tbcPestanias As System.Windows.Forms.TabControl
    Public WithEvents tbpPrefacturas As System.Windows.Forms.TabPage
    Friend WithEvents spcGeneralDeFacturas As System.Windows.Forms.SplitContainer
    Friend WithEvents spcFacturaDeGarantias As System.Windows.Forms.SplitContainer
    Friend WithEvents gbxFacturaGarantia As System.Windows.Forms.GroupBox
    Protected Friend WithEvents dgvFacturaGarantia As System.Windows.Forms.DataGridView
    Friend WithEvents gbxFacturaGarantiaLineas As System.Windows.Forms.GroupBox
    Protected Friend WithEvents dgvFacturaGarantiaLineas As System.Windows.Forms.DataGridView
    Friend WithEvents spcGeneral As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlTipoNroFacturas As System.Windows.Forms.Panel
    Friend WithEvents lblCompFactProd As System.Windows.Forms.Label
    Friend WithEvents txtNroFactProd As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cbxPtoVtaFactProd As System.Windows.Forms.ComboBox
    Friend WithEvents erpWarning As System.Windows.Forms.ErrorProvider
    Friend WithEvents colTipo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFacNro As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents totalDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPago As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SucursalNombre As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UsuarioNombre As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents observacion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Cantidad As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents codBarra As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents descripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colBultos As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Precio As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents bonificacion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPrefacLinInteres As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IVA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SubTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents producto_id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents trabajo_orden_id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents promocion_linea_id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents producto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colLinPrefacturaLinea As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn17 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn18 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn19 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn20 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn21 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn22 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn23 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn24 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn25 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn26 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn27 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
