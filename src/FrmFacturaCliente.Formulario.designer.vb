Partial Class FrmFacturaCliente
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim FechaLabel As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFacturaCliente))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gbxProdPed = New System.Windows.Forms.GroupBox()
        Me.btnPromocion = New System.Windows.Forms.Button()
        Me.btnBuscarServicio = New System.Windows.Forms.Button()
        Me.btnBuscarProductoStk = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtServicio = New System.Windows.Forms.TextBox()
        Me.txtCodigoProducto = New System.Windows.Forms.TextBox()
        Me.dgvLineas = New System.Windows.Forms.DataGridView()
        Me.cmsLinea = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnDescuento = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRecargo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAgregarAnticipo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAgregarDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarImporte = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarCantidad = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarDescuento = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnVerAgrupacion = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnEliminarLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxDatosFactura = New System.Windows.Forms.GroupBox()
        Me.chkConsumidorFinal = New System.Windows.Forms.CheckBox()
        Me.chkObservaciones = New System.Windows.Forms.CheckBox()
        Me.pnlFiscal = New System.Windows.Forms.Panel()
        Me.cbxFiscal = New System.Windows.Forms.ComboBox()
        Me.lblNroLoteFiscal = New System.Windows.Forms.Label()
        Me.lblFiscal = New System.Windows.Forms.Label()
        Me.lblLoteFiscal = New System.Windows.Forms.Label()
        Me.cbxLoteFiscal = New System.Windows.Forms.ComboBox()
        Me.btnNuevoLoteFiscal = New System.Windows.Forms.Button()
        Me.lblConsumidorFinal = New System.Windows.Forms.Label()
        Me.pbxAutorizarVendedor = New System.Windows.Forms.PictureBox()
        Me.cbxVendedor = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.lblObservPie = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtObservacion = New System.Windows.Forms.TextBox()
        Me.cmsObservaciones = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnCopiarPropProductos = New System.Windows.Forms.ToolStripMenuItem()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbxTipo = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtNroFact = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbxLineas = New System.Windows.Forms.GroupBox()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.btnSalir = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.PrincipalPanel = New System.Windows.Forms.Panel()
        Me.spcLineas = New System.Windows.Forms.SplitContainer()
        Me.gbxPagos = New System.Windows.Forms.GroupBox()
        Me.lblTotalPago = New System.Windows.Forms.Label()
        Me.dgvPago = New System.Windows.Forms.DataGridView()
        Me.formapagoDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.importeDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImportePesos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.loteDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cuponDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Conciliado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsPagos = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnAgregarPago = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarPago = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminarPago = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnVuelto = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAnularCupon = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCheques = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDiferencia = New System.Windows.Forms.Label()
        Me.lblFinanciacion = New System.Windows.Forms.Label()
        Me.lblPromocion = New System.Windows.Forms.Label()
        Me.lblTotalFactura = New System.Windows.Forms.Label()
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnModificarCliente = New System.Windows.Forms.Button()
        Me.chkOrdenEntrega = New System.Windows.Forms.CheckBox()
        Me.ToolTipValidar = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrAbrir = New System.Windows.Forms.Timer(Me.components)
        Me.erpInfo = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Cantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFacturaLinea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.codBarra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.depositocolumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Precio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bonificacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInteres = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IVA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SubTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.producto_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trabajo_orden_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.promocion_linea_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLstLineas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        FechaLabel = New System.Windows.Forms.Label()
        Me.gbxProdPed.SuspendLayout()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLinea.SuspendLayout()
        Me.gbxDatosFactura.SuspendLayout()
        Me.pnlFiscal.SuspendLayout()
        CType(Me.pbxAutorizarVendedor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsObservaciones.SuspendLayout()
        Me.gbxLineas.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.PrincipalPanel.SuspendLayout()
        CType(Me.spcLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcLineas.Panel1.SuspendLayout()
        Me.spcLineas.Panel2.SuspendLayout()
        Me.spcLineas.SuspendLayout()
        Me.gbxPagos.SuspendLayout()
        CType(Me.dgvPago, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPagos.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FechaLabel
        '
        FechaLabel.AutoSize = True
        FechaLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        FechaLabel.ForeColor = System.Drawing.Color.White
        FechaLabel.Location = New System.Drawing.Point(154, 21)
        FechaLabel.Name = "FechaLabel"
        FechaLabel.Size = New System.Drawing.Size(45, 13)
        FechaLabel.TabIndex = 1
        FechaLabel.Text = "Fecha:"
        '
        'gbxProdPed
        '
        Me.gbxProdPed.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxProdPed.Controls.Add(Me.btnPromocion)
        Me.gbxProdPed.Controls.Add(Me.btnBuscarServicio)
        Me.gbxProdPed.Controls.Add(Me.btnBuscarProductoStk)
        Me.gbxProdPed.Controls.Add(Me.Label2)
        Me.gbxProdPed.Controls.Add(Me.Label13)
        Me.gbxProdPed.Controls.Add(Me.txtServicio)
        Me.gbxProdPed.Controls.Add(Me.txtCodigoProducto)
        Me.gbxProdPed.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxProdPed.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxProdPed.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxProdPed.Location = New System.Drawing.Point(0, 0)
        Me.gbxProdPed.Name = "gbxProdPed"
        Me.gbxProdPed.Size = New System.Drawing.Size(642, 58)
        Me.gbxProdPed.TabIndex = 3
        Me.gbxProdPed.TabStop = False
        Me.gbxProdPed.Text = "Agregar Línea"
        '
        'btnPromocion
        '
        Me.btnPromocion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPromocion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPromocion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnPromocion.Image = CType(resources.GetObject("btnPromocion.Image"), System.Drawing.Image)
        Me.btnPromocion.Location = New System.Drawing.Point(535, 13)
        Me.btnPromocion.Name = "btnPromocion"
        Me.btnPromocion.Size = New System.Drawing.Size(101, 29)
        Me.btnPromocion.TabIndex = 154
        Me.btnPromocion.Text = "Promoción"
        Me.btnPromocion.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnPromocion, "Seleccione las líneas de la factura para calcular la promoción")
        Me.btnPromocion.UseVisualStyleBackColor = True
        '
        'btnBuscarServicio
        '
        Me.btnBuscarServicio.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarServicio.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarServicio.Image = CType(resources.GetObject("btnBuscarServicio.Image"), System.Drawing.Image)
        Me.btnBuscarServicio.Location = New System.Drawing.Point(206, 13)
        Me.btnBuscarServicio.Name = "btnBuscarServicio"
        Me.btnBuscarServicio.Size = New System.Drawing.Size(32, 29)
        Me.btnBuscarServicio.TabIndex = 4
        Me.btnBuscarServicio.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnBuscarServicio, "Buscar Servicio")
        Me.btnBuscarServicio.UseVisualStyleBackColor = True
        '
        'btnBuscarProductoStk
        '
        Me.btnBuscarProductoStk.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarProductoStk.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarProductoStk.Image = CType(resources.GetObject("btnBuscarProductoStk.Image"), System.Drawing.Image)
        Me.btnBuscarProductoStk.Location = New System.Drawing.Point(488, 13)
        Me.btnBuscarProductoStk.Name = "btnBuscarProductoStk"
        Me.btnBuscarProductoStk.Size = New System.Drawing.Size(32, 29)
        Me.btnBuscarProductoStk.TabIndex = 2
        Me.btnBuscarProductoStk.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnBuscarProductoStk, "Buscar Producto en Stock")
        Me.btnBuscarProductoStk.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(4, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 13)
        Me.Label2.TabIndex = 153
        Me.Label2.Text = "Concepto:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.White
        Me.Label13.Location = New System.Drawing.Point(313, 21)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(62, 13)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Producto:"
        '
        'txtServicio
        '
        Me.txtServicio.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServicio.Location = New System.Drawing.Point(76, 19)
        Me.txtServicio.Name = "txtServicio"
        Me.txtServicio.Size = New System.Drawing.Size(123, 21)
        Me.txtServicio.TabIndex = 3
        '
        'txtCodigoProducto
        '
        Me.txtCodigoProducto.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCodigoProducto.Location = New System.Drawing.Point(384, 19)
        Me.txtCodigoProducto.Name = "txtCodigoProducto"
        Me.txtCodigoProducto.Size = New System.Drawing.Size(99, 21)
        Me.txtCodigoProducto.TabIndex = 1
        '
        'dgvLineas
        '
        Me.dgvLineas.AllowUserToAddRows = False
        Me.dgvLineas.AllowUserToDeleteRows = False
        Me.dgvLineas.AllowUserToOrderColumns = True
        Me.dgvLineas.AllowUserToResizeRows = False
        Me.dgvLineas.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.dgvLineas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Cantidad, Me.colFacturaLinea, Me.codBarra, Me.descripcion, Me.depositocolumn, Me.Precio, Me.bonificacion, Me.colInteres, Me.IVA, Me.SubTotal, Me.producto_id, Me.trabajo_orden_id, Me.promocion_linea_id, Me.colLstLineas})
        Me.dgvLineas.ContextMenuStrip = Me.cmsLinea
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvLineas.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLineas.Location = New System.Drawing.Point(3, 18)
        Me.dgvLineas.Name = "dgvLineas"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvLineas.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvLineas.RowHeadersVisible = False
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.dgvLineas.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvLineas.RowTemplate.Height = 24
        Me.dgvLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLineas.Size = New System.Drawing.Size(636, 158)
        Me.dgvLineas.TabIndex = 42
        '
        'cmsLinea
        '
        Me.cmsLinea.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsLinea.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnDescuento, Me.btnRecargo, Me.btnAgregarAnticipo, Me.ToolStripSeparator3, Me.btnAgregarDesc, Me.btnModificarImporte, Me.btnModificarCantidad, Me.btnModificarDescuento, Me.ToolStripSeparator2, Me.btnVerAgrupacion, Me.ToolStripSeparator4, Me.btnEliminarLinea})
        Me.cmsLinea.Name = "cmsLinea"
        Me.cmsLinea.Size = New System.Drawing.Size(195, 256)
        '
        'btnDescuento
        '
        Me.btnDescuento.Name = "btnDescuento"
        Me.btnDescuento.Size = New System.Drawing.Size(194, 26)
        Me.btnDescuento.Text = "Descuento"
        '
        'btnRecargo
        '
        Me.btnRecargo.Name = "btnRecargo"
        Me.btnRecargo.Size = New System.Drawing.Size(194, 26)
        Me.btnRecargo.Text = "Recargo"
        '
        'btnAgregarAnticipo
        '
        Me.btnAgregarAnticipo.Image = CType(resources.GetObject("btnAgregarAnticipo.Image"), System.Drawing.Image)
        Me.btnAgregarAnticipo.Name = "btnAgregarAnticipo"
        Me.btnAgregarAnticipo.Size = New System.Drawing.Size(194, 26)
        Me.btnAgregarAnticipo.Text = "Buscar Anticipo"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(191, 6)
        '
        'btnAgregarDesc
        '
        Me.btnAgregarDesc.Name = "btnAgregarDesc"
        Me.btnAgregarDesc.Size = New System.Drawing.Size(194, 26)
        Me.btnAgregarDesc.Text = "Modificar Descripción"
        '
        'btnModificarImporte
        '
        Me.btnModificarImporte.Image = CType(resources.GetObject("btnModificarImporte.Image"), System.Drawing.Image)
        Me.btnModificarImporte.Name = "btnModificarImporte"
        Me.btnModificarImporte.Size = New System.Drawing.Size(194, 26)
        Me.btnModificarImporte.Text = "Modificar Importe"
        '
        'btnModificarCantidad
        '
        Me.btnModificarCantidad.Image = CType(resources.GetObject("btnModificarCantidad.Image"), System.Drawing.Image)
        Me.btnModificarCantidad.Name = "btnModificarCantidad"
        Me.btnModificarCantidad.Size = New System.Drawing.Size(194, 26)
        Me.btnModificarCantidad.Text = "Modificar Cantidad"
        '
        'btnModificarDescuento
        '
        Me.btnModificarDescuento.Name = "btnModificarDescuento"
        Me.btnModificarDescuento.Size = New System.Drawing.Size(194, 26)
        Me.btnModificarDescuento.Text = "Modificar Descuento"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(191, 6)
        '
        'btnVerAgrupacion
        '
        Me.btnVerAgrupacion.Name = "btnVerAgrupacion"
        Me.btnVerAgrupacion.Size = New System.Drawing.Size(194, 26)
        Me.btnVerAgrupacion.Text = "Ver Agrupación"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(191, 6)
        '
        'btnEliminarLinea
        '
        Me.btnEliminarLinea.Image = CType(resources.GetObject("btnEliminarLinea.Image"), System.Drawing.Image)
        Me.btnEliminarLinea.Name = "btnEliminarLinea"
        Me.btnEliminarLinea.Size = New System.Drawing.Size(194, 26)
        Me.btnEliminarLinea.Text = "Eliminar"
        '
        'gbxDatosFactura
        '
        Me.gbxDatosFactura.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxDatosFactura.Controls.Add(Me.chkConsumidorFinal)
        Me.gbxDatosFactura.Controls.Add(Me.chkObservaciones)
        Me.gbxDatosFactura.Controls.Add(Me.pnlFiscal)
        Me.gbxDatosFactura.Controls.Add(Me.lblConsumidorFinal)
        Me.gbxDatosFactura.Controls.Add(Me.pbxAutorizarVendedor)
        Me.gbxDatosFactura.Controls.Add(Me.cbxVendedor)
        Me.gbxDatosFactura.Controls.Add(Me.Label4)
        Me.gbxDatosFactura.Controls.Add(Me.cbxPtoVta)
        Me.gbxDatosFactura.Controls.Add(Me.lblObservPie)
        Me.gbxDatosFactura.Controls.Add(Me.Label6)
        Me.gbxDatosFactura.Controls.Add(FechaLabel)
        Me.gbxDatosFactura.Controls.Add(Me.txtObservacion)
        Me.gbxDatosFactura.Controls.Add(Me.dtpFecha)
        Me.gbxDatosFactura.Controls.Add(Me.Label7)
        Me.gbxDatosFactura.Controls.Add(Me.cbxTipo)
        Me.gbxDatosFactura.Controls.Add(Me.Label5)
        Me.gbxDatosFactura.Controls.Add(Me.txtNroFact)
        Me.gbxDatosFactura.Controls.Add(Me.Label1)
        Me.gbxDatosFactura.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxDatosFactura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxDatosFactura.Location = New System.Drawing.Point(2, 3)
        Me.gbxDatosFactura.Name = "gbxDatosFactura"
        Me.gbxDatosFactura.Size = New System.Drawing.Size(309, 201)
        Me.gbxDatosFactura.TabIndex = 0
        Me.gbxDatosFactura.TabStop = False
        Me.gbxDatosFactura.Text = "Datos Factura"
        '
        'chkConsumidorFinal
        '
        Me.chkConsumidorFinal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkConsumidorFinal.AutoSize = True
        Me.chkConsumidorFinal.Checked = True
        Me.chkConsumidorFinal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkConsumidorFinal.Location = New System.Drawing.Point(183, 133)
        Me.chkConsumidorFinal.Name = "chkConsumidorFinal"
        Me.chkConsumidorFinal.Size = New System.Drawing.Size(15, 14)
        Me.chkConsumidorFinal.TabIndex = 192
        Me.chkConsumidorFinal.UseVisualStyleBackColor = True
        '
        'chkObservaciones
        '
        Me.chkObservaciones.AutoSize = True
        Me.chkObservaciones.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkObservaciones.Location = New System.Drawing.Point(86, 133)
        Me.chkObservaciones.Name = "chkObservaciones"
        Me.chkObservaciones.Size = New System.Drawing.Size(76, 17)
        Me.chkObservaciones.TabIndex = 195
        Me.chkObservaciones.Text = "Imprimir"
        Me.ToolTip1.SetToolTip(Me.chkObservaciones, "Imprimir las observaciones en la factura")
        Me.chkObservaciones.UseVisualStyleBackColor = True
        '
        'pnlFiscal
        '
        Me.pnlFiscal.Controls.Add(Me.cbxFiscal)
        Me.pnlFiscal.Controls.Add(Me.lblNroLoteFiscal)
        Me.pnlFiscal.Controls.Add(Me.lblFiscal)
        Me.pnlFiscal.Controls.Add(Me.lblLoteFiscal)
        Me.pnlFiscal.Controls.Add(Me.cbxLoteFiscal)
        Me.pnlFiscal.Controls.Add(Me.btnNuevoLoteFiscal)
        Me.pnlFiscal.Location = New System.Drawing.Point(6, 100)
        Me.pnlFiscal.Name = "pnlFiscal"
        Me.pnlFiscal.Size = New System.Drawing.Size(297, 30)
        Me.pnlFiscal.TabIndex = 194
        '
        'cbxFiscal
        '
        Me.cbxFiscal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFiscal.FormattingEnabled = True
        Me.cbxFiscal.Location = New System.Drawing.Point(45, 4)
        Me.cbxFiscal.Name = "cbxFiscal"
        Me.cbxFiscal.Size = New System.Drawing.Size(127, 22)
        Me.cbxFiscal.TabIndex = 0
        '
        'lblNroLoteFiscal
        '
        Me.lblNroLoteFiscal.AutoSize = True
        Me.lblNroLoteFiscal.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNroLoteFiscal.Location = New System.Drawing.Point(214, 7)
        Me.lblNroLoteFiscal.Name = "lblNroLoteFiscal"
        Me.lblNroLoteFiscal.Size = New System.Drawing.Size(25, 14)
        Me.lblNroLoteFiscal.TabIndex = 2
        Me.lblNroLoteFiscal.Text = "29"
        '
        'lblFiscal
        '
        Me.lblFiscal.AutoSize = True
        Me.lblFiscal.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFiscal.ForeColor = System.Drawing.Color.White
        Me.lblFiscal.Location = New System.Drawing.Point(1, 8)
        Me.lblFiscal.Name = "lblFiscal"
        Me.lblFiscal.Size = New System.Drawing.Size(43, 13)
        Me.lblFiscal.TabIndex = 1
        Me.lblFiscal.Text = "Fiscal:"
        '
        'lblLoteFiscal
        '
        Me.lblLoteFiscal.AutoSize = True
        Me.lblLoteFiscal.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoteFiscal.ForeColor = System.Drawing.Color.White
        Me.lblLoteFiscal.Location = New System.Drawing.Point(178, 8)
        Me.lblLoteFiscal.Name = "lblLoteFiscal"
        Me.lblLoteFiscal.Size = New System.Drawing.Size(36, 13)
        Me.lblLoteFiscal.TabIndex = 1
        Me.lblLoteFiscal.Text = "Lote:"
        '
        'cbxLoteFiscal
        '
        Me.cbxLoteFiscal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLoteFiscal.FormattingEnabled = True
        Me.cbxLoteFiscal.Location = New System.Drawing.Point(217, 4)
        Me.cbxLoteFiscal.Name = "cbxLoteFiscal"
        Me.cbxLoteFiscal.Size = New System.Drawing.Size(44, 22)
        Me.cbxLoteFiscal.TabIndex = 3
        Me.cbxLoteFiscal.Visible = False
        '
        'btnNuevoLoteFiscal
        '
        Me.btnNuevoLoteFiscal.Image = CType(resources.GetObject("btnNuevoLoteFiscal.Image"), System.Drawing.Image)
        Me.btnNuevoLoteFiscal.Location = New System.Drawing.Point(265, 1)
        Me.btnNuevoLoteFiscal.Name = "btnNuevoLoteFiscal"
        Me.btnNuevoLoteFiscal.Size = New System.Drawing.Size(28, 27)
        Me.btnNuevoLoteFiscal.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.btnNuevoLoteFiscal, "Nuevo Lote Fiscal")
        Me.btnNuevoLoteFiscal.UseVisualStyleBackColor = True
        '
        'lblConsumidorFinal
        '
        Me.lblConsumidorFinal.AutoSize = True
        Me.lblConsumidorFinal.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConsumidorFinal.Location = New System.Drawing.Point(196, 133)
        Me.lblConsumidorFinal.Name = "lblConsumidorFinal"
        Me.lblConsumidorFinal.Size = New System.Drawing.Size(106, 13)
        Me.lblConsumidorFinal.TabIndex = 193
        Me.lblConsumidorFinal.Text = "Consumidor Final"
        '
        'pbxAutorizarVendedor
        '
        Me.pbxAutorizarVendedor.Image = CType(resources.GetObject("pbxAutorizarVendedor.Image"), System.Drawing.Image)
        Me.pbxAutorizarVendedor.Location = New System.Drawing.Point(15, 76)
        Me.pbxAutorizarVendedor.Name = "pbxAutorizarVendedor"
        Me.pbxAutorizarVendedor.Size = New System.Drawing.Size(16, 16)
        Me.pbxAutorizarVendedor.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbxAutorizarVendedor.TabIndex = 191
        Me.pbxAutorizarVendedor.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbxAutorizarVendedor, "Autorizar cambio de vendedor")
        '
        'cbxVendedor
        '
        Me.cbxVendedor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxVendedor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxVendedor.DropDownWidth = 240
        Me.cbxVendedor.Enabled = False
        Me.cbxVendedor.FormattingEnabled = True
        Me.cbxVendedor.Location = New System.Drawing.Point(107, 75)
        Me.cbxVendedor.Name = "cbxVendedor"
        Me.cbxVendedor.Size = New System.Drawing.Size(192, 22)
        Me.cbxVendedor.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(31, 78)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Vendedor:"
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(107, 46)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(59, 20)
        Me.cbxPtoVta.TabIndex = 3
        '
        'lblObservPie
        '
        Me.lblObservPie.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblObservPie.AutoEllipsis = True
        Me.lblObservPie.Font = New System.Drawing.Font("Verdana", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblObservPie.ForeColor = System.Drawing.Color.White
        Me.lblObservPie.Location = New System.Drawing.Point(10, 186)
        Me.lblObservPie.Name = "lblObservPie"
        Me.lblObservPie.Size = New System.Drawing.Size(293, 12)
        Me.lblObservPie.TabIndex = 9
        Me.lblObservPie.Text = "Las observaciones saldrán impresas en el comprobante."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(7, 133)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(78, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Observación"
        '
        'txtObservacion
        '
        Me.txtObservacion.ContextMenuStrip = Me.cmsObservaciones
        Me.txtObservacion.Font = New System.Drawing.Font("Verdana", 6.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObservacion.Location = New System.Drawing.Point(10, 151)
        Me.txtObservacion.Multiline = True
        Me.txtObservacion.Name = "txtObservacion"
        Me.txtObservacion.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtObservacion.Size = New System.Drawing.Size(289, 34)
        Me.txtObservacion.TabIndex = 10
        '
        'cmsObservaciones
        '
        Me.cmsObservaciones.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCopiarPropProductos})
        Me.cmsObservaciones.Name = "cmsObservaciones"
        Me.cmsObservaciones.Size = New System.Drawing.Size(198, 26)
        '
        'btnCopiarPropProductos
        '
        Me.btnCopiarPropProductos.Name = "btnCopiarPropProductos"
        Me.btnCopiarPropProductos.Size = New System.Drawing.Size(197, 22)
        Me.btnCopiarPropProductos.Text = "Copiar Prop. Productos"
        '
        'dtpFecha
        '
        Me.dtpFecha.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(200, 18)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(99, 21)
        Me.dtpFecha.TabIndex = 2
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(62, 21)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(36, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Tipo:"
        '
        'cbxTipo
        '
        Me.cbxTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxTipo.FormattingEnabled = True
        Me.cbxTipo.Location = New System.Drawing.Point(108, 18)
        Me.cbxTipo.Name = "cbxTipo"
        Me.cbxTipo.Size = New System.Drawing.Size(45, 21)
        Me.cbxTipo.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(176, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "-"
        '
        'txtNroFact
        '
        Me.txtNroFact.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNroFact.Location = New System.Drawing.Point(200, 47)
        Me.txtNroFact.MaxLength = 8
        Me.txtNroFact.Name = "txtNroFact"
        Me.txtNroFact.Size = New System.Drawing.Size(99, 21)
        Me.txtNroFact.TabIndex = 5
        Me.txtNroFact.Text = "00000000"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(19, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Nro. Factura:"
        '
        'gbxLineas
        '
        Me.gbxLineas.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxLineas.Controls.Add(Me.dgvLineas)
        Me.gbxLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxLineas.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxLineas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxLineas.Location = New System.Drawing.Point(0, 0)
        Me.gbxLineas.Name = "gbxLineas"
        Me.gbxLineas.Size = New System.Drawing.Size(642, 179)
        Me.gbxLineas.TabIndex = 0
        Me.gbxLineas.TabStop = False
        Me.gbxLineas.Text = "Items"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.BackColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.ToolStrip2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStrip2.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuardar, Me.btnSalir, Me.ToolStripLabel1})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip2.Size = New System.Drawing.Size(650, 41)
        Me.ToolStrip2.TabIndex = 0
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'btnGuardar
        '
        Me.btnGuardar.ForeColor = System.Drawing.Color.White
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGuardar.Margin = New System.Windows.Forms.Padding(10, 1, 0, 2)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(65, 38)
        Me.btnGuardar.Text = "&Guardar"
        Me.btnGuardar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'btnSalir
        '
        Me.btnSalir.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnSalir.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.ForeColor = System.Drawing.Color.White
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(53, 38)
        Me.btnSalir.Text = "&Volver"
        Me.btnSalir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Verdana", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripLabel1.Margin = New System.Windows.Forms.Padding(120, 1, 0, 2)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(0, 38)
        '
        'PrincipalPanel
        '
        Me.PrincipalPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrincipalPanel.Controls.Add(Me.spcLineas)
        Me.PrincipalPanel.Controls.Add(Me.gbxPagos)
        Me.PrincipalPanel.Controls.Add(Me.Panel4)
        Me.PrincipalPanel.Controls.Add(Me.gbxDatosFactura)
        Me.PrincipalPanel.Enabled = False
        Me.PrincipalPanel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrincipalPanel.Location = New System.Drawing.Point(0, 40)
        Me.PrincipalPanel.Name = "PrincipalPanel"
        Me.PrincipalPanel.Size = New System.Drawing.Size(650, 496)
        Me.PrincipalPanel.TabIndex = 167
        '
        'spcLineas
        '
        Me.spcLineas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcLineas.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcLineas.IsSplitterFixed = True
        Me.spcLineas.Location = New System.Drawing.Point(2, 210)
        Me.spcLineas.Name = "spcLineas"
        Me.spcLineas.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcLineas.Panel1
        '
        Me.spcLineas.Panel1.Controls.Add(Me.gbxProdPed)
        '
        'spcLineas.Panel2
        '
        Me.spcLineas.Panel2.Controls.Add(Me.gbxLineas)
        Me.spcLineas.Size = New System.Drawing.Size(642, 245)
        Me.spcLineas.SplitterDistance = 58
        Me.spcLineas.SplitterWidth = 8
        Me.spcLineas.TabIndex = 176
        '
        'gbxPagos
        '
        Me.gbxPagos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxPagos.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxPagos.Controls.Add(Me.lblTotalPago)
        Me.gbxPagos.Controls.Add(Me.dgvPago)
        Me.gbxPagos.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxPagos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxPagos.Location = New System.Drawing.Point(317, 3)
        Me.gbxPagos.Name = "gbxPagos"
        Me.gbxPagos.Size = New System.Drawing.Size(327, 201)
        Me.gbxPagos.TabIndex = 1
        Me.gbxPagos.TabStop = False
        Me.gbxPagos.Text = "Forma de Pago"
        '
        'lblTotalPago
        '
        Me.lblTotalPago.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotalPago.AutoEllipsis = True
        Me.erpInfo.SetError(Me.lblTotalPago, "Agregue o modifique las formas de pago que necesite. Se agrega automáticamente C" &
        "rédito a Favor por la diferencia")
        Me.lblTotalPago.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalPago.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.erpInfo.SetIconAlignment(Me.lblTotalPago, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.lblTotalPago.Location = New System.Drawing.Point(19, 179)
        Me.lblTotalPago.Name = "lblTotalPago"
        Me.lblTotalPago.Size = New System.Drawing.Size(302, 16)
        Me.lblTotalPago.TabIndex = 6
        Me.lblTotalPago.Text = "Total Pesos: $0"
        Me.lblTotalPago.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'dgvPago
        '
        Me.dgvPago.AllowUserToAddRows = False
        Me.dgvPago.AllowUserToDeleteRows = False
        Me.dgvPago.AllowUserToOrderColumns = True
        Me.dgvPago.AllowUserToResizeRows = False
        Me.dgvPago.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPago.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPago.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.dgvPago.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPago.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.formapagoDataGridView, Me.importeDataGridView, Me.ImportePesos, Me.loteDataGridView, Me.cuponDataGridView, Me.Conciliado})
        Me.dgvPago.ContextMenuStrip = Me.cmsPagos
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPago.DefaultCellStyle = DataGridViewCellStyle4
        Me.dgvPago.Location = New System.Drawing.Point(5, 18)
        Me.dgvPago.Name = "dgvPago"
        Me.dgvPago.ReadOnly = True
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPago.RowHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgvPago.RowHeadersVisible = False
        Me.dgvPago.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPago.Size = New System.Drawing.Size(317, 158)
        Me.dgvPago.TabIndex = 5
        '
        'formapagoDataGridView
        '
        Me.formapagoDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.formapagoDataGridView.DataPropertyName = "vFormaPago"
        Me.formapagoDataGridView.HeaderText = "Forma de Pago"
        Me.formapagoDataGridView.Name = "formapagoDataGridView"
        Me.formapagoDataGridView.ReadOnly = True
        Me.formapagoDataGridView.Width = 127
        '
        'importeDataGridView
        '
        Me.importeDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.importeDataGridView.DataPropertyName = "Importe"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Format = "N2"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.importeDataGridView.DefaultCellStyle = DataGridViewCellStyle6
        Me.importeDataGridView.HeaderText = "Subtotal"
        Me.importeDataGridView.Name = "importeDataGridView"
        Me.importeDataGridView.ReadOnly = True
        Me.importeDataGridView.Width = 85
        '
        'ImportePesos
        '
        Me.ImportePesos.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ImportePesos.DataPropertyName = "v_total"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.Format = "C2"
        DataGridViewCellStyle7.NullValue = Nothing
        Me.ImportePesos.DefaultCellStyle = DataGridViewCellStyle7
        Me.ImportePesos.HeaderText = "Total $"
        Me.ImportePesos.Name = "ImportePesos"
        Me.ImportePesos.ReadOnly = True
        Me.ImportePesos.Width = 74
        '
        'loteDataGridView
        '
        Me.loteDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.loteDataGridView.DataPropertyName = "lote"
        Me.loteDataGridView.HeaderText = "Lote"
        Me.loteDataGridView.Name = "loteDataGridView"
        Me.loteDataGridView.ReadOnly = True
        Me.loteDataGridView.Visible = False
        '
        'cuponDataGridView
        '
        Me.cuponDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.cuponDataGridView.DataPropertyName = "cupon"
        Me.cuponDataGridView.HeaderText = "Cupon"
        Me.cuponDataGridView.Name = "cuponDataGridView"
        Me.cuponDataGridView.ReadOnly = True
        Me.cuponDataGridView.Visible = False
        '
        'Conciliado
        '
        Me.Conciliado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Conciliado.DataPropertyName = "conciliado"
        Me.Conciliado.HeaderText = "Conciliado"
        Me.Conciliado.Name = "Conciliado"
        Me.Conciliado.ReadOnly = True
        Me.Conciliado.Visible = False
        '
        'cmsPagos
        '
        Me.cmsPagos.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsPagos.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAgregarPago, Me.btnModificarPago, Me.btnEliminarPago, Me.btnVuelto, Me.btnAnularCupon, Me.ToolStripSeparator1, Me.btnCheques})
        Me.cmsPagos.Name = "cmsLinea"
        Me.cmsPagos.Size = New System.Drawing.Size(177, 166)
        '
        'btnAgregarPago
        '
        Me.btnAgregarPago.Image = CType(resources.GetObject("btnAgregarPago.Image"), System.Drawing.Image)
        Me.btnAgregarPago.Name = "btnAgregarPago"
        Me.btnAgregarPago.Size = New System.Drawing.Size(176, 26)
        Me.btnAgregarPago.Text = "Agregar"
        '
        'btnModificarPago
        '
        Me.btnModificarPago.Image = CType(resources.GetObject("btnModificarPago.Image"), System.Drawing.Image)
        Me.btnModificarPago.Name = "btnModificarPago"
        Me.btnModificarPago.Size = New System.Drawing.Size(176, 26)
        Me.btnModificarPago.Text = "Modificar"
        '
        'btnEliminarPago
        '
        Me.btnEliminarPago.Image = CType(resources.GetObject("btnEliminarPago.Image"), System.Drawing.Image)
        Me.btnEliminarPago.Name = "btnEliminarPago"
        Me.btnEliminarPago.Size = New System.Drawing.Size(176, 26)
        Me.btnEliminarPago.Text = "Eliminar"
        '
        'btnVuelto
        '
        Me.btnVuelto.Image = CType(resources.GetObject("btnVuelto.Image"), System.Drawing.Image)
        Me.btnVuelto.Name = "btnVuelto"
        Me.btnVuelto.Size = New System.Drawing.Size(176, 26)
        Me.btnVuelto.Text = "Vuelto"
        '
        'btnAnularCupon
        '
        Me.btnAnularCupon.Image = CType(resources.GetObject("btnAnularCupon.Image"), System.Drawing.Image)
        Me.btnAnularCupon.Name = "btnAnularCupon"
        Me.btnAnularCupon.Size = New System.Drawing.Size(176, 26)
        Me.btnAnularCupon.Text = "Anular Cupón"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(173, 6)
        '
        'btnCheques
        '
        Me.btnCheques.Name = "btnCheques"
        Me.btnCheques.Size = New System.Drawing.Size(176, 26)
        Me.btnCheques.Text = "Cheques Múltiples"
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.TableLayoutPanel1)
        Me.Panel4.Location = New System.Drawing.Point(3, 461)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(644, 34)
        Me.Panel4.TabIndex = 170
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblDiferencia, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblFinanciacion, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblPromocion, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTotalFactura, 3, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(642, 32)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'lblDiferencia
        '
        Me.lblDiferencia.AutoEllipsis = True
        Me.lblDiferencia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDiferencia.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDiferencia.ForeColor = System.Drawing.Color.IndianRed
        Me.lblDiferencia.Location = New System.Drawing.Point(3, 0)
        Me.lblDiferencia.Name = "lblDiferencia"
        Me.lblDiferencia.Size = New System.Drawing.Size(154, 32)
        Me.lblDiferencia.TabIndex = 170
        Me.lblDiferencia.Text = "Diferencia: $0"
        Me.lblDiferencia.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFinanciacion
        '
        Me.lblFinanciacion.AutoEllipsis = True
        Me.lblFinanciacion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFinanciacion.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFinanciacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblFinanciacion.Location = New System.Drawing.Point(323, 0)
        Me.lblFinanciacion.Name = "lblFinanciacion"
        Me.lblFinanciacion.Size = New System.Drawing.Size(154, 32)
        Me.lblFinanciacion.TabIndex = 176
        Me.lblFinanciacion.Text = "Financiación: $0"
        Me.lblFinanciacion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPromocion
        '
        Me.lblPromocion.AutoEllipsis = True
        Me.lblPromocion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPromocion.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPromocion.ForeColor = System.Drawing.Color.SeaGreen
        Me.lblPromocion.Location = New System.Drawing.Point(163, 0)
        Me.lblPromocion.Name = "lblPromocion"
        Me.lblPromocion.Size = New System.Drawing.Size(154, 32)
        Me.lblPromocion.TabIndex = 175
        Me.lblPromocion.Text = "Promoción: $0"
        Me.lblPromocion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTotalFactura
        '
        Me.lblTotalFactura.AutoEllipsis = True
        Me.lblTotalFactura.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTotalFactura.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalFactura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTotalFactura.Location = New System.Drawing.Point(483, 0)
        Me.lblTotalFactura.Name = "lblTotalFactura"
        Me.lblTotalFactura.Size = New System.Drawing.Size(156, 32)
        Me.lblTotalFactura.TabIndex = 168
        Me.lblTotalFactura.Text = "Total: $0"
        Me.lblTotalFactura.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'erpError
        '
        Me.erpError.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.AlwaysBlink
        Me.erpError.ContainerControl = Me
        '
        'lblTitulo
        '
        Me.lblTitulo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitulo.AutoEllipsis = True
        Me.lblTitulo.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblTitulo.Location = New System.Drawing.Point(95, 2)
        Me.lblTitulo.Margin = New System.Windows.Forms.Padding(0)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(484, 29)
        Me.lblTitulo.TabIndex = 168
        Me.lblTitulo.Text = "Factura"
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnModificarCliente
        '
        Me.btnModificarCliente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnModificarCliente.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnModificarCliente.ForeColor = System.Drawing.Color.Black
        Me.btnModificarCliente.Image = CType(resources.GetObject("btnModificarCliente.Image"), System.Drawing.Image)
        Me.btnModificarCliente.Location = New System.Drawing.Point(507, 2)
        Me.btnModificarCliente.Name = "btnModificarCliente"
        Me.btnModificarCliente.Size = New System.Drawing.Size(26, 32)
        Me.btnModificarCliente.TabIndex = 197
        Me.btnModificarCliente.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ToolTip1.SetToolTip(Me.btnModificarCliente, "Modificar Cliente")
        Me.btnModificarCliente.UseVisualStyleBackColor = True
        '
        'chkOrdenEntrega
        '
        Me.chkOrdenEntrega.AutoSize = True
        Me.chkOrdenEntrega.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkOrdenEntrega.ForeColor = System.Drawing.Color.Transparent
        Me.chkOrdenEntrega.Location = New System.Drawing.Point(135, 4)
        Me.chkOrdenEntrega.Name = "chkOrdenEntrega"
        Me.chkOrdenEntrega.Size = New System.Drawing.Size(77, 30)
        Me.chkOrdenEntrega.TabIndex = 196
        Me.chkOrdenEntrega.Text = "Retiro" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Posterior"
        Me.chkOrdenEntrega.UseVisualStyleBackColor = True
        Me.chkOrdenEntrega.Visible = False
        '
        'ToolTipValidar
        '
        Me.ToolTipValidar.AutomaticDelay = 1
        Me.ToolTipValidar.AutoPopDelay = 50000
        Me.ToolTipValidar.ForeColor = System.Drawing.Color.Red
        Me.ToolTipValidar.InitialDelay = 1
        Me.ToolTipValidar.IsBalloon = True
        Me.ToolTipValidar.OwnerDraw = True
        Me.ToolTipValidar.ReshowDelay = 1
        Me.ToolTipValidar.ToolTipTitle = "Confirmar"
        '
        'tmrAbrir
        '
        Me.tmrAbrir.Interval = 500
        '
        'erpInfo
        '
        Me.erpInfo.ContainerControl = Me
        '
        'Cantidad
        '
        Me.Cantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Cantidad.DataPropertyName = "cant"
        Me.Cantidad.HeaderText = "#"
        Me.Cantidad.Name = "Cantidad"
        Me.Cantidad.Width = 42
        '
        'colFacturaLinea
        '
        Me.colFacturaLinea.DataPropertyName = "FacturaLinea"
        Me.colFacturaLinea.HeaderText = "factura_linea"
        Me.colFacturaLinea.Name = "colFacturaLinea"
        Me.colFacturaLinea.Visible = False
        '
        'codBarra
        '
        Me.codBarra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.codBarra.DataPropertyName = "cod_bar"
        Me.codBarra.HeaderText = "Código"
        Me.codBarra.Name = "codBarra"
        Me.codBarra.Width = 76
        '
        'descripcion
        '
        Me.descripcion.DataPropertyName = "descrip"
        Me.descripcion.HeaderText = "Descripción"
        Me.descripcion.Name = "descripcion"
        Me.descripcion.Width = 200
        '
        'depositocolumn
        '
        Me.depositocolumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.depositocolumn.DataPropertyName = "vDepositoLinea"
        Me.depositocolumn.HeaderText = "Depósito"
        Me.depositocolumn.Name = "depositocolumn"
        Me.depositocolumn.Width = 88
        '
        'Precio
        '
        Me.Precio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Precio.DataPropertyName = "precio"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle8.Format = "N2"
        DataGridViewCellStyle8.NullValue = Nothing
        Me.Precio.DefaultCellStyle = DataGridViewCellStyle8
        Me.Precio.HeaderText = "P.U. c/IVA"
        Me.Precio.Name = "Precio"
        Me.Precio.Width = 91
        '
        'bonificacion
        '
        Me.bonificacion.DataPropertyName = "vBonificacionUnitaria"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle9.Format = "N2"
        DataGridViewCellStyle9.NullValue = Nothing
        Me.bonificacion.DefaultCellStyle = DataGridViewCellStyle9
        Me.bonificacion.HeaderText = "Desc/Rec"
        Me.bonificacion.Name = "bonificacion"
        Me.bonificacion.Width = 80
        '
        'colInteres
        '
        Me.colInteres.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colInteres.DataPropertyName = "interes"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle10.Format = "N2"
        DataGridViewCellStyle10.NullValue = Nothing
        Me.colInteres.DefaultCellStyle = DataGridViewCellStyle10
        Me.colInteres.HeaderText = "Interés"
        Me.colInteres.Name = "colInteres"
        Me.colInteres.Width = 78
        '
        'IVA
        '
        Me.IVA.DataPropertyName = "iva"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle11.Format = "N2"
        Me.IVA.DefaultCellStyle = DataGridViewCellStyle11
        Me.IVA.HeaderText = "I.V.A."
        Me.IVA.Name = "IVA"
        Me.IVA.Width = 70
        '
        'SubTotal
        '
        Me.SubTotal.DataPropertyName = "v_Subtotal"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle12.Format = "N2"
        Me.SubTotal.DefaultCellStyle = DataGridViewCellStyle12
        Me.SubTotal.HeaderText = "Sub Total"
        Me.SubTotal.Name = "SubTotal"
        Me.SubTotal.Width = 80
        '
        'producto_id
        '
        Me.producto_id.DataPropertyName = "producto_id"
        Me.producto_id.HeaderText = "producto_id"
        Me.producto_id.Name = "producto_id"
        Me.producto_id.Visible = False
        '
        'trabajo_orden_id
        '
        Me.trabajo_orden_id.DataPropertyName = "trabajo_orden_id"
        Me.trabajo_orden_id.HeaderText = "trabajo_orden_id"
        Me.trabajo_orden_id.Name = "trabajo_orden_id"
        Me.trabajo_orden_id.Visible = False
        '
        'promocion_linea_id
        '
        Me.promocion_linea_id.DataPropertyName = "promocion_linea_id"
        Me.promocion_linea_id.HeaderText = "promocion_linea_id"
        Me.promocion_linea_id.Name = "promocion_linea_id"
        Me.promocion_linea_id.Visible = False
        '
        'colLstLineas
        '
        Me.colLstLineas.DataPropertyName = "lstLineas"
        Me.colLstLineas.HeaderText = "Lineas"
        Me.colLstLineas.Name = "colLstLineas"
        Me.colLstLineas.Visible = False
        '
        'FrmFacturaCliente
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(650, 548)
        Me.Controls.Add(Me.btnModificarCliente)
        Me.Controls.Add(Me.chkOrdenEntrega)
        Me.Controls.Add(Me.lblTitulo)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.PrincipalPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(626, 557)
        Me.Name = "FrmFacturaCliente"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Factura de Cliente:"
        Me.gbxProdPed.ResumeLayout(False)
        Me.gbxProdPed.PerformLayout()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLinea.ResumeLayout(False)
        Me.gbxDatosFactura.ResumeLayout(False)
        Me.gbxDatosFactura.PerformLayout()
        Me.pnlFiscal.ResumeLayout(False)
        Me.pnlFiscal.PerformLayout()
        CType(Me.pbxAutorizarVendedor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsObservaciones.ResumeLayout(False)
        Me.gbxLineas.ResumeLayout(False)
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.PrincipalPanel.ResumeLayout(False)
        Me.spcLineas.Panel1.ResumeLayout(False)
        Me.spcLineas.Panel2.ResumeLayout(False)
        CType(Me.spcLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcLineas.ResumeLayout(False)
        Me.gbxPagos.ResumeLayout(False)
        CType(Me.dgvPago, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPagos.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
