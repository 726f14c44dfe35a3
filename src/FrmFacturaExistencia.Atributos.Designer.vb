Partial Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    Private WithEvents chkObservaciones As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents gbxVendedor As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pbxAutorizarVendedor As System.Windows.Forms.PictureBox
    Friend WithEvents gbxPagos As System.Windows.Forms.GroupBox
    Friend WithEvents erpWarning As System.Windows.Forms.ErrorProvider
    Friend WithEvents lblListaPrecios As System.Windows.Forms.Label
    Friend WithEvents spcPagos As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvPago As System.Windows.Forms.DataGridView
    Friend WithEvents formapagoDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents importeDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ImportePesos As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents loteDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cuponDataGridView As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Conciliado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents spcListaPagos As System.Windows.Forms.SplitContainer
    Friend WithEvents spcPieObs As System.Windows.Forms.SplitContainer
    Friend WithEvents spcPieIzq As System.Windows.Forms.SplitContainer
    Friend WithEvents spcPieDcha As System.Windows.Forms.SplitContainer
    Friend WithEvents cbxSucursalCliente As System.Windows.Forms.ComboBox
    Friend WithEvents tmrMje As System.Windows.Forms.Timer
    Friend WithEvents spcPresupOtros As System.Windows.Forms.SplitContainer
    Friend WithEvents spcPrefacFac As System.Windows.Forms.SplitContainer
    Friend WithEvents btnVerUtilidades As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblFecha As System.Windows.Forms.Label
    Friend WithEvents pbxAutorizarModFecha As System.Windows.Forms.PictureBox
    Friend WithEvents spcFecha As System.Windows.Forms.SplitContainer
    Friend WithEvents btnBonificarPrecio As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dtpVencimiento As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblVencimiento As System.Windows.Forms.Label
    Friend WithEvents spcGeneral As System.Windows.Forms.SplitContainer
End Class
