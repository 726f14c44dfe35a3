<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAdmPrefacturas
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAdmPrefacturas))
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tbcPestanias = New System.Windows.Forms.TabControl()
        Me.tbpPrefacturas = New System.Windows.Forms.TabPage()
        Me.spcPresupuestos = New System.Windows.Forms.SplitContainer()
        Me.gbxFacturas = New System.Windows.Forms.GroupBox()
        Me.dgvPreFacturas = New System.Windows.Forms.DataGridView()
        Me.colTipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFacNro = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDni = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.totalDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTicketProforma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLegajo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SucursalNombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UsuarioNombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.observacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsPreFacturas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnFacturarConGarantiaSeparada = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacturarConGarantiaSeparadaFiscal = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacturarConGarantiaSeparadaPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCargarFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCargarFacturaPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificar = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAnularPrefactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacturarAOtroCliente = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacturarPruebaAOtroCliente = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImprimir = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImprimirContrato = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPfDistBelvitix = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPfImprimirRemito = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPfImprimirRemitoSinValor = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPfImprimirRemitoPrefactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxLineas = New System.Windows.Forms.GroupBox()
        Me.spcDetFacPagos = New System.Windows.Forms.SplitContainer()
        Me.dgvPreFacturaLineas = New System.Windows.Forms.DataGridView()
        Me.Cantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.codBarra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBultos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Precio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bonificacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrefacLinInteres = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IVA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SubTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.producto_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trabajo_orden_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.promocion_linea_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.producto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinPrefacturaLinea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvPagos = New System.Windows.Forms.DataGridView()
        Me.formapagoDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.importeDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImportePesos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkActivarFiltros = New System.Windows.Forms.CheckBox()
        Me.lblVendedor = New System.Windows.Forms.Label()
        Me.cbxVendedor = New System.Windows.Forms.ComboBox()
        Me.btnActualizarPrefacturas = New System.Windows.Forms.Button()
        Me.cbxSucursal = New System.Windows.Forms.ComboBox()
        Me.tsPrefactura = New System.Windows.Forms.ToolStrip()
        Me.tsdPrefactura = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnNuevaPrefac = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsSeparadorCheques = New System.Windows.Forms.ToolStripSeparator()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tbcPestanias.SuspendLayout()
        Me.tbpPrefacturas.SuspendLayout()
        CType(Me.spcPresupuestos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPresupuestos.Panel1.SuspendLayout()
        Me.spcPresupuestos.Panel2.SuspendLayout()
        Me.spcPresupuestos.SuspendLayout()
        Me.gbxFacturas.SuspendLayout()
        CType(Me.dgvPreFacturas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPreFacturas.SuspendLayout()
        Me.gbxLineas.SuspendLayout()
        CType(Me.spcDetFacPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcDetFacPagos.Panel1.SuspendLayout()
        Me.spcDetFacPagos.Panel2.SuspendLayout()
        Me.spcDetFacPagos.SuspendLayout()
        CType(Me.dgvPreFacturaLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.tsPrefactura.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbcPestanias
        '
        Me.tbcPestanias.Controls.Add(Me.tbpPrefacturas)
        Me.tbcPestanias.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbcPestanias.Location = New System.Drawing.Point(0, 0)
        Me.tbcPestanias.Name = "tbcPestanias"
        Me.tbcPestanias.SelectedIndex = 0
        Me.tbcPestanias.Size = New System.Drawing.Size(884, 611)
        Me.tbcPestanias.TabIndex = 0
        '
        'tbpPrefacturas
        '
        Me.tbpPrefacturas.Controls.Add(Me.spcPresupuestos)
        Me.tbpPrefacturas.Controls.Add(Me.GroupBox1)
        Me.tbpPrefacturas.Location = New System.Drawing.Point(4, 29)
        Me.tbpPrefacturas.Name = "tbpPrefacturas"
        Me.tbpPrefacturas.Padding = New System.Windows.Forms.Padding(11, 6, 11, 8)
        Me.tbpPrefacturas.Size = New System.Drawing.Size(876, 578)
        Me.tbpPrefacturas.TabIndex = 0
        Me.tbpPrefacturas.Text = "Prefacturas"
        Me.tbpPrefacturas.UseVisualStyleBackColor = True
        '
        'spcPresupuestos
        '
        Me.spcPresupuestos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPresupuestos.Location = New System.Drawing.Point(11, 67)
        Me.spcPresupuestos.Name = "spcPresupuestos"
        Me.spcPresupuestos.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPresupuestos.Panel1
        '
        Me.spcPresupuestos.Panel1.Controls.Add(Me.gbxFacturas)
        '
        'spcPresupuestos.Panel2
        '
        Me.spcPresupuestos.Panel2.Controls.Add(Me.gbxLineas)
        Me.spcPresupuestos.Size = New System.Drawing.Size(854, 503)
        Me.spcPresupuestos.SplitterDistance = 261
        Me.spcPresupuestos.SplitterWidth = 8
        Me.spcPresupuestos.TabIndex = 66
        '
        'gbxFacturas
        '
        Me.gbxFacturas.Controls.Add(Me.dgvPreFacturas)
        Me.gbxFacturas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxFacturas.Location = New System.Drawing.Point(0, 0)
        Me.gbxFacturas.Name = "gbxFacturas"
        Me.gbxFacturas.Size = New System.Drawing.Size(854, 261)
        Me.gbxFacturas.TabIndex = 1
        Me.gbxFacturas.TabStop = False
        Me.gbxFacturas.Text = "Prefacturas"
        '
        'dgvPreFacturas
        '
        Me.dgvPreFacturas.AllowUserToAddRows = False
        Me.dgvPreFacturas.AllowUserToDeleteRows = False
        Me.dgvPreFacturas.AllowUserToOrderColumns = True
        Me.dgvPreFacturas.AllowUserToResizeRows = False
        Me.dgvPreFacturas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPreFacturas.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvPreFacturas.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPreFacturas.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvPreFacturas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTipo, Me.DataGridViewTextBoxColumn5, Me.colFacNro, Me.colDni, Me.colCliente, Me.totalDataGridView, Me.colTicketProforma, Me.colEstado, Me.colLegajo, Me.colPago, Me.SucursalNombre, Me.UsuarioNombre, Me.observacion})
        Me.dgvPreFacturas.ContextMenuStrip = Me.cmsPreFacturas
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPreFacturas.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvPreFacturas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPreFacturas.Location = New System.Drawing.Point(3, 22)
        Me.dgvPreFacturas.MultiSelect = False
        Me.dgvPreFacturas.Name = "dgvPreFacturas"
        Me.dgvPreFacturas.ReadOnly = True
        Me.dgvPreFacturas.RowHeadersVisible = False
        Me.dgvPreFacturas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPreFacturas.Size = New System.Drawing.Size(848, 236)
        Me.dgvPreFacturas.TabIndex = 14
        '
        'colTipo
        '
        Me.colTipo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colTipo.DataPropertyName = "v_Prefijo"
        Me.colTipo.HeaderText = "Tipo"
        Me.colTipo.Name = "colTipo"
        Me.colTipo.ReadOnly = True
        Me.colTipo.Visible = False
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DataGridViewTextBoxColumn5.DataPropertyName = "fecha"
        Me.DataGridViewTextBoxColumn5.HeaderText = "Fecha"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Width = 62
        '
        'colFacNro
        '
        Me.colFacNro.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colFacNro.DataPropertyName = "v_PrefijoNro"
        Me.colFacNro.HeaderText = "Número"
        Me.colFacNro.Name = "colFacNro"
        Me.colFacNro.ReadOnly = True
        Me.colFacNro.Width = 69
        '
        'colDni
        '
        Me.colDni.DataPropertyName = "vClienteCuitOdni"
        Me.colDni.HeaderText = "CUIT/DNI"
        Me.colDni.Name = "colDni"
        Me.colDni.ReadOnly = True
        Me.colDni.Width = 81
        '
        'colCliente
        '
        Me.colCliente.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCliente.DataPropertyName = "v_ClienteAyN"
        Me.colCliente.HeaderText = "Cliente"
        Me.colCliente.Name = "colCliente"
        Me.colCliente.ReadOnly = True
        Me.colCliente.Width = 64
        '
        'totalDataGridView
        '
        Me.totalDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.totalDataGridView.DataPropertyName = "v_Total"
        DataGridViewCellStyle3.Format = "C2"
        DataGridViewCellStyle3.NullValue = Nothing
        Me.totalDataGridView.DefaultCellStyle = DataGridViewCellStyle3
        Me.totalDataGridView.HeaderText = "Total"
        Me.totalDataGridView.Name = "totalDataGridView"
        Me.totalDataGridView.ReadOnly = True
        Me.totalDataGridView.Width = 56
        '
        'colTicketProforma
        '
        Me.colTicketProforma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colTicketProforma.DataPropertyName = "ticket_proforma"
        Me.colTicketProforma.HeaderText = "Nro. Pedido"
        Me.colTicketProforma.Name = "colTicketProforma"
        Me.colTicketProforma.ReadOnly = True
        Me.colTicketProforma.Width = 88
        '
        'colEstado
        '
        Me.colEstado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colEstado.DataPropertyName = "v_Estado"
        Me.colEstado.HeaderText = "Estado"
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        Me.colEstado.Visible = False
        '
        'colLegajo
        '
        Me.colLegajo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colLegajo.DataPropertyName = "ticket_proforma"
        Me.colLegajo.HeaderText = "Legajo"
        Me.colLegajo.Name = "colLegajo"
        Me.colLegajo.ReadOnly = True
        Me.colLegajo.Visible = False
        '
        'colPago
        '
        Me.colPago.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPago.DataPropertyName = "vDetalleFormasPagos"
        Me.colPago.HeaderText = "Forma Pago"
        Me.colPago.Name = "colPago"
        Me.colPago.ReadOnly = True
        Me.colPago.Visible = False
        '
        'SucursalNombre
        '
        Me.SucursalNombre.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.SucursalNombre.DataPropertyName = "v_SucursalNombre"
        Me.SucursalNombre.HeaderText = "Sucursal"
        Me.SucursalNombre.Name = "SucursalNombre"
        Me.SucursalNombre.ReadOnly = True
        Me.SucursalNombre.Visible = False
        '
        'UsuarioNombre
        '
        Me.UsuarioNombre.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.UsuarioNombre.DataPropertyName = "v_VendedorAyN"
        Me.UsuarioNombre.HeaderText = "Vendedor"
        Me.UsuarioNombre.Name = "UsuarioNombre"
        Me.UsuarioNombre.ReadOnly = True
        Me.UsuarioNombre.Width = 78
        '
        'observacion
        '
        Me.observacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.observacion.DataPropertyName = "observaciones"
        Me.observacion.HeaderText = "Observación"
        Me.observacion.Name = "observacion"
        Me.observacion.ReadOnly = True
        Me.observacion.Width = 92
        '
        'cmsPreFacturas
        '
        Me.cmsPreFacturas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnFacturarConGarantiaSeparada, Me.btnCargarFactura, Me.btnCargarFacturaPrueba, Me.btnModificar, Me.btnAnularPrefactura, Me.btnFacturarAOtroCliente, Me.btnFacturarPruebaAOtroCliente, Me.btnImprimir, Me.btnImprimirContrato, Me.btnPfDistBelvitix})
        Me.cmsPreFacturas.Name = "cmsGestionCliente"
        Me.cmsPreFacturas.Size = New System.Drawing.Size(238, 224)
        '
        'btnFacturarConGarantiaSeparada
        '
        Me.btnFacturarConGarantiaSeparada.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnFacturarConGarantiaSeparadaFiscal, Me.btnFacturarConGarantiaSeparadaPrueba})
        Me.btnFacturarConGarantiaSeparada.Name = "btnFacturarConGarantiaSeparada"
        Me.btnFacturarConGarantiaSeparada.Size = New System.Drawing.Size(237, 22)
        Me.btnFacturarConGarantiaSeparada.Text = "Facturar con Garantía separada"
        '
        'btnFacturarConGarantiaSeparadaFiscal
        '
        Me.btnFacturarConGarantiaSeparadaFiscal.Name = "btnFacturarConGarantiaSeparadaFiscal"
        Me.btnFacturarConGarantiaSeparadaFiscal.Size = New System.Drawing.Size(111, 22)
        Me.btnFacturarConGarantiaSeparadaFiscal.Text = "Fiscal"
        '
        'btnFacturarConGarantiaSeparadaPrueba
        '
        Me.btnFacturarConGarantiaSeparadaPrueba.Name = "btnFacturarConGarantiaSeparadaPrueba"
        Me.btnFacturarConGarantiaSeparadaPrueba.Size = New System.Drawing.Size(111, 22)
        Me.btnFacturarConGarantiaSeparadaPrueba.Text = "Prueba"
        '
        'btnCargarFactura
        '
        Me.btnCargarFactura.Name = "btnCargarFactura"
        Me.btnCargarFactura.Size = New System.Drawing.Size(237, 22)
        Me.btnCargarFactura.Text = "Cargar Factura"
        '
        'btnCargarFacturaPrueba
        '
        Me.btnCargarFacturaPrueba.Name = "btnCargarFacturaPrueba"
        Me.btnCargarFacturaPrueba.Size = New System.Drawing.Size(237, 22)
        Me.btnCargarFacturaPrueba.Text = "Cargar Factura Prueba"
        '
        'btnModificar
        '
        Me.btnModificar.Name = "btnModificar"
        Me.btnModificar.Size = New System.Drawing.Size(237, 22)
        Me.btnModificar.Text = "Modificar "
        '
        'btnAnularPrefactura
        '
        Me.btnAnularPrefactura.Image = CType(resources.GetObject("btnAnularPrefactura.Image"), System.Drawing.Image)
        Me.btnAnularPrefactura.Name = "btnAnularPrefactura"
        Me.btnAnularPrefactura.Size = New System.Drawing.Size(237, 22)
        Me.btnAnularPrefactura.Text = "Anular Prefactura"
        '
        'btnFacturarAOtroCliente
        '
        Me.btnFacturarAOtroCliente.Name = "btnFacturarAOtroCliente"
        Me.btnFacturarAOtroCliente.Size = New System.Drawing.Size(237, 22)
        Me.btnFacturarAOtroCliente.Text = "Facturar a Otro Cliente"
        '
        'btnFacturarPruebaAOtroCliente
        '
        Me.btnFacturarPruebaAOtroCliente.Name = "btnFacturarPruebaAOtroCliente"
        Me.btnFacturarPruebaAOtroCliente.Size = New System.Drawing.Size(237, 22)
        Me.btnFacturarPruebaAOtroCliente.Text = "Facturar Prueba a Otro Cliente"
        '
        'btnImprimir
        '
        Me.btnImprimir.Image = CType(resources.GetObject("btnImprimir.Image"), System.Drawing.Image)
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(237, 22)
        Me.btnImprimir.Text = "Imprimir"
        '
        'btnImprimirContrato
        '
        Me.btnImprimirContrato.AccessibleName = "Imprimir Contrato"
        Me.btnImprimirContrato.Image = CType(resources.GetObject("btnImprimirContrato.Image"), System.Drawing.Image)
        Me.btnImprimirContrato.Name = "btnImprimirContrato"
        Me.btnImprimirContrato.Size = New System.Drawing.Size(237, 22)
        Me.btnImprimirContrato.Text = "Imprimir Contrato de Crédito"
        Me.btnImprimirContrato.ToolTipText = "Imprimir contrato de adhesión y/o apertura de crédito"
        '
        'btnPfDistBelvitix
        '
        Me.btnPfDistBelvitix.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnPfImprimirRemito, Me.btnPfImprimirRemitoSinValor, Me.btnPfImprimirRemitoPrefactura})
        Me.btnPfDistBelvitix.Name = "btnPfDistBelvitix"
        Me.btnPfDistBelvitix.Size = New System.Drawing.Size(237, 22)
        Me.btnPfDistBelvitix.Text = "Dist. Curuzú"
        Me.btnPfDistBelvitix.Visible = False
        '
        'btnPfImprimirRemito
        '
        Me.btnPfImprimirRemito.Name = "btnPfImprimirRemito"
        Me.btnPfImprimirRemito.Size = New System.Drawing.Size(218, 22)
        Me.btnPfImprimirRemito.Text = "Imprimir Remito"
        '
        'btnPfImprimirRemitoSinValor
        '
        Me.btnPfImprimirRemitoSinValor.Name = "btnPfImprimirRemitoSinValor"
        Me.btnPfImprimirRemitoSinValor.Size = New System.Drawing.Size(218, 22)
        Me.btnPfImprimirRemitoSinValor.Text = "Imprimir Remito S/Valor"
        '
        'btnPfImprimirRemitoPrefactura
        '
        Me.btnPfImprimirRemitoPrefactura.Name = "btnPfImprimirRemitoPrefactura"
        Me.btnPfImprimirRemitoPrefactura.Size = New System.Drawing.Size(218, 22)
        Me.btnPfImprimirRemitoPrefactura.Text = "Imprimir Remito Prefactura"
        '
        'gbxLineas
        '
        Me.gbxLineas.Controls.Add(Me.spcDetFacPagos)
        Me.gbxLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxLineas.Location = New System.Drawing.Point(0, 0)
        Me.gbxLineas.Name = "gbxLineas"
        Me.gbxLineas.Size = New System.Drawing.Size(854, 234)
        Me.gbxLineas.TabIndex = 1
        Me.gbxLineas.TabStop = False
        Me.gbxLineas.Text = "Detalle de la Prefactura"
        '
        'spcDetFacPagos
        '
        Me.spcDetFacPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcDetFacPagos.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcDetFacPagos.Location = New System.Drawing.Point(3, 22)
        Me.spcDetFacPagos.Name = "spcDetFacPagos"
        '
        'spcDetFacPagos.Panel1
        '
        Me.spcDetFacPagos.Panel1.Controls.Add(Me.dgvPreFacturaLineas)
        '
        'spcDetFacPagos.Panel2
        '
        Me.spcDetFacPagos.Panel2.Controls.Add(Me.dgvPagos)
        Me.spcDetFacPagos.Size = New System.Drawing.Size(848, 209)
        Me.spcDetFacPagos.SplitterDistance = 510
        Me.spcDetFacPagos.SplitterWidth = 8
        Me.spcDetFacPagos.TabIndex = 2
        '
        'dgvPreFacturaLineas
        '
        Me.dgvPreFacturaLineas.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.dgvPreFacturaLineas.AllowUserToAddRows = False
        Me.dgvPreFacturaLineas.AllowUserToDeleteRows = False
        Me.dgvPreFacturaLineas.AllowUserToOrderColumns = True
        Me.dgvPreFacturaLineas.AllowUserToResizeRows = False
        Me.dgvPreFacturaLineas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPreFacturaLineas.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvPreFacturaLineas.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPreFacturaLineas.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvPreFacturaLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Cantidad, Me.codBarra, Me.descripcion, Me.colBultos, Me.Precio, Me.bonificacion, Me.colPrefacLinInteres, Me.IVA, Me.SubTotal, Me.producto_id, Me.trabajo_orden_id, Me.promocion_linea_id, Me.producto, Me.colLinPrefacturaLinea})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPreFacturaLineas.DefaultCellStyle = DataGridViewCellStyle5
        Me.dgvPreFacturaLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPreFacturaLineas.Location = New System.Drawing.Point(0, 0)
        Me.dgvPreFacturaLineas.MultiSelect = False
        Me.dgvPreFacturaLineas.Name = "dgvPreFacturaLineas"
        Me.dgvPreFacturaLineas.ReadOnly = True
        Me.dgvPreFacturaLineas.RowHeadersVisible = False
        Me.dgvPreFacturaLineas.RowTemplate.Height = 24
        Me.dgvPreFacturaLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPreFacturaLineas.Size = New System.Drawing.Size(510, 209)
        Me.dgvPreFacturaLineas.TabIndex = 43
        '
        'Cantidad
        '
        Me.Cantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Cantidad.DataPropertyName = "cant"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Format = "N3"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.Cantidad.DefaultCellStyle = DataGridViewCellStyle6
        Me.Cantidad.HeaderText = "#"
        Me.Cantidad.Name = "Cantidad"
        Me.Cantidad.ReadOnly = True
        Me.Cantidad.Width = 39
        '
        'codBarra
        '
        Me.codBarra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.codBarra.DataPropertyName = "cod_bar"
        Me.codBarra.HeaderText = "Código"
        Me.codBarra.Name = "codBarra"
        Me.codBarra.ReadOnly = True
        Me.codBarra.Width = 65
        '
        'descripcion
        '
        Me.descripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.descripcion.DataPropertyName = "descrip"
        Me.descripcion.HeaderText = "Descripción"
        Me.descripcion.Name = "descripcion"
        Me.descripcion.ReadOnly = True
        Me.descripcion.Width = 88
        '
        'colBultos
        '
        Me.colBultos.DataPropertyName = "vCantBultos"
        Me.colBultos.HeaderText = "Bultos"
        Me.colBultos.Name = "colBultos"
        Me.colBultos.ReadOnly = True
        Me.colBultos.Width = 61
        '
        'Precio
        '
        Me.Precio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Precio.DataPropertyName = "precio"
        DataGridViewCellStyle7.Format = "C2"
        Me.Precio.DefaultCellStyle = DataGridViewCellStyle7
        Me.Precio.HeaderText = "P.U. c/IVA"
        Me.Precio.Name = "Precio"
        Me.Precio.ReadOnly = True
        Me.Precio.Width = 84
        '
        'bonificacion
        '
        Me.bonificacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.bonificacion.DataPropertyName = "vBonificacionUnitaria"
        Me.bonificacion.HeaderText = "Desc/Rec"
        Me.bonificacion.Name = "bonificacion"
        Me.bonificacion.ReadOnly = True
        Me.bonificacion.Width = 82
        '
        'colPrefacLinInteres
        '
        Me.colPrefacLinInteres.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colPrefacLinInteres.DataPropertyName = "interes"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle8.Format = "N2"
        DataGridViewCellStyle8.NullValue = Nothing
        Me.colPrefacLinInteres.DefaultCellStyle = DataGridViewCellStyle8
        Me.colPrefacLinInteres.HeaderText = "Interés"
        Me.colPrefacLinInteres.Name = "colPrefacLinInteres"
        Me.colPrefacLinInteres.ReadOnly = True
        Me.colPrefacLinInteres.Width = 64
        '
        'IVA
        '
        Me.IVA.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.IVA.DataPropertyName = "iva"
        Me.IVA.HeaderText = "I.V.A."
        Me.IVA.Name = "IVA"
        Me.IVA.ReadOnly = True
        Me.IVA.Width = 58
        '
        'SubTotal
        '
        Me.SubTotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.SubTotal.DataPropertyName = "v_Subtotal"
        DataGridViewCellStyle9.Format = "C2"
        Me.SubTotal.DefaultCellStyle = DataGridViewCellStyle9
        Me.SubTotal.HeaderText = "Sub Total"
        Me.SubTotal.Name = "SubTotal"
        Me.SubTotal.ReadOnly = True
        Me.SubTotal.Width = 78
        '
        'producto_id
        '
        Me.producto_id.DataPropertyName = "producto_id"
        Me.producto_id.HeaderText = "producto_id"
        Me.producto_id.Name = "producto_id"
        Me.producto_id.ReadOnly = True
        Me.producto_id.Visible = False
        Me.producto_id.Width = 88
        '
        'trabajo_orden_id
        '
        Me.trabajo_orden_id.DataPropertyName = "trabajo_orden_id"
        Me.trabajo_orden_id.HeaderText = "trabajo_orden_id"
        Me.trabajo_orden_id.Name = "trabajo_orden_id"
        Me.trabajo_orden_id.ReadOnly = True
        Me.trabajo_orden_id.Visible = False
        Me.trabajo_orden_id.Width = 111
        '
        'promocion_linea_id
        '
        Me.promocion_linea_id.DataPropertyName = "promocion_linea_id"
        Me.promocion_linea_id.HeaderText = "promocion_linea_id"
        Me.promocion_linea_id.Name = "promocion_linea_id"
        Me.promocion_linea_id.ReadOnly = True
        Me.promocion_linea_id.Visible = False
        Me.promocion_linea_id.Width = 123
        '
        'producto
        '
        Me.producto.DataPropertyName = "Producto"
        Me.producto.HeaderText = "producto"
        Me.producto.Name = "producto"
        Me.producto.ReadOnly = True
        Me.producto.Visible = False
        Me.producto.Width = 74
        '
        'colLinPrefacturaLinea
        '
        Me.colLinPrefacturaLinea.DataPropertyName = "PrefacturaLinea"
        Me.colLinPrefacturaLinea.HeaderText = "PrefacturaLinea"
        Me.colLinPrefacturaLinea.Name = "colLinPrefacturaLinea"
        Me.colLinPrefacturaLinea.ReadOnly = True
        Me.colLinPrefacturaLinea.Visible = False
        Me.colLinPrefacturaLinea.Width = 107
        '
        'dgvPagos
        '
        Me.dgvPagos.AllowUserToAddRows = False
        Me.dgvPagos.AllowUserToDeleteRows = False
        Me.dgvPagos.AllowUserToOrderColumns = True
        Me.dgvPagos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPagos.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvPagos.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPagos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.dgvPagos.ColumnHeadersHeight = 29
        Me.dgvPagos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.formapagoDataGridView, Me.importeDataGridView, Me.ImportePesos})
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPagos.DefaultCellStyle = DataGridViewCellStyle14
        Me.dgvPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPagos.Location = New System.Drawing.Point(0, 0)
        Me.dgvPagos.Name = "dgvPagos"
        Me.dgvPagos.ReadOnly = True
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPagos.RowHeadersDefaultCellStyle = DataGridViewCellStyle12
        Me.dgvPagos.RowHeadersVisible = False
        Me.dgvPagos.RowHeadersWidth = 51
        Me.dgvPagos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPagos.Size = New System.Drawing.Size(330, 209)
        Me.dgvPagos.TabIndex = 60
        '
        'formapagoDataGridView
        '
        Me.formapagoDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.formapagoDataGridView.DataPropertyName = "vFormaPago"
        Me.formapagoDataGridView.HeaderText = "Forma de Pago"
        Me.formapagoDataGridView.MinimumWidth = 6
        Me.formapagoDataGridView.Name = "formapagoDataGridView"
        Me.formapagoDataGridView.ReadOnly = True
        Me.formapagoDataGridView.Width = 104
        '
        'importeDataGridView
        '
        Me.importeDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.importeDataGridView.DataPropertyName = "ImportePesos"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle10.Format = "N2"
        Me.importeDataGridView.DefaultCellStyle = DataGridViewCellStyle10
        Me.importeDataGridView.HeaderText = "Subtotal"
        Me.importeDataGridView.MinimumWidth = 6
        Me.importeDataGridView.Name = "importeDataGridView"
        Me.importeDataGridView.ReadOnly = True
        Me.importeDataGridView.Width = 71
        '
        'ImportePesos
        '
        Me.ImportePesos.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ImportePesos.DataPropertyName = "v_total"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.Format = "C2"
        Me.ImportePesos.DefaultCellStyle = DataGridViewCellStyle11
        Me.ImportePesos.HeaderText = "Total $"
        Me.ImportePesos.MinimumWidth = 6
        Me.ImportePesos.Name = "ImportePesos"
        Me.ImportePesos.ReadOnly = True
        Me.ImportePesos.Width = 65
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkActivarFiltros)
        Me.GroupBox1.Controls.Add(Me.lblVendedor)
        Me.GroupBox1.Controls.Add(Me.cbxVendedor)
        Me.GroupBox1.Controls.Add(Me.btnActualizarPrefacturas)
        Me.GroupBox1.Controls.Add(Me.cbxSucursal)
        Me.GroupBox1.Controls.Add(Me.tsPrefactura)
        Me.GroupBox1.Controls.Add(Me.btnBuscar)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.dtpHasta)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.dtpDesde)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(11, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(854, 61)
        Me.GroupBox1.TabIndex = 65
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Buscar"
        '
        'chkActivarFiltros
        '
        Me.chkActivarFiltros.AutoSize = True
        Me.chkActivarFiltros.ForeColor = System.Drawing.Color.Black
        Me.chkActivarFiltros.Location = New System.Drawing.Point(320, 49)
        Me.chkActivarFiltros.Name = "chkActivarFiltros"
        Me.chkActivarFiltros.Size = New System.Drawing.Size(102, 17)
        Me.chkActivarFiltros.TabIndex = 180
        Me.chkActivarFiltros.Text = "Activar filtros"
        Me.chkActivarFiltros.UseVisualStyleBackColor = True
        Me.chkActivarFiltros.Visible = False
        '
        'lblVendedor
        '
        Me.lblVendedor.AutoSize = True
        Me.lblVendedor.ForeColor = System.Drawing.Color.Black
        Me.lblVendedor.Location = New System.Drawing.Point(16, 51)
        Me.lblVendedor.Name = "lblVendedor"
        Me.lblVendedor.Size = New System.Drawing.Size(66, 13)
        Me.lblVendedor.TabIndex = 178
        Me.lblVendedor.Text = "Vendedor:"
        Me.lblVendedor.Visible = False
        '
        'cbxVendedor
        '
        Me.cbxVendedor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxVendedor.FormattingEnabled = True
        Me.cbxVendedor.Location = New System.Drawing.Point(90, 47)
        Me.cbxVendedor.Name = "cbxVendedor"
        Me.cbxVendedor.Size = New System.Drawing.Size(212, 21)
        Me.cbxVendedor.TabIndex = 179
        Me.cbxVendedor.Visible = False
        '
        'btnActualizarPrefacturas
        '
        Me.btnActualizarPrefacturas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnActualizarPrefacturas.Location = New System.Drawing.Point(703, 13)
        Me.btnActualizarPrefacturas.Name = "btnActualizarPrefacturas"
        Me.btnActualizarPrefacturas.Size = New System.Drawing.Size(145, 28)
        Me.btnActualizarPrefacturas.TabIndex = 177
        Me.btnActualizarPrefacturas.Text = "Actualizar Prefacturas"
        Me.btnActualizarPrefacturas.UseVisualStyleBackColor = True
        '
        'cbxSucursal
        '
        Me.cbxSucursal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSucursal.FormattingEnabled = True
        Me.cbxSucursal.Location = New System.Drawing.Point(375, 17)
        Me.cbxSucursal.Name = "cbxSucursal"
        Me.cbxSucursal.Size = New System.Drawing.Size(105, 21)
        Me.cbxSucursal.TabIndex = 176
        '
        'tsPrefactura
        '
        Me.tsPrefactura.Dock = System.Windows.Forms.DockStyle.None
        Me.tsPrefactura.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsdPrefactura})
        Me.tsPrefactura.Location = New System.Drawing.Point(517, 13)
        Me.tsPrefactura.Name = "tsPrefactura"
        Me.tsPrefactura.Size = New System.Drawing.Size(121, 25)
        Me.tsPrefactura.TabIndex = 175
        Me.tsPrefactura.Text = "ToolStrip1"
        '
        'tsdPrefactura
        '
        Me.tsdPrefactura.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevaPrefac, Me.tsSeparadorCheques})
        Me.tsdPrefactura.Image = My.Resources.Resources.add
        Me.tsdPrefactura.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsdPrefactura.Name = "tsdPrefactura"
        Me.tsdPrefactura.Size = New System.Drawing.Size(78, 22)
        Me.tsdPrefactura.Text = "Agregar"
        '
        'btnNuevaPrefac
        '
        Me.btnNuevaPrefac.Name = "btnNuevaPrefac"
        Me.btnNuevaPrefac.Size = New System.Drawing.Size(180, 22)
        Me.btnNuevaPrefac.Text = "Prefactura"
        '
        'tsSeparadorCheques
        '
        Me.tsSeparadorCheques.Name = "tsSeparadorCheques"
        Me.tsSeparadorCheques.Size = New System.Drawing.Size(177, 6)
        '
        'btnBuscar
        '
        Me.btnBuscar.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscar.ForeColor = System.Drawing.Color.Black
        Me.btnBuscar.Image = CType(resources.GetObject("btnBuscar.Image"), System.Drawing.Image)
        Me.btnBuscar.Location = New System.Drawing.Point(486, 13)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(28, 28)
        Me.btnBuscar.TabIndex = 174
        Me.btnBuscar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnBuscar, "Refrescar (F3)")
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(308, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 172
        Me.Label3.Text = "Sucursal:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(164, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 172
        Me.Label1.Text = "Hasta:"
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHasta.Location = New System.Drawing.Point(214, 17)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(88, 21)
        Me.dtpHasta.TabIndex = 171
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(16, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 13)
        Me.Label2.TabIndex = 170
        Me.Label2.Text = "Desde:"
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesde.Location = New System.Drawing.Point(70, 17)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(88, 21)
        Me.dtpDesde.TabIndex = 169
        '
        'FrmAdmPrefacturas
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.ClientSize = New System.Drawing.Size(884, 611)
        Me.Controls.Add(Me.tbcPestanias)
        Me.KeyPreview = True
        Me.Name = "FrmAdmPrefacturas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Prefacturas"
        Me.tbcPestanias.ResumeLayout(False)
        Me.tbpPrefacturas.ResumeLayout(False)
        Me.spcPresupuestos.Panel1.ResumeLayout(False)
        Me.spcPresupuestos.Panel2.ResumeLayout(False)
        CType(Me.spcPresupuestos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPresupuestos.ResumeLayout(False)
        Me.gbxFacturas.ResumeLayout(False)
        CType(Me.dgvPreFacturas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPreFacturas.ResumeLayout(False)
        Me.gbxLineas.ResumeLayout(False)
        Me.spcDetFacPagos.Panel1.ResumeLayout(False)
        Me.spcDetFacPagos.Panel2.ResumeLayout(False)
        CType(Me.spcDetFacPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDetFacPagos.ResumeLayout(False)
        CType(Me.dgvPreFacturaLineas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tsPrefactura.ResumeLayout(False)
        Me.tsPrefactura.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
