Partial Class FrmAdmFacturasVta
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkFoto As System.Windows.Forms.CheckBox
    Friend WithEvents btnComanda As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnImprimirComanda As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnConvertirAFacturaElect As ToolStripMenuItem
    Protected Friend WithEvents btnFacturaAzul As ToolStripMenuItem
    Friend WithEvents btnFacImprimirCopia As ToolStripMenuItem
    Friend WithEvents btnActualizarDelicoins As ToolStripMenuItem
    Friend WithEvents btnVerVencimientos As ToolStripMenuItem
    Friend WithEvents cmsFacturaLinea As ContextMenuStrip
    Friend WithEvents btnVerVencimientosFL As ToolStripMenuItem
    Friend WithEvents btnModificarObservacion As ToolStripMenuItem
    Friend WithEvents Cantidad As DataGridViewTextBoxColumn
    Friend WithEvents codBarra As DataGridViewTextBoxColumn
    Friend WithEvents descripcion As DataGridViewTextBoxColumn
    Friend WithEvents Precio As DataGridViewTextBoxColumn
    Friend WithEvents bonificacion As DataGridViewTextBoxColumn
    Friend WithEvents colFacLinInteres As DataGridViewTextBoxColumn
    Friend WithEvents IVA As DataGridViewTextBoxColumn
    Friend WithEvents SubTotal As DataGridViewTextBoxColumn
    Friend WithEvents producto_id As DataGridViewTextBoxColumn
    Friend WithEvents trabajo_orden_id As DataGridViewTextBoxColumn
    Friend WithEvents promocion_linea_id As DataGridViewTextBoxColumn
    Friend WithEvents producto As DataGridViewTextBoxColumn
    Friend WithEvents colLinFacturaLinea As DataGridViewTextBoxColumn
    Friend WithEvents btnNotaDeCreditoPorConceptoPrueba As ToolStripMenuItem
    Friend WithEvents btnModificarVencimiento As ToolStripMenuItem
    Friend WithEvents btnNotaDeDebitoPrueba As ToolStripMenuItem
    Friend WithEvents spcDetalleLineas As SplitContainer
    Friend WithEvents gbxImpuestos As GroupBox
    Protected Friend WithEvents dgvFacturaImpuesto As DataGridView
    Friend WithEvents colImpuestoImporte As DataGridViewTextBoxColumn
    Friend WithEvents btnPreNotaDeCreditoPorDevolucion As ToolStripMenuItem
    Friend WithEvents btnActualizarPrecios As ToolStripMenuItem
    Friend WithEvents spcInfoFacturas As SplitContainer
    Friend WithEvents lblTextoInformativo As Label
    Friend WithEvents chbActivarFiltros As CheckBox
    Friend WithEvents pnlFiltros As Panel
    Friend WithEvents btnFirmarFactura As ToolStripMenuItem
    Friend WithEvents btnNotaDeCreditoPrueba As ToolStripMenuItem
    Friend WithEvents cmsFormaPago As ContextMenuStrip
    Friend WithEvents CambiarVencimientoToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents btnImprimirContratoCredito As ToolStripMenuItem
    Friend WithEvents btnCargarFacturaFicticia As ToolStripMenuItem
    Friend WithEvents btnFiscal As ToolStripMenuItem
    Friend WithEvents btnPrueba As ToolStripMenuItem
    Friend WithEvents colImg As DataGridViewImageColumn
    Friend WithEvents Tipo As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As DataGridViewTextBoxColumn
    Friend WithEvents colFacNro As DataGridViewTextBoxColumn
    Friend WithEvents colCliente As DataGridViewTextBoxColumn
    Friend WithEvents colClienteSucursal As DataGridViewTextBoxColumn
    Friend WithEvents totalDataGridView As DataGridViewTextBoxColumn
    Friend WithEvents colListaPrecios As DataGridViewTextBoxColumn
End Class
