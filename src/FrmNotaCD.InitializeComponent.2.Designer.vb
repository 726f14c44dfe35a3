Partial Class FrmNotaCD
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim lblFecha As System.Windows.Forms.Label
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmNotaCD))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgvPago = New System.Windows.Forms.DataGridView()
        Me.formapagoDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImportePesos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.importeDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.loteDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cuponDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Conciliado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsPagos = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnAgregarPago = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarPago = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminarPago = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnVuelto = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbxVendedor = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PrincipalPanel = New System.Windows.Forms.Panel()
        Me.tsCheques = New System.Windows.Forms.ToolStrip()
        Me.btnDevolverCheque = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnRechazarCheque = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCambiarCheque = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnServicioFactura = New System.Windows.Forms.Button()
        Me.dgvFacturaLineas = New System.Windows.Forms.DataGridView()
        Me.colServicio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGasto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCant = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInteres = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuntuario = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSubTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsLinea = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificarConcepto = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarImporte = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarDescripcion = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnEliminarLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxPagos = New System.Windows.Forms.GroupBox()
        Me.spcFiscalPagos = New System.Windows.Forms.SplitContainer()
        Me.cbxFiscal = New System.Windows.Forms.ComboBox()
        Me.lblFiscal = New System.Windows.Forms.Label()
        Me.cbxLoteFiscal = New System.Windows.Forms.ComboBox()
        Me.lblNroLoteFiscal = New System.Windows.Forms.Label()
        Me.btnNuevoLoteFiscal = New System.Windows.Forms.Button()
        Me.lblLoteFiscal = New System.Windows.Forms.Label()
        Me.lblTotalPago = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lblFinanciacion = New System.Windows.Forms.Label()
        Me.lblDiferencia = New System.Windows.Forms.Label()
        Me.lblTotalFactura = New System.Windows.Forms.Label()
        Me.gbxDatosFactura = New System.Windows.Forms.GroupBox()
        Me.pbxAutorizarNroFactura = New System.Windows.Forms.PictureBox()
        Me.lblConsumidorFinal = New System.Windows.Forms.Label()
        Me.chkConsumidorFinal = New System.Windows.Forms.CheckBox()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtObservacion = New System.Windows.Forms.TextBox()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbxTipo = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtNroFact = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnSalir = New System.Windows.Forms.ToolStripButton()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.tmrBuscar = New System.Windows.Forms.Timer(Me.components)
        Me.erpInfo = New System.Windows.Forms.ErrorProvider(Me.components)
        lblFecha = New System.Windows.Forms.Label()
        CType(Me.dgvPago, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPagos.SuspendLayout()
        Me.PrincipalPanel.SuspendLayout()
        Me.tsCheques.SuspendLayout()
        CType(Me.dgvFacturaLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLinea.SuspendLayout()
        Me.gbxPagos.SuspendLayout()
        CType(Me.spcFiscalPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcFiscalPagos.Panel1.SuspendLayout()
        Me.spcFiscalPagos.Panel2.SuspendLayout()
        Me.spcFiscalPagos.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.gbxDatosFactura.SuspendLayout()
        CType(Me.pbxAutorizarNroFactura, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        CType(Me.erpInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblFecha
        '
        lblFecha.AutoSize = True
        lblFecha.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblFecha.ForeColor = System.Drawing.Color.White
        lblFecha.Location = New System.Drawing.Point(138, 20)
        lblFecha.Name = "lblFecha"
        lblFecha.Size = New System.Drawing.Size(45, 13)
        lblFecha.TabIndex = 165
        lblFecha.Text = "Fecha:"
        '
        'dgvPago
        '
        Me.dgvPago.AllowUserToAddRows = False
        Me.dgvPago.AllowUserToDeleteRows = False
        Me.dgvPago.AllowUserToOrderColumns = True
        Me.dgvPago.AllowUserToResizeRows = False
        Me.dgvPago.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPago.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPago.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.dgvPago.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPago.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.formapagoDataGridView, Me.ImportePesos, Me.importeDataGridView, Me.loteDataGridView, Me.cuponDataGridView, Me.Conciliado})
        Me.dgvPago.ContextMenuStrip = Me.cmsPagos
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPago.DefaultCellStyle = DataGridViewCellStyle6
        Me.dgvPago.Location = New System.Drawing.Point(1, 3)
        Me.dgvPago.Name = "dgvPago"
        Me.dgvPago.ReadOnly = True
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPago.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.dgvPago.RowHeadersVisible = False
        Me.dgvPago.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPago.Size = New System.Drawing.Size(453, 88)
        Me.dgvPago.TabIndex = 0
        '
        'formapagoDataGridView
        '
        Me.formapagoDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.formapagoDataGridView.DataPropertyName = "NombreFormaPago"
        Me.formapagoDataGridView.HeaderText = "Forma"
        Me.formapagoDataGridView.Name = "formapagoDataGridView"
        Me.formapagoDataGridView.ReadOnly = True
        Me.formapagoDataGridView.Width = 68
        '
        'ImportePesos
        '
        Me.ImportePesos.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ImportePesos.DataPropertyName = "ImportePesos"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle1.Format = "C2"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.ImportePesos.DefaultCellStyle = DataGridViewCellStyle1
        Me.ImportePesos.HeaderText = "Importe $"
        Me.ImportePesos.Name = "ImportePesos"
        Me.ImportePesos.ReadOnly = True
        Me.ImportePesos.Width = 89
        '
        'importeDataGridView
        '
        Me.importeDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.importeDataGridView.DataPropertyName = "Importe"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.Format = "N2"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.importeDataGridView.DefaultCellStyle = DataGridViewCellStyle2
        Me.importeDataGridView.HeaderText = "Importe"
        Me.importeDataGridView.Name = "importeDataGridView"
        Me.importeDataGridView.ReadOnly = True
        Me.importeDataGridView.Width = 78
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
        Me.cmsPagos.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAgregarPago, Me.btnModificarPago, Me.btnEliminarPago, Me.btnVuelto})
        Me.cmsPagos.Name = "cmsLinea"
        Me.cmsPagos.Size = New System.Drawing.Size(126, 92)
        '
        'btnAgregarPago
        '
        Me.btnAgregarPago.Name = "btnAgregarPago"
        Me.btnAgregarPago.Size = New System.Drawing.Size(125, 22)
        Me.btnAgregarPago.Text = "Agregar"
        '
        'btnModificarPago
        '
        Me.btnModificarPago.Image = CType(resources.GetObject("btnModificarPago.Image"), System.Drawing.Image)
        Me.btnModificarPago.Name = "btnModificarPago"
        Me.btnModificarPago.Size = New System.Drawing.Size(125, 22)
        Me.btnModificarPago.Text = "Modificar"
        '
        'btnEliminarPago
        '
        Me.btnEliminarPago.Name = "btnEliminarPago"
        Me.btnEliminarPago.Size = New System.Drawing.Size(125, 22)
        Me.btnEliminarPago.Text = "Eliminar"
        '
        'btnVuelto
        '
        Me.btnVuelto.Name = "btnVuelto"
        Me.btnVuelto.Size = New System.Drawing.Size(125, 22)
        Me.btnVuelto.Text = "Vuelto"
        '
        'cbxVendedor
        '
        Me.cbxVendedor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxVendedor.DropDownWidth = 280
        Me.cbxVendedor.FormattingEnabled = True
        Me.cbxVendedor.Location = New System.Drawing.Point(77, 71)
        Me.cbxVendedor.Name = "cbxVendedor"
        Me.cbxVendedor.Size = New System.Drawing.Size(216, 21)
        Me.cbxVendedor.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(8, 74)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 13)
        Me.Label4.TabIndex = 173
        Me.Label4.Text = "Vendedor:"
        '
        'PrincipalPanel
        '
        Me.PrincipalPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrincipalPanel.Controls.Add(Me.tsCheques)
        Me.PrincipalPanel.Controls.Add(Me.btnServicioFactura)
        Me.PrincipalPanel.Controls.Add(Me.dgvFacturaLineas)
        Me.PrincipalPanel.Controls.Add(Me.gbxPagos)
        Me.PrincipalPanel.Controls.Add(Me.Panel4)
        Me.PrincipalPanel.Controls.Add(Me.gbxDatosFactura)
        Me.PrincipalPanel.Enabled = False
        Me.PrincipalPanel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrincipalPanel.Location = New System.Drawing.Point(0, 40)
        Me.PrincipalPanel.Name = "PrincipalPanel"
        Me.PrincipalPanel.Size = New System.Drawing.Size(784, 518)
        Me.PrincipalPanel.TabIndex = 170
        '
        'tsCheques
        '
        Me.tsCheques.Dock = System.Windows.Forms.DockStyle.None
        Me.tsCheques.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsCheques.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnDevolverCheque})
        Me.tsCheques.Location = New System.Drawing.Point(211, 171)
        Me.tsCheques.Name = "tsCheques"
        Me.tsCheques.Size = New System.Drawing.Size(129, 25)
        Me.tsCheques.TabIndex = 173
        Me.tsCheques.Text = "ToolStrip1"
        '
        'btnDevolverCheque
        '
        Me.btnDevolverCheque.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRechazarCheque, Me.btnCambiarCheque})
        Me.btnDevolverCheque.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnDevolverCheque.Image = CType(resources.GetObject("btnDevolverCheque.Image"), System.Drawing.Image)
        Me.btnDevolverCheque.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDevolverCheque.Name = "btnDevolverCheque"
        Me.btnDevolverCheque.Size = New System.Drawing.Size(126, 22)
        Me.btnDevolverCheque.Text = "Devolver Cheque"
        '
        'btnRechazarCheque
        '
        Me.btnRechazarCheque.Name = "btnRechazarCheque"
        Me.btnRechazarCheque.Size = New System.Drawing.Size(139, 22)
        Me.btnRechazarCheque.Tag = "RECHAZO CHEQUE"
        Me.btnRechazarCheque.Text = "Por Rechazo"
        '
        'btnCambiarCheque
        '
        Me.btnCambiarCheque.Name = "btnCambiarCheque"
        Me.btnCambiarCheque.Size = New System.Drawing.Size(139, 22)
        Me.btnCambiarCheque.Tag = "CAMBIO CHEQUE"
        Me.btnCambiarCheque.Text = "Por Cambio"
        '
        'btnServicioFactura
        '
        Me.btnServicioFactura.Image = CType(resources.GetObject("btnServicioFactura.Image"), System.Drawing.Image)
        Me.btnServicioFactura.Location = New System.Drawing.Point(9, 171)
        Me.btnServicioFactura.Name = "btnServicioFactura"
        Me.btnServicioFactura.Size = New System.Drawing.Size(199, 27)
        Me.btnServicioFactura.TabIndex = 171
        Me.btnServicioFactura.Text = "Concepto para la Factura"
        Me.btnServicioFactura.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnServicioFactura.UseVisualStyleBackColor = True
        '
        'dgvFacturaLineas
        '
        Me.dgvFacturaLineas.AllowUserToAddRows = False
        Me.dgvFacturaLineas.AllowUserToDeleteRows = False
        Me.dgvFacturaLineas.AllowUserToResizeRows = False
        Me.dgvFacturaLineas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvFacturaLineas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvFacturaLineas.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.dgvFacturaLineas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvFacturaLineas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFacturaLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colServicio, Me.colGasto, Me.colCant, Me.colLinDescripcion, Me.colLinImporte, Me.colInteres, Me.colIva, Me.colSuntuario, Me.colSubTotal})
        Me.dgvFacturaLineas.ContextMenuStrip = Me.cmsLinea
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvFacturaLineas.DefaultCellStyle = DataGridViewCellStyle8
        Me.dgvFacturaLineas.Location = New System.Drawing.Point(9, 204)
        Me.dgvFacturaLineas.Name = "dgvFacturaLineas"
        Me.dgvFacturaLineas.ReadOnly = True
        Me.dgvFacturaLineas.RowHeadersVisible = False
        Me.dgvFacturaLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvFacturaLineas.Size = New System.Drawing.Size(765, 268)
        Me.dgvFacturaLineas.TabIndex = 0
        '
        'colServicio
        '
        Me.colServicio.DataPropertyName = "vServicio"
        Me.colServicio.HeaderText = "Concepto"
        Me.colServicio.Name = "colServicio"
        Me.colServicio.ReadOnly = True
        Me.colServicio.Visible = False
        Me.colServicio.Width = 67
        '
        'colGasto
        '
        Me.colGasto.DataPropertyName = "vGastoTipo"
        Me.colGasto.HeaderText = "Gasto"
        Me.colGasto.Name = "colGasto"
        Me.colGasto.ReadOnly = True
        Me.colGasto.Visible = False
        Me.colGasto.Width = 46
        '
        'colCant
        '
        Me.colCant.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCant.DataPropertyName = "cant"
        Me.colCant.HeaderText = "#"
        Me.colCant.Name = "colCant"
        Me.colCant.ReadOnly = True
        Me.colCant.Width = 41
        '
        'colLinDescripcion
        '
        Me.colLinDescripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colLinDescripcion.DataPropertyName = "vDescripcionCompleta"
        Me.colLinDescripcion.HeaderText = "Descripción"
        Me.colLinDescripcion.Name = "colLinDescripcion"
        Me.colLinDescripcion.ReadOnly = True
        Me.colLinDescripcion.Width = 98
        '
        'colLinImporte
        '
        Me.colLinImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colLinImporte.DataPropertyName = "precio"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle3.Format = "N2"
        Me.colLinImporte.DefaultCellStyle = DataGridViewCellStyle3
        Me.colLinImporte.HeaderText = "Importe"
        Me.colLinImporte.Name = "colLinImporte"
        Me.colLinImporte.ReadOnly = True
        Me.colLinImporte.Width = 78
        '
        'colInteres
        '
        Me.colInteres.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colInteres.DataPropertyName = "interes"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.Format = "N2"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.colInteres.DefaultCellStyle = DataGridViewCellStyle4
        Me.colInteres.HeaderText = "Interés"
        Me.colInteres.Name = "colInteres"
        Me.colInteres.ReadOnly = True
        Me.colInteres.Width = 73
        '
        'colIva
        '
        Me.colIva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colIva.DataPropertyName = "iva"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle5.Format = "N2"
        Me.colIva.DefaultCellStyle = DataGridViewCellStyle5
        Me.colIva.HeaderText = "Iva"
        Me.colIva.Name = "colIva"
        Me.colIva.ReadOnly = True
        Me.colIva.Width = 51
        '
        'colSuntuario
        '
        Me.colSuntuario.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colSuntuario.DataPropertyName = "suntuario"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle9.Format = "N2"
        DataGridViewCellStyle9.NullValue = Nothing
        Me.colSuntuario.DefaultCellStyle = DataGridViewCellStyle9
        Me.colSuntuario.HeaderText = "Sunt"
        Me.colSuntuario.Name = "colSuntuario"
        Me.colSuntuario.ReadOnly = True
        Me.colSuntuario.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSuntuario.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colSuntuario.Width = 39
        '
        'colSubTotal
        '
        Me.colSubTotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colSubTotal.DataPropertyName = "v_Subtotal"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle10.Format = "C2"
        DataGridViewCellStyle10.NullValue = Nothing
        Me.colSubTotal.DefaultCellStyle = DataGridViewCellStyle10
        Me.colSubTotal.HeaderText = "Sub Total"
        Me.colSubTotal.Name = "colSubTotal"
        Me.colSubTotal.ReadOnly = True
        Me.colSubTotal.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSubTotal.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colSubTotal.Width = 66
        '
        'cmsLinea
        '
        Me.cmsLinea.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificarConcepto, Me.btnModificarImporte, Me.btnModificarDescripcion, Me.ToolStripSeparator1, Me.btnEliminarLinea})
        Me.cmsLinea.Name = "cmsLinea"
        Me.cmsLinea.Size = New System.Drawing.Size(191, 98)
        '
        'btnModificarConcepto
        '
        Me.btnModificarConcepto.Image = CType(resources.GetObject("btnModificarConcepto.Image"), System.Drawing.Image)
        Me.btnModificarConcepto.Name = "btnModificarConcepto"
        Me.btnModificarConcepto.Size = New System.Drawing.Size(190, 22)
        Me.btnModificarConcepto.Text = "Indicar Concepto"
        '
        'btnModificarImporte
        '
        Me.btnModificarImporte.Image = CType(resources.GetObject("btnModificarImporte.Image"), System.Drawing.Image)
        Me.btnModificarImporte.Name = "btnModificarImporte"
        Me.btnModificarImporte.Size = New System.Drawing.Size(190, 22)
        Me.btnModificarImporte.Text = "Modificar Importe"
        '
        'btnModificarDescripcion
        '
        Me.btnModificarDescripcion.Image = CType(resources.GetObject("btnModificarDescripcion.Image"), System.Drawing.Image)
        Me.btnModificarDescripcion.Name = "btnModificarDescripcion"
        Me.btnModificarDescripcion.Size = New System.Drawing.Size(190, 22)
        Me.btnModificarDescripcion.Text = "Modificar Descripción"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(187, 6)
        '
        'btnEliminarLinea
        '
        Me.btnEliminarLinea.Image = CType(resources.GetObject("btnEliminarLinea.Image"), System.Drawing.Image)
        Me.btnEliminarLinea.Name = "btnEliminarLinea"
        Me.btnEliminarLinea.Size = New System.Drawing.Size(190, 22)
        Me.btnEliminarLinea.Text = "Eliminar"
        '
        'gbxPagos
        '
        Me.gbxPagos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxPagos.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxPagos.Controls.Add(Me.spcFiscalPagos)
        Me.gbxPagos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxPagos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxPagos.Location = New System.Drawing.Point(321, 2)
        Me.gbxPagos.Name = "gbxPagos"
        Me.gbxPagos.Size = New System.Drawing.Size(460, 162)
        Me.gbxPagos.TabIndex = 1
        Me.gbxPagos.TabStop = False
        Me.gbxPagos.Text = "Forma de Pago"
        '
        'spcFiscalPagos
        '
        Me.spcFiscalPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcFiscalPagos.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcFiscalPagos.IsSplitterFixed = True
        Me.spcFiscalPagos.Location = New System.Drawing.Point(3, 17)
        Me.spcFiscalPagos.Name = "spcFiscalPagos"
        Me.spcFiscalPagos.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcFiscalPagos.Panel1
        '
        Me.spcFiscalPagos.Panel1.Controls.Add(Me.cbxFiscal)
        Me.spcFiscalPagos.Panel1.Controls.Add(Me.lblFiscal)
        Me.spcFiscalPagos.Panel1.Controls.Add(Me.cbxLoteFiscal)
        Me.spcFiscalPagos.Panel1.Controls.Add(Me.lblNroLoteFiscal)
        Me.spcFiscalPagos.Panel1.Controls.Add(Me.btnNuevoLoteFiscal)
        Me.spcFiscalPagos.Panel1.Controls.Add(Me.lblLoteFiscal)
        '
        'spcFiscalPagos.Panel2
        '
        Me.spcFiscalPagos.Panel2.Controls.Add(Me.dgvPago)
        Me.spcFiscalPagos.Panel2.Controls.Add(Me.lblTotalPago)
        Me.spcFiscalPagos.Size = New System.Drawing.Size(454, 142)
        Me.spcFiscalPagos.SplitterDistance = 26
        Me.spcFiscalPagos.TabIndex = 13
        '
        'cbxFiscal
        '
        Me.cbxFiscal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFiscal.FormattingEnabled = True
        Me.cbxFiscal.Location = New System.Drawing.Point(52, 3)
        Me.cbxFiscal.Name = "cbxFiscal"
        Me.cbxFiscal.Size = New System.Drawing.Size(181, 21)
        Me.cbxFiscal.TabIndex = 5
        '
        'lblFiscal
        '
        Me.lblFiscal.AutoSize = True
        Me.lblFiscal.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFiscal.ForeColor = System.Drawing.Color.White
        Me.lblFiscal.Location = New System.Drawing.Point(6, 7)
        Me.lblFiscal.Name = "lblFiscal"
        Me.lblFiscal.Size = New System.Drawing.Size(43, 13)
        Me.lblFiscal.TabIndex = 7
        Me.lblFiscal.Text = "Fiscal:"
        '
        'cbxLoteFiscal
        '
        Me.cbxLoteFiscal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLoteFiscal.FormattingEnabled = True
        Me.cbxLoteFiscal.Location = New System.Drawing.Point(324, 4)
        Me.cbxLoteFiscal.Name = "cbxLoteFiscal"
        Me.cbxLoteFiscal.Size = New System.Drawing.Size(84, 21)
        Me.cbxLoteFiscal.TabIndex = 9
        Me.cbxLoteFiscal.Visible = False
        '
        'lblNroLoteFiscal
        '
        Me.lblNroLoteFiscal.AutoSize = True
        Me.lblNroLoteFiscal.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNroLoteFiscal.Location = New System.Drawing.Point(321, 5)
        Me.lblNroLoteFiscal.Name = "lblNroLoteFiscal"
        Me.lblNroLoteFiscal.Size = New System.Drawing.Size(25, 14)
        Me.lblNroLoteFiscal.TabIndex = 8
        Me.lblNroLoteFiscal.Text = "29"
        '
        'btnNuevoLoteFiscal
        '
        Me.btnNuevoLoteFiscal.Location = New System.Drawing.Point(414, 0)
        Me.btnNuevoLoteFiscal.Name = "btnNuevoLoteFiscal"
        Me.btnNuevoLoteFiscal.Size = New System.Drawing.Size(28, 27)
        Me.btnNuevoLoteFiscal.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.btnNuevoLoteFiscal, "Nuevo Lote Fiscal")
        Me.btnNuevoLoteFiscal.UseVisualStyleBackColor = True
        '
        'lblLoteFiscal
        '
        Me.lblLoteFiscal.AutoSize = True
        Me.lblLoteFiscal.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoteFiscal.ForeColor = System.Drawing.Color.White
        Me.lblLoteFiscal.Location = New System.Drawing.Point(282, 7)
        Me.lblLoteFiscal.Name = "lblLoteFiscal"
        Me.lblLoteFiscal.Size = New System.Drawing.Size(36, 13)
        Me.lblLoteFiscal.TabIndex = 6
        Me.lblLoteFiscal.Text = "Lote:"
        '
        'lblTotalPago
        '
        Me.lblTotalPago.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotalPago.AutoEllipsis = True
        Me.erpInfo.SetError(Me.lblTotalPago, "Agregue o modifique las formas de pago que necesite. Se agrega automáticamente C" &
        "rédito a Favor por la diferencia")
        Me.lblTotalPago.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalPago.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.erpInfo.SetIconAlignment(Me.lblTotalPago, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.lblTotalPago.Location = New System.Drawing.Point(15, 94)
        Me.lblTotalPago.Name = "lblTotalPago"
        Me.lblTotalPago.Size = New System.Drawing.Size(436, 16)
        Me.lblTotalPago.TabIndex = 11
        Me.lblTotalPago.Text = "Total Pesos: $0"
        Me.lblTotalPago.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.lblFinanciacion)
        Me.Panel4.Controls.Add(Me.lblDiferencia)
        Me.Panel4.Controls.Add(Me.lblTotalFactura)
        Me.Panel4.Location = New System.Drawing.Point(9, 478)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(765, 34)
        Me.Panel4.TabIndex = 170
        '
        'lblFinanciacion
        '
        Me.lblFinanciacion.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lblFinanciacion.AutoSize = True
        Me.lblFinanciacion.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFinanciacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblFinanciacion.Location = New System.Drawing.Point(327, 9)
        Me.lblFinanciacion.Name = "lblFinanciacion"
        Me.lblFinanciacion.Size = New System.Drawing.Size(108, 14)
        Me.lblFinanciacion.TabIndex = 177
        Me.lblFinanciacion.Text = "Financiación: $0"
        '
        'lblDiferencia
        '
        Me.lblDiferencia.AutoSize = True
        Me.lblDiferencia.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDiferencia.ForeColor = System.Drawing.Color.IndianRed
        Me.lblDiferencia.Location = New System.Drawing.Point(7, 10)
        Me.lblDiferencia.Name = "lblDiferencia"
        Me.lblDiferencia.Size = New System.Drawing.Size(102, 14)
        Me.lblDiferencia.TabIndex = 170
        Me.lblDiferencia.Text = "Diferencia: $0"
        '
        'lblTotalFactura
        '
        Me.lblTotalFactura.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotalFactura.BackColor = System.Drawing.Color.Transparent
        Me.lblTotalFactura.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalFactura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTotalFactura.Location = New System.Drawing.Point(596, 10)
        Me.lblTotalFactura.Name = "lblTotalFactura"
        Me.lblTotalFactura.Size = New System.Drawing.Size(160, 14)
        Me.lblTotalFactura.TabIndex = 168
        Me.lblTotalFactura.Text = "Total: $0"
        Me.lblTotalFactura.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'gbxDatosFactura
        '
        Me.gbxDatosFactura.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxDatosFactura.Controls.Add(Me.pbxAutorizarNroFactura)
        Me.gbxDatosFactura.Controls.Add(Me.lblConsumidorFinal)
        Me.gbxDatosFactura.Controls.Add(Me.chkConsumidorFinal)
        Me.gbxDatosFactura.Controls.Add(Me.cbxPtoVta)
        Me.gbxDatosFactura.Controls.Add(Me.cbxVendedor)
        Me.gbxDatosFactura.Controls.Add(Me.Label4)
        Me.gbxDatosFactura.Controls.Add(Me.Label6)
        Me.gbxDatosFactura.Controls.Add(lblFecha)
        Me.gbxDatosFactura.Controls.Add(Me.txtObservacion)
        Me.gbxDatosFactura.Controls.Add(Me.dtpFecha)
        Me.gbxDatosFactura.Controls.Add(Me.Label7)
        Me.gbxDatosFactura.Controls.Add(Me.cbxTipo)
        Me.gbxDatosFactura.Controls.Add(Me.Label5)
        Me.gbxDatosFactura.Controls.Add(Me.txtNroFact)
        Me.gbxDatosFactura.Controls.Add(Me.Label1)
        Me.gbxDatosFactura.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxDatosFactura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxDatosFactura.Location = New System.Drawing.Point(9, 2)
        Me.gbxDatosFactura.Name = "gbxDatosFactura"
        Me.gbxDatosFactura.Size = New System.Drawing.Size(306, 162)
        Me.gbxDatosFactura.TabIndex = 0
        Me.gbxDatosFactura.TabStop = False
        Me.gbxDatosFactura.Text = "Datos Factura"
        '
        'pbxAutorizarNroFactura
        '
        Me.pbxAutorizarNroFactura.Image = CType(resources.GetObject("pbxAutorizarNroFactura.Image"), System.Drawing.Image)
        Me.pbxAutorizarNroFactura.Location = New System.Drawing.Point(272, 44)
        Me.pbxAutorizarNroFactura.Name = "pbxAutorizarNroFactura"
        Me.pbxAutorizarNroFactura.Size = New System.Drawing.Size(21, 21)
        Me.pbxAutorizarNroFactura.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbxAutorizarNroFactura.TabIndex = 195
        Me.pbxAutorizarNroFactura.TabStop = False
        Me.pbxAutorizarNroFactura.Tag = "False"
        '
        'lblConsumidorFinal
        '
        Me.lblConsumidorFinal.AutoSize = True
        Me.lblConsumidorFinal.Location = New System.Drawing.Point(187, 99)
        Me.lblConsumidorFinal.Name = "lblConsumidorFinal"
        Me.lblConsumidorFinal.Size = New System.Drawing.Size(106, 13)
        Me.lblConsumidorFinal.TabIndex = 194
        Me.lblConsumidorFinal.Text = "Consumidor Final"
        '
        'chkConsumidorFinal
        '
        Me.chkConsumidorFinal.AutoSize = True
        Me.chkConsumidorFinal.Checked = True
        Me.chkConsumidorFinal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkConsumidorFinal.Location = New System.Drawing.Point(166, 99)
        Me.chkConsumidorFinal.Name = "chkConsumidorFinal"
        Me.chkConsumidorFinal.Size = New System.Drawing.Size(15, 14)
        Me.chkConsumidorFinal.TabIndex = 5
        Me.chkConsumidorFinal.UseVisualStyleBackColor = True
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.DropDownWidth = 220
        Me.cbxPtoVta.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(50, 44)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(67, 21)
        Me.cbxPtoVta.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(6, 99)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(78, 13)
        Me.Label6.TabIndex = 167
        Me.Label6.Text = "Observación"
        '
        'txtObservacion
        '
        Me.txtObservacion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObservacion.Location = New System.Drawing.Point(11, 115)
        Me.txtObservacion.Multiline = True
        Me.txtObservacion.Name = "txtObservacion"
        Me.txtObservacion.Size = New System.Drawing.Size(282, 41)
        Me.txtObservacion.TabIndex = 6
        '
        'dtpFecha
        '
        Me.dtpFecha.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(189, 14)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(104, 21)
        Me.dtpFecha.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(8, 20)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(36, 13)
        Me.Label7.TabIndex = 164
        Me.Label7.Text = "Tipo:"
        '
        'cbxTipo
        '
        Me.cbxTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxTipo.FormattingEnabled = True
        Me.cbxTipo.Location = New System.Drawing.Point(49, 17)
        Me.cbxTipo.Name = "cbxTipo"
        Me.cbxTipo.Size = New System.Drawing.Size(68, 21)
        Me.cbxTipo.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(123, 47)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "-"
        '
        'txtNroFact
        '
        Me.txtNroFact.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNroFact.Location = New System.Drawing.Point(141, 44)
        Me.txtNroFact.MaxLength = 8
        Me.txtNroFact.Name = "txtNroFact"
        Me.txtNroFact.Size = New System.Drawing.Size(125, 21)
        Me.txtNroFact.TabIndex = 3
        Me.txtNroFact.Text = "00000000"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(8, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Nro:"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Verdana", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripLabel1.Margin = New System.Windows.Forms.Padding(120, 1, 0, 2)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(0, 34)
        '
        'erpError
        '
        Me.erpError.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.AlwaysBlink
        Me.erpError.ContainerControl = Me
        '
        'btnSalir
        '
        Me.btnSalir.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnSalir.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.ForeColor = System.Drawing.Color.White
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(53, 34)
        Me.btnSalir.Text = "Volver"
        Me.btnSalir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'btnGuardar
        '
        Me.btnGuardar.ForeColor = System.Drawing.Color.White
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGuardar.Margin = New System.Windows.Forms.Padding(10, 1, 0, 2)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(65, 34)
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStrip2
        '
        Me.ToolStrip2.BackColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.ToolStrip2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuardar, Me.btnSalir, Me.ToolStripLabel1})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip2.Size = New System.Drawing.Size(784, 37)
        Me.ToolStrip2.TabIndex = 0
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'lblTitulo
        '
        Me.lblTitulo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitulo.BackColor = System.Drawing.Color.Transparent
        Me.lblTitulo.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblTitulo.Location = New System.Drawing.Point(163, 2)
        Me.lblTitulo.Margin = New System.Windows.Forms.Padding(0)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(458, 29)
        Me.lblTitulo.TabIndex = 172
        Me.lblTitulo.Text = "Nota de Crédito"
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tmrBuscar
        '
        Me.tmrBuscar.Interval = 5000
        '
        'erpInfo
        '
        Me.erpInfo.ContainerControl = Me
        '
        'FrmNotaCD
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.lblTitulo)
        Me.Controls.Add(Me.PrincipalPanel)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FrmNotaCD"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Nota de Crédito"
        CType(Me.dgvPago, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPagos.ResumeLayout(False)
        Me.PrincipalPanel.ResumeLayout(False)
        Me.PrincipalPanel.PerformLayout()
        Me.tsCheques.ResumeLayout(False)
        Me.tsCheques.PerformLayout()
        CType(Me.dgvFacturaLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLinea.ResumeLayout(False)
        Me.gbxPagos.ResumeLayout(False)
        Me.spcFiscalPagos.Panel1.ResumeLayout(False)
        Me.spcFiscalPagos.Panel1.PerformLayout()
        Me.spcFiscalPagos.Panel2.ResumeLayout(False)
        CType(Me.spcFiscalPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcFiscalPagos.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.gbxDatosFactura.ResumeLayout(False)
        Me.gbxDatosFactura.PerformLayout()
        CType(Me.pbxAutorizarNroFactura, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        CType(Me.erpInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
