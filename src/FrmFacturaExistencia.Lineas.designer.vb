Partial Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    Friend WithEvents colCantidad As DataGridViewTextBoxColumn
    Friend WithEvents colMagnitud As DataGridViewTextBoxColumn
    Friend WithEvents colFacturaLinea As DataGridViewTextBoxColumn
    Friend WithEvents codBarra As DataGridViewTextBoxColumn
    Friend WithEvents descripcion As DataGridViewTextBoxColumn
    Friend WithEvents colCantPorBulto As DataGridViewTextBoxColumn
    Friend WithEvents colDeposito As DataGridViewTextBoxColumn
    Friend WithEvents Precio As DataGridViewTextBoxColumn
    Friend WithEvents bonificacion As DataGridViewTextBoxColumn
    Friend WithEvents colInteres As DataGridViewTextBoxColumn
    Friend WithEvents IVA As DataGridViewTextBoxColumn
    Friend WithEvents SubTotal As DataGridViewTextBoxColumn
    Friend WithEvents producto_id As DataGridViewTextBoxColumn
    Friend WithEvents trabajo_orden_id As DataGridViewTextBoxColumn
    Friend WithEvents promocion_linea_id As DataGridViewTextBoxColumn
    Friend WithEvents colImpuestoImporte As DataGridViewTextBoxColumn
    Friend WithEvents pbxAutorizarTomarUltLote As PictureBox
    Protected Friend WithEvents tsAgregar As ToolStrip
    Protected Friend WithEvents tsdAgregarMas As ToolStripDropDownButton
    Protected Friend WithEvents btnConcepto As ToolStripMenuItem
    Friend WithEvents btnTrabajo As ToolStripMenuItem
    Friend WithEvents btnContrato As ToolStripMenuItem
    Friend WithEvents btnRemito As ToolStripMenuItem
    Friend WithEvents pbxAutorizarNroFactura As PictureBox
    Friend WithEvents pnlLineasOrd As Panel
    Friend WithEvents btnAbajo As Button
    Friend WithEvents btnArriba As Button
    Friend WithEvents btnModificarCodBarraServicio As ToolStripMenuItem
    Friend WithEvents ToolStripLabel1 As ToolStripLabel
    Friend WithEvents btnGenerarOrden As ToolStripMenuItem
    Friend WithEvents btnGenerarOrdenAgil As ToolStripMenuItem
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents picEstadoCuenta As PictureBox
End Class
