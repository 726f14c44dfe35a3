Partial Class FrmContrato
    Inherits System.Windows.Forms.Form

    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents tbpContratos As TabPage
    Friend WithEvents btnContrBuscar As Button
    Friend WithEvents lklNoVigentes As LinkLabel
    Friend WithEvents lklVigentes As LinkLabel
    Friend WithEvents spcDetalles As SplitContainer
    Friend WithEvents btnNuevoContrato As Button
    Friend WithEvents spcServicios As SplitContainer
    Friend WithEvents Label1 As Label
    Friend WithEvents dgvContratoServicios As DataGridView
    Friend WithEvents TabControl3 As TabControl
    Friend WithEvents tbpProductos As TabPage
    Friend WithEvents tbpEntrega As TabPage
    Friend WithEvents dgvEntrega As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn21 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn22 As DataGridViewTextBoxColumn
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents TabControl2 As TabControl
    Friend WithEvents tabEnvio As TabPage
    Friend WithEvents dgvDomEntrega As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn10 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As DataGridViewTextBoxColumn
    Friend WithEvents tabProducto As TabPage
    Friend WithEvents dgvProductos As DataGridView
    Friend WithEvents ColPropiedades As DataGridViewTextBoxColumn
    Friend WithEvents colObservacion As DataGridViewTextBoxColumn
    Friend WithEvents colDescripcion As DataGridViewTextBoxColumn
    Friend WithEvents dgvColSubtotal As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn9 As DataGridViewTextBoxColumn
    Friend WithEvents dgvColBonificacion As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As DataGridViewTextBoxColumn
    Friend WithEvents dgvColCantidad As DataGridViewTextBoxColumn
    Friend WithEvents Label20 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents dgvContratos As DataGridView
    Friend WithEvents DataGridViewTextBoxColumn3 As DataGridViewTextBoxColumn
    Friend WithEvents importe As DataGridViewTextBoxColumn
    Friend WithEvents fin As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents cmsContratos As ContextMenuStrip
    Friend WithEvents btnModificar As ToolStripMenuItem
    Friend WithEvents PayperticToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GenerarSuscripcionPayperticToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EliminarSuscripcionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents btnReimprimirContrato As ToolStripMenuItem
    Friend WithEvents lblHasta As Label
    Friend WithEvents lblDesde As Label
    Friend WithEvents dtpHasta As DateTimePicker
    Friend WithEvents dtpDesde As DateTimePicker
    Friend WithEvents chkProximosVencer As CheckBox
    Friend WithEvents pnlFechas As Panel
    Friend WithEvents chkCuotasImpagas As CheckBox
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents pnlFiltrosVigentesNo As Panel
    Friend WithEvents txtCuotasImp As TextBox
    Friend WithEvents txtProxAVencer As TextBox
    Friend WithEvents btnFinalizarContrato As ToolStripMenuItem
    Friend WithEvents btnFacturar As ToolStripMenuItem
    Friend WithEvents btnFacturarCuota As ToolStripMenuItem
    Friend WithEvents btnFacturarGarantia As ToolStripMenuItem
    Friend WithEvents pnlFiltrosVencimiento As Panel

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl1 = New TabControl()
        Me.tbpContratos = New TabPage()
        Me.FlowLayoutPanel1 = New FlowLayoutPanel()
        Me.pnlFiltrosVigentesNo = New Panel()
        Me.Label20 = New Label()
        Me.lklVigentes = New LinkLabel()
        Me.lklNoVigentes = New LinkLabel()
        Me.pnlFechas = New Panel()
        Me.lblDesde = New Label()
        Me.dtpDesde = New DateTimePicker()
        Me.lblHasta = New Label()
        Me.dtpHasta = New DateTimePicker()
        Me.btnContrBuscar = New Button()
        Me.pnlFiltrosVencimiento = New Panel()
        Me.chkProximosVencer = New CheckBox()
        Me.txtProxAVencer = New TextBox()
        Me.chkCuotasImpagas = New CheckBox()
        Me.txtCuotasImp = New TextBox()
        Me.btnNuevoContrato = New Button()
        Me.btnVerComprobantes = New Button()
        Me.Button2 = New Button()
        Me.spcTodo = New SplitContainer()
        Me.spcDetalles = New SplitContainer()
        Me.spcServicios = New SplitContainer()
        Me.Label1 = New Label()
        Me.TabControl3 = New TabControl()
        Me.tbpProductos = New TabPage()
        Me.SplitContainer2 = New SplitContainer()
        Me.TabControl2 = New TabControl()
        Me.tabProducto = New TabPage()
        Me.tabEnvio = New TabPage()
        Me.tbpEntrega = New TabPage()
        Me.tbpEntidades = New TabPage()
        Me.lblFacturas = New Label()
        Me.dgvContratos = New DataGridView()
        Me.dgvContratoServicios = New DataGridView()
        Me.dgvProductos = New DataGridView()
        Me.dgvEntrega = New DataGridView()
        Me.dgvDomEntrega = New DataGridView()
        Me.dgvEntidades = New DataGridView()
        Me.dgvFacturas = New DataGridView()
        Me.colNroContrato = New DataGridViewTextBoxColumn()
        Me.colClienteApeyNom = New DataGridViewTextBoxColumn()
        Me.colTelefono = New DataGridViewTextBoxColumn()
        Me.colFormaPago = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New DataGridViewTextBoxColumn()
        Me.fin = New DataGridViewTextBoxColumn()
        Me.importe = New DataGridViewTextBoxColumn()
        Me.colGarantia = New DataGridViewImageColumn()
        Me.colProxVencimiento = New DataGridViewTextBoxColumn()
        Me.colFechaVencimiento = New DataGridViewTextBoxColumn()
        Me.colCuotasPagas = New DataGridViewTextBoxColumn()
        Me.colCuotasImpagas = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn12 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn14 = New DataGridViewTextBoxColumn()
        Me.dgvColCantidad = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New DataGridViewTextBoxColumn()
        Me.dgvColBonificacion = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn15 = New DataGridViewTextBoxColumn()
        Me.dgvColSubtotal = New DataGridViewTextBoxColumn()
        Me.colServDiasCarencia = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn13 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn16 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn17 = New DataGridViewTextBoxColumn()
        Me.colCodigo = New DataGridViewTextBoxColumn()
        Me.colDescripcion = New DataGridViewTextBoxColumn()
        Me.ColPropiedades = New DataGridViewTextBoxColumn()
        Me.colObservacion = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn18 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn19 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn20 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn21 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn22 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn10 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New DataGridViewTextBoxColumn()
        Me.colApeYNom = New DataGridViewTextBoxColumn()
        Me.colNroDocumento = New DataGridViewTextBoxColumn()
        Me.colRelacion = New DataGridViewTextBoxColumn()
        Me.colDiasCarencia = New DataGridViewTextBoxColumn()
        Me.colFechaAlta = New DataGridViewTextBoxColumn()
        Me.colFechaFactura = New DataGridViewTextBoxColumn()
        Me.colNroFactura = New DataGridViewTextBoxColumn()
        Me.colTotalFactura = New DataGridViewTextBoxColumn()
        Me.cmsContratos = New ContextMenuStrip(Me.components)
        Me.btnModificar = New ToolStripMenuItem()
        Me.btnModificarImportes = New ToolStripMenuItem()
        Me.btnModificarTitular = New ToolStripMenuItem()
        Me.btnFacturar = New ToolStripMenuItem()
        Me.btnFacturarCuota = New ToolStripMenuItem()
        Me.btnFacturarGarantia = New ToolStripMenuItem()
        Me.btnPrefactura = New ToolStripMenuItem()
        Me.btnPreCuota = New ToolStripMenuItem()
        Me.btnPreGarantia = New ToolStripMenuItem()
        Me.btnFinalizarContrato = New ToolStripMenuItem()
        Me.btnRenovar = New ToolStripMenuItem()
        Me.btnReimprimirContrato = New ToolStripMenuItem()
        Me.PayperticToolStripMenuItem = New ToolStripMenuItem()
        Me.GenerarSuscripcionPayperticToolStripMenuItem = New ToolStripMenuItem()
        Me.EliminarSuscripcionToolStripMenuItem = New ToolStripMenuItem()
        Me.cmsFacturas = New ContextMenuStrip(Me.components)
        Me.btnImprimir = New ToolStripMenuItem()
        Me.SuspendLayout()
        '
        ' filtros
        '
        Me.Label20.AutoSize = True
        Me.Label20.Text = "Contratos:"
        Me.Label20.Margin = New Padding(3, 6, 3, 0)
        Me.lklVigentes.AutoSize = True
        Me.lklVigentes.Text = "Vigentes"
        Me.lklVigentes.Margin = New Padding(3, 6, 3, 0)
        Me.lklNoVigentes.AutoSize = True
        Me.lklNoVigentes.Text = "No vigentes"
        Me.lklNoVigentes.Margin = New Padding(3, 6, 3, 0)
        Me.pnlFiltrosVigentesNo.AutoSize = True
        Me.pnlFiltrosVigentesNo.Controls.Add(Me.Label20)
        Me.pnlFiltrosVigentesNo.Size = New Size(250, 28)
        Me.lklVigentes.Location = New Point(75, 6)
        Me.lklNoVigentes.Location = New Point(150, 6)
        Me.Label20.Location = New Point(3, 6)
        Me.pnlFiltrosVigentesNo.Controls.Add(Me.lklVigentes)
        Me.pnlFiltrosVigentesNo.Controls.Add(Me.lklNoVigentes)
        Me.lblDesde.AutoSize = True
        Me.lblDesde.Text = "Desde"
        Me.lblDesde.Location = New Point(3, 7)
        Me.dtpDesde.Format = DateTimePickerFormat.Short
        Me.dtpDesde.Location = New Point(50, 3)
        Me.dtpDesde.Size = New Size(100, 22)
        Me.lblHasta.AutoSize = True
        Me.lblHasta.Text = "Hasta"
        Me.lblHasta.Location = New Point(160, 7)
        Me.dtpHasta.Format = DateTimePickerFormat.Short
        Me.dtpHasta.Location = New Point(205, 3)
        Me.dtpHasta.Size = New Size(100, 22)
        Me.btnContrBuscar.Text = "Buscar"
        Me.btnContrBuscar.Location = New Point(315, 2)
        Me.btnContrBuscar.Size = New Size(75, 24)
        Me.pnlFechas.Size = New Size(395, 28)
        Me.pnlFechas.Controls.AddRange(New Control() {Me.lblDesde, Me.dtpDesde, Me.lblHasta, Me.dtpHasta, Me.btnContrBuscar})
        Me.chkProximosVencer.AutoSize = True
        Me.chkProximosVencer.Text = "Próximos a vencer"
        Me.chkProximosVencer.Location = New Point(3, 5)
        Me.txtProxAVencer.ReadOnly = True
        Me.txtProxAVencer.Location = New Point(140, 3)
        Me.txtProxAVencer.Size = New Size(20, 22)
        Me.chkCuotasImpagas.AutoSize = True
        Me.chkCuotasImpagas.Text = "Cuotas impagas"
        Me.chkCuotasImpagas.Location = New Point(175, 5)
        Me.txtCuotasImp.ReadOnly = True
        Me.txtCuotasImp.Location = New Point(300, 3)
        Me.txtCuotasImp.Size = New Size(20, 22)
        Me.pnlFiltrosVencimiento.Size = New Size(330, 28)
        Me.pnlFiltrosVencimiento.Controls.AddRange(New Control() {Me.chkProximosVencer, Me.txtProxAVencer, Me.chkCuotasImpagas, Me.txtCuotasImp})
        Me.btnNuevoContrato.Text = "Nuevo"
        Me.btnNuevoContrato.Size = New Size(90, 26)
        Me.btnVerComprobantes.Text = "Comprobantes"
        Me.btnVerComprobantes.Size = New Size(110, 26)
        Me.Button2.Text = "Cerrar"
        Me.Button2.Size = New Size(75, 26)
        Me.Button2.Visible = False
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.WrapContents = True
        Me.FlowLayoutPanel1.Dock = DockStyle.Top
        Me.FlowLayoutPanel1.Controls.AddRange(New Control() {Me.pnlFiltrosVigentesNo, Me.pnlFechas, Me.pnlFiltrosVencimiento, Me.btnNuevoContrato, Me.btnVerComprobantes, Me.Button2})
        '
        ' grillas
        '
        Me.dgvContratos.AllowUserToAddRows = False
        Me.dgvContratos.AllowUserToDeleteRows = False
        Me.dgvContratos.ReadOnly = True
        Me.dgvContratos.RowHeadersVisible = False
        Me.dgvContratos.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgvContratos.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvContratos.Dock = DockStyle.Fill
        Me.colNroContrato.DataPropertyName = "numero"
        Me.colNroContrato.HeaderText = "Nro."
        Me.colNroContrato.Name = "colNroContrato"
        Me.colNroContrato.ReadOnly = True
        Me.colClienteApeyNom.DataPropertyName = "vClienteApeyNom"
        Me.colClienteApeyNom.HeaderText = "Cliente"
        Me.colClienteApeyNom.Name = "colClienteApeyNom"
        Me.colClienteApeyNom.ReadOnly = True
        Me.colTelefono.DataPropertyName = "vTelefonos"
        Me.colTelefono.HeaderText = "Teléfono"
        Me.colTelefono.Name = "colTelefono"
        Me.colTelefono.ReadOnly = True
        Me.colFormaPago.DataPropertyName = "vFormaPago"
        Me.colFormaPago.HeaderText = "Forma de pago"
        Me.colFormaPago.Name = "colFormaPago"
        Me.colFormaPago.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "fecha_inicio"
        Me.DataGridViewTextBoxColumn3.HeaderText = "Inicio"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.fin.DataPropertyName = "fecha_baja"
        Me.fin.HeaderText = "Fin"
        Me.fin.Name = "fin"
        Me.fin.ReadOnly = True
        Me.importe.DataPropertyName = "vTotalImporteContrato"
        Me.importe.HeaderText = "Importe"
        Me.importe.Name = "importe"
        Me.importe.ReadOnly = True
        Me.colGarantia.HeaderText = "Garantía"
        Me.colGarantia.Name = "colGarantia"
        Me.colGarantia.ReadOnly = True
        Me.colProxVencimiento.DataPropertyName = "fecha_a_pagar"
        Me.colProxVencimiento.HeaderText = "Próx. vencimiento"
        Me.colProxVencimiento.Name = "colProxVencimiento"
        Me.colProxVencimiento.ReadOnly = True
        Me.colFechaVencimiento.DataPropertyName = "vProximoAVencer"
        Me.colFechaVencimiento.HeaderText = "Por vencer"
        Me.colFechaVencimiento.Name = "colFechaVencimiento"
        Me.colFechaVencimiento.ReadOnly = True
        Me.colCuotasPagas.DataPropertyName = "vCantCuotasPagadas"
        Me.colCuotasPagas.HeaderText = "Cuotas pagas"
        Me.colCuotasPagas.Name = "colCuotasPagas"
        Me.colCuotasPagas.ReadOnly = True
        Me.colCuotasImpagas.DataPropertyName = "vCantCuotasHoy"
        Me.colCuotasImpagas.HeaderText = "Cuotas a hoy"
        Me.colCuotasImpagas.Name = "colCuotasImpagas"
        Me.colCuotasImpagas.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "vServicios"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Servicios"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn12.DataPropertyName = "observacion"
        Me.DataGridViewTextBoxColumn12.HeaderText = "Observación"
        Me.DataGridViewTextBoxColumn12.Name = "DataGridViewTextBoxColumn12"
        Me.DataGridViewTextBoxColumn12.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "id"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Id"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Visible = False
        Me.dgvContratos.Columns.AddRange(New DataGridViewColumn() {Me.colNroContrato, Me.colClienteApeyNom, Me.colTelefono, Me.colFormaPago, Me.DataGridViewTextBoxColumn3, Me.fin, Me.importe, Me.colGarantia, Me.colProxVencimiento, Me.colFechaVencimiento, Me.colCuotasPagas, Me.colCuotasImpagas, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn12, Me.DataGridViewTextBoxColumn1})
        Me.dgvContratoServicios.AllowUserToAddRows = False
        Me.dgvContratoServicios.AllowUserToDeleteRows = False
        Me.dgvContratoServicios.ReadOnly = True
        Me.dgvContratoServicios.RowHeadersVisible = False
        Me.dgvContratoServicios.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgvContratoServicios.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvContratoServicios.Dock = DockStyle.Fill
        Me.DataGridViewTextBoxColumn4.DataPropertyName = "vServicio"
        Me.DataGridViewTextBoxColumn4.HeaderText = "Servicio"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn14.DataPropertyName = "descripcion"
        Me.DataGridViewTextBoxColumn14.HeaderText = "Descripción"
        Me.DataGridViewTextBoxColumn14.Name = "DataGridViewTextBoxColumn14"
        Me.DataGridViewTextBoxColumn14.ReadOnly = True
        Me.dgvColCantidad.DataPropertyName = "cantidad"
        Me.dgvColCantidad.HeaderText = "Cantidad"
        Me.dgvColCantidad.Name = "dgvColCantidad"
        Me.dgvColCantidad.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.DataPropertyName = "importe"
        Me.DataGridViewTextBoxColumn9.HeaderText = "Importe"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.dgvColBonificacion.DataPropertyName = "bonificacion"
        Me.dgvColBonificacion.HeaderText = "Bonif."
        Me.dgvColBonificacion.Name = "dgvColBonificacion"
        Me.dgvColBonificacion.ReadOnly = True
        Me.DataGridViewTextBoxColumn15.DataPropertyName = "iva"
        Me.DataGridViewTextBoxColumn15.HeaderText = "IVA"
        Me.DataGridViewTextBoxColumn15.Name = "DataGridViewTextBoxColumn15"
        Me.DataGridViewTextBoxColumn15.ReadOnly = True
        Me.dgvColSubtotal.DataPropertyName = "vSubtotal"
        Me.dgvColSubtotal.HeaderText = "Subtotal"
        Me.dgvColSubtotal.Name = "dgvColSubtotal"
        Me.dgvColSubtotal.ReadOnly = True
        Me.colServDiasCarencia.DataPropertyName = "dias_carencia"
        Me.colServDiasCarencia.HeaderText = "Días carencia"
        Me.colServDiasCarencia.Name = "colServDiasCarencia"
        Me.colServDiasCarencia.ReadOnly = True
        Me.DataGridViewTextBoxColumn13.DataPropertyName = "fecha_alta"
        Me.DataGridViewTextBoxColumn13.HeaderText = "Alta"
        Me.DataGridViewTextBoxColumn13.Name = "DataGridViewTextBoxColumn13"
        Me.DataGridViewTextBoxColumn13.ReadOnly = True
        Me.DataGridViewTextBoxColumn16.DataPropertyName = "id"
        Me.DataGridViewTextBoxColumn16.HeaderText = "Id"
        Me.DataGridViewTextBoxColumn16.Name = "DataGridViewTextBoxColumn16"
        Me.DataGridViewTextBoxColumn16.ReadOnly = True
        Me.DataGridViewTextBoxColumn16.Visible = False
        Me.DataGridViewTextBoxColumn17.DataPropertyName = "servicio_id"
        Me.DataGridViewTextBoxColumn17.HeaderText = "Servicio Id"
        Me.DataGridViewTextBoxColumn17.Name = "DataGridViewTextBoxColumn17"
        Me.DataGridViewTextBoxColumn17.ReadOnly = True
        Me.DataGridViewTextBoxColumn17.Visible = False
        Me.dgvContratoServicios.Columns.AddRange(New DataGridViewColumn() {Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn14, Me.dgvColCantidad, Me.DataGridViewTextBoxColumn9, Me.dgvColBonificacion, Me.DataGridViewTextBoxColumn15, Me.dgvColSubtotal, Me.colServDiasCarencia, Me.DataGridViewTextBoxColumn13, Me.DataGridViewTextBoxColumn16, Me.DataGridViewTextBoxColumn17})
        Me.dgvProductos.AllowUserToAddRows = False
        Me.dgvProductos.AllowUserToDeleteRows = False
        Me.dgvProductos.ReadOnly = True
        Me.dgvProductos.RowHeadersVisible = False
        Me.dgvProductos.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgvProductos.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvProductos.Dock = DockStyle.Fill
        Me.colCodigo.DataPropertyName = "codigo"
        Me.colCodigo.HeaderText = "Código"
        Me.colCodigo.Name = "colCodigo"
        Me.colCodigo.ReadOnly = True
        Me.colDescripcion.DataPropertyName = "ProdStkDescCompleta"
        Me.colDescripcion.HeaderText = "Descripción"
        Me.colDescripcion.Name = "colDescripcion"
        Me.colDescripcion.ReadOnly = True
        Me.ColPropiedades.DataPropertyName = "vPropiedades"
        Me.ColPropiedades.HeaderText = "Propiedades"
        Me.ColPropiedades.Name = "ColPropiedades"
        Me.ColPropiedades.ReadOnly = True
        Me.colObservacion.DataPropertyName = "observacion"
        Me.colObservacion.HeaderText = "Observación"
        Me.colObservacion.Name = "colObservacion"
        Me.colObservacion.ReadOnly = True
        Me.DataGridViewTextBoxColumn18.DataPropertyName = "id"
        Me.DataGridViewTextBoxColumn18.HeaderText = "Id"
        Me.DataGridViewTextBoxColumn18.Name = "DataGridViewTextBoxColumn18"
        Me.DataGridViewTextBoxColumn18.ReadOnly = True
        Me.DataGridViewTextBoxColumn18.Visible = False
        Me.DataGridViewTextBoxColumn19.DataPropertyName = "producto_id"
        Me.DataGridViewTextBoxColumn19.HeaderText = "Producto Id"
        Me.DataGridViewTextBoxColumn19.Name = "DataGridViewTextBoxColumn19"
        Me.DataGridViewTextBoxColumn19.ReadOnly = True
        Me.DataGridViewTextBoxColumn19.Visible = False
        Me.DataGridViewTextBoxColumn20.DataPropertyName = "producto_stk_id"
        Me.DataGridViewTextBoxColumn20.HeaderText = "Stock Id"
        Me.DataGridViewTextBoxColumn20.Name = "DataGridViewTextBoxColumn20"
        Me.DataGridViewTextBoxColumn20.ReadOnly = True
        Me.DataGridViewTextBoxColumn20.Visible = False
        Me.dgvProductos.Columns.AddRange(New DataGridViewColumn() {Me.colCodigo, Me.colDescripcion, Me.ColPropiedades, Me.colObservacion, Me.DataGridViewTextBoxColumn18, Me.DataGridViewTextBoxColumn19, Me.DataGridViewTextBoxColumn20})
        Me.dgvEntrega.AllowUserToAddRows = False
        Me.dgvEntrega.AllowUserToDeleteRows = False
        Me.dgvEntrega.ReadOnly = True
        Me.dgvEntrega.RowHeadersVisible = False
        Me.dgvEntrega.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgvEntrega.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvEntrega.Dock = DockStyle.Fill
        Me.DataGridViewTextBoxColumn21.DataPropertyName = "vDireccion"
        Me.DataGridViewTextBoxColumn21.HeaderText = "Domicilio"
        Me.DataGridViewTextBoxColumn21.Name = "DataGridViewTextBoxColumn21"
        Me.DataGridViewTextBoxColumn21.ReadOnly = True
        Me.DataGridViewTextBoxColumn22.DataPropertyName = "modalidad"
        Me.DataGridViewTextBoxColumn22.HeaderText = "Modalidad"
        Me.DataGridViewTextBoxColumn22.Name = "DataGridViewTextBoxColumn22"
        Me.DataGridViewTextBoxColumn22.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.DataPropertyName = "horario"
        Me.DataGridViewTextBoxColumn7.HeaderText = "Horario"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.DataPropertyName = "importe"
        Me.DataGridViewTextBoxColumn8.HeaderText = "Importe"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn11.DataPropertyName = "tipo_pago"
        Me.DataGridViewTextBoxColumn11.HeaderText = "Pago"
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.ReadOnly = True
        Me.dgvEntrega.Columns.AddRange(New DataGridViewColumn() {Me.DataGridViewTextBoxColumn21, Me.DataGridViewTextBoxColumn22, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn8, Me.DataGridViewTextBoxColumn11})
        Me.dgvDomEntrega.AllowUserToAddRows = False
        Me.dgvDomEntrega.AllowUserToDeleteRows = False
        Me.dgvDomEntrega.ReadOnly = True
        Me.dgvDomEntrega.RowHeadersVisible = False
        Me.dgvDomEntrega.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgvDomEntrega.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvDomEntrega.Dock = DockStyle.Fill
        Me.DataGridViewTextBoxColumn10.DataPropertyName = "direccion"
        Me.DataGridViewTextBoxColumn10.HeaderText = "Dirección"
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        Me.DataGridViewTextBoxColumn10.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.DataPropertyName = "localidad_id"
        Me.DataGridViewTextBoxColumn5.HeaderText = "Localidad"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Visible = False
        Me.dgvDomEntrega.Columns.AddRange(New DataGridViewColumn() {Me.DataGridViewTextBoxColumn10, Me.DataGridViewTextBoxColumn5})
        Me.dgvEntidades.AllowUserToAddRows = False
        Me.dgvEntidades.AllowUserToDeleteRows = False
        Me.dgvEntidades.ReadOnly = True
        Me.dgvEntidades.RowHeadersVisible = False
        Me.dgvEntidades.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgvEntidades.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvEntidades.Dock = DockStyle.Fill
        Me.colApeYNom.DataPropertyName = "vApeyNom"
        Me.colApeYNom.HeaderText = "Apellido y nombre"
        Me.colApeYNom.Name = "colApeYNom"
        Me.colApeYNom.ReadOnly = True
        Me.colNroDocumento.DataPropertyName = "vNroDocumento"
        Me.colNroDocumento.HeaderText = "Documento"
        Me.colNroDocumento.Name = "colNroDocumento"
        Me.colNroDocumento.ReadOnly = True
        Me.colRelacion.DataPropertyName = "vRelacionAdic"
        Me.colRelacion.HeaderText = "Relación"
        Me.colRelacion.Name = "colRelacion"
        Me.colRelacion.ReadOnly = True
        Me.colDiasCarencia.DataPropertyName = "dias_carencia"
        Me.colDiasCarencia.HeaderText = "Días carencia"
        Me.colDiasCarencia.Name = "colDiasCarencia"
        Me.colDiasCarencia.ReadOnly = True
        Me.colFechaAlta.DataPropertyName = "fecha_alta"
        Me.colFechaAlta.HeaderText = "Alta"
        Me.colFechaAlta.Name = "colFechaAlta"
        Me.colFechaAlta.ReadOnly = True
        Me.dgvEntidades.Columns.AddRange(New DataGridViewColumn() {Me.colApeYNom, Me.colNroDocumento, Me.colRelacion, Me.colDiasCarencia, Me.colFechaAlta})
        Me.dgvFacturas.AllowUserToAddRows = False
        Me.dgvFacturas.AllowUserToDeleteRows = False
        Me.dgvFacturas.ReadOnly = True
        Me.dgvFacturas.RowHeadersVisible = False
        Me.dgvFacturas.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.dgvFacturas.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvFacturas.Dock = DockStyle.Fill
        Me.colFechaFactura.DataPropertyName = "fecha"
        Me.colFechaFactura.HeaderText = "Fecha"
        Me.colFechaFactura.Name = "colFechaFactura"
        Me.colFechaFactura.ReadOnly = True
        Me.colNroFactura.DataPropertyName = "nro_factura"
        Me.colNroFactura.HeaderText = "Número"
        Me.colNroFactura.Name = "colNroFactura"
        Me.colNroFactura.ReadOnly = True
        Me.colTotalFactura.DataPropertyName = "vTotalFacturaAFecha"
        Me.colTotalFactura.HeaderText = "Total"
        Me.colTotalFactura.Name = "colTotalFactura"
        Me.colTotalFactura.ReadOnly = True
        Me.dgvFacturas.Columns.AddRange(New DataGridViewColumn() {Me.colFechaFactura, Me.colNroFactura, Me.colTotalFactura})
        Me.colGarantia.DefaultCellStyle.NullValue = Nothing
        Me.dgvContratos.MultiSelect = False
        Me.dgvContratos.ContextMenuStrip = Me.cmsContratos
        Me.dgvFacturas.ContextMenuStrip = Me.cmsFacturas
        '
        ' menues
        '
        Me.btnModificar.Text = "Modificar"
        Me.btnModificarImportes.Text = "Modificar importes"
        Me.btnModificarTitular.Text = "Modificar titular"
        Me.btnFacturar.Text = "Facturar"
        Me.btnFacturarCuota.Text = "Cuota"
        Me.btnFacturarGarantia.Text = "Garantía"
        Me.btnPrefactura.Text = "Prefactura"
        Me.btnPreCuota.Text = "Cuota"
        Me.btnPreGarantia.Text = "Garantía"
        Me.btnFinalizarContrato.Text = "Finalizar contrato"
        Me.btnRenovar.Text = "Renovar"
        Me.btnReimprimirContrato.Text = "Reimprimir contrato"
        Me.PayperticToolStripMenuItem.Text = "Paypertic"
        Me.GenerarSuscripcionPayperticToolStripMenuItem.Text = "Generar suscripción"
        Me.EliminarSuscripcionToolStripMenuItem.Text = "Eliminar suscripción"
        Me.btnImprimir.Text = "Imprimir"
        Me.btnFacturar.DropDownItems.AddRange(New ToolStripItem() {Me.btnFacturarCuota, Me.btnFacturarGarantia})
        Me.btnPrefactura.DropDownItems.AddRange(New ToolStripItem() {Me.btnPreCuota, Me.btnPreGarantia})
        Me.PayperticToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {Me.GenerarSuscripcionPayperticToolStripMenuItem, Me.EliminarSuscripcionToolStripMenuItem})
        Me.cmsContratos.Items.AddRange(New ToolStripItem() {Me.btnModificar, Me.btnModificarImportes, Me.btnModificarTitular, Me.btnFacturar, Me.btnPrefactura, Me.btnFinalizarContrato, Me.btnRenovar, Me.btnReimprimirContrato, Me.PayperticToolStripMenuItem})
        Me.cmsFacturas.Items.AddRange(New ToolStripItem() {Me.btnImprimir})
        '
        ' paneles
        '
        Me.tabProducto.Text = "Productos"
        Me.tabEnvio.Text = "Envío"
        Me.tabProducto.Controls.Add(Me.dgvProductos)
        Me.tabEnvio.Controls.Add(Me.dgvDomEntrega)
        Me.TabControl2.Dock = DockStyle.Fill
        Me.TabControl2.TabPages.AddRange(New TabPage() {Me.tabProducto, Me.tabEnvio})
        Me.SplitContainer2.Dock = DockStyle.Fill
        Me.SplitContainer2.Panel1.Controls.Add(Me.TabControl2)
        Me.SplitContainer2.Panel2Collapsed = True
        Me.tbpProductos.Text = "Productos"
        Me.tbpProductos.Controls.Add(Me.SplitContainer2)
        Me.tbpEntrega.Text = "Entrega"
        Me.tbpEntrega.Controls.Add(Me.dgvEntrega)
        Me.tbpEntidades.Text = "Personas"
        Me.tbpEntidades.Controls.Add(Me.dgvEntidades)
        Me.TabControl3.Dock = DockStyle.Fill
        Me.TabControl3.TabPages.AddRange(New TabPage() {Me.tbpProductos, Me.tbpEntrega, Me.tbpEntidades})
        Me.Label1.Text = "Servicios"
        Me.Label1.Dock = DockStyle.Top
        Me.Label1.Height = 20
        Me.spcServicios.Dock = DockStyle.Fill
        Me.spcServicios.Panel1.Controls.Add(Me.dgvContratoServicios)
        Me.spcServicios.Panel1.Controls.Add(Me.Label1)
        Me.spcServicios.Panel2.Controls.Add(Me.TabControl3)
        Me.spcDetalles.Dock = DockStyle.Fill
        Me.spcDetalles.Orientation = Orientation.Horizontal
        Me.spcDetalles.Panel1.Controls.Add(Me.dgvContratos)
        Me.spcDetalles.Panel2.Controls.Add(Me.spcServicios)
        Me.lblFacturas.Text = "Comprobantes"
        Me.lblFacturas.Dock = DockStyle.Top
        Me.lblFacturas.Height = 20
        Me.spcTodo.Dock = DockStyle.Fill
        Me.spcTodo.Panel1.Controls.Add(Me.spcDetalles)
        Me.spcTodo.Panel2.Controls.Add(Me.dgvFacturas)
        Me.spcTodo.Panel2.Controls.Add(Me.lblFacturas)
        Me.tbpContratos.Text = "Contratos"
        Me.tbpContratos.Controls.Add(Me.spcTodo)
        Me.tbpContratos.Controls.Add(Me.FlowLayoutPanel1)
        Me.TabControl1.Dock = DockStyle.Fill
        Me.TabControl1.TabPages.Add(Me.tbpContratos)
        '
        ' FrmContrato
        '
        Me.ClientSize = New Size(1000, 650)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "FrmContrato"
        Me.Text = "Contratos"
        Me.ResumeLayout(False)
    End Sub

End Class
