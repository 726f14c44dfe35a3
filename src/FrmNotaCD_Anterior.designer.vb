Partial Class FrmNotaCD_Anterior
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim FechaLabel As System.Windows.Forms.Label
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmNotaCD))
        Dim DataGridViewCellStyle24 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle25 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle27 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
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
        Me.dgvFacturaLineas = New System.Windows.Forms.DataGridView()
        Me.cmsLinea = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificarLineaFac = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnIndicarServicio = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnIndicarGasto = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarDescripcion = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminarSuntuario = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminarLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbcLineas = New System.Windows.Forms.TabControl()
        Me.tbpServicio = New System.Windows.Forms.TabPage()
        Me.spcServicio = New System.Windows.Forms.SplitContainer()
        Me.lblServicio = New System.Windows.Forms.Label()
        Me.cbxServicio = New System.Windows.Forms.ComboBox()
        Me.spcServDcha = New System.Windows.Forms.SplitContainer()
        Me.btnBuscarCheques = New System.Windows.Forms.Button()
        Me.btnCancelarServ = New System.Windows.Forms.Button()
        Me.btnAgregarServ = New System.Windows.Forms.Button()
        Me.lblImporteServ = New System.Windows.Forms.Label()
        Me.lblIvaServ = New System.Windows.Forms.Label()
        Me.txtImporte = New System.Windows.Forms.TextBox()
        Me.cbxIva = New System.Windows.Forms.ComboBox()
        Me.tbpGasto = New System.Windows.Forms.TabPage()
        Me.pnlNroOrden = New System.Windows.Forms.Panel()
        Me.txtTipoGasto = New System.Windows.Forms.TextBox()
        Me.spcGasto = New System.Windows.Forms.SplitContainer()
        Me.cbxGastos = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cbxIvaGasto = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.btnCancelarGasto = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnAgregarGasto = New System.Windows.Forms.Button()
        Me.txtImporteGasto = New System.Windows.Forms.TextBox()
        Me.gbxPagos = New System.Windows.Forms.GroupBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lblDiferencia = New System.Windows.Forms.Label()
        Me.lblTotalFactura = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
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
        Me.colServicio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGasto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSuntuario = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSubTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        FechaLabel = New System.Windows.Forms.Label()
        CType(Me.dgvPago, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPagos.SuspendLayout()
        Me.PrincipalPanel.SuspendLayout()
        CType(Me.dgvFacturaLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLinea.SuspendLayout()
        Me.tbcLineas.SuspendLayout()
        Me.tbpServicio.SuspendLayout()
        CType(Me.spcServicio, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcServicio.Panel1.SuspendLayout()
        Me.spcServicio.Panel2.SuspendLayout()
        Me.spcServicio.SuspendLayout()
        CType(Me.spcServDcha, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcServDcha.Panel1.SuspendLayout()
        Me.spcServDcha.Panel2.SuspendLayout()
        Me.spcServDcha.SuspendLayout()
        Me.tbpGasto.SuspendLayout()
        Me.pnlNroOrden.SuspendLayout()
        CType(Me.spcGasto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcGasto.Panel1.SuspendLayout()
        Me.spcGasto.Panel2.SuspendLayout()
        Me.spcGasto.SuspendLayout()
        Me.gbxPagos.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'FechaLabel
        '
        FechaLabel.AutoSize = True
        FechaLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        FechaLabel.ForeColor = System.Drawing.Color.White
        FechaLabel.Location = New System.Drawing.Point(105, 52)
        FechaLabel.Name = "FechaLabel"
        FechaLabel.Size = New System.Drawing.Size(45, 13)
        FechaLabel.TabIndex = 165
        FechaLabel.Text = "Fecha:"
        '
        'dgvPago
        '
        Me.dgvPago.AllowUserToAddRows = False
        Me.dgvPago.AllowUserToDeleteRows = False
        Me.dgvPago.AllowUserToOrderColumns = True
        Me.dgvPago.AllowUserToResizeRows = False
        Me.dgvPago.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPago.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.dgvPago.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPago.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.formapagoDataGridView, Me.ImportePesos, Me.importeDataGridView, Me.loteDataGridView, Me.cuponDataGridView, Me.Conciliado})
        Me.dgvPago.ContextMenuStrip = Me.cmsPagos
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle17.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPago.DefaultCellStyle = DataGridViewCellStyle17
        Me.dgvPago.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPago.Location = New System.Drawing.Point(3, 17)
        Me.dgvPago.Name = "dgvPago"
        Me.dgvPago.ReadOnly = True
        DataGridViewCellStyle20.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle20.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle20.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle20.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle20.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle20.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle20.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPago.RowHeadersDefaultCellStyle = DataGridViewCellStyle20
        Me.dgvPago.RowHeadersVisible = False
        Me.dgvPago.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPago.Size = New System.Drawing.Size(293, 142)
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
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle18.Format = "C2"
        DataGridViewCellStyle18.NullValue = Nothing
        Me.ImportePesos.DefaultCellStyle = DataGridViewCellStyle18
        Me.ImportePesos.HeaderText = "Importe $"
        Me.ImportePesos.Name = "ImportePesos"
        Me.ImportePesos.ReadOnly = True
        Me.ImportePesos.Width = 89
        '
        'importeDataGridView
        '
        Me.importeDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.importeDataGridView.DataPropertyName = "Importe"
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle19.Format = "N2"
        DataGridViewCellStyle19.NullValue = Nothing
        Me.importeDataGridView.DefaultCellStyle = DataGridViewCellStyle19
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
        Me.cbxVendedor.Location = New System.Drawing.Point(78, 71)
        Me.cbxVendedor.Name = "cbxVendedor"
        Me.cbxVendedor.Size = New System.Drawing.Size(202, 21)
        Me.cbxVendedor.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(8, 74)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 13)
        Me.Label4.TabIndex = 173
        Me.Label4.Text = "Vendedor:"
        '
        'PrincipalPanel
        '
        Me.PrincipalPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrincipalPanel.Controls.Add(Me.dgvFacturaLineas)
        Me.PrincipalPanel.Controls.Add(Me.tbcLineas)
        Me.PrincipalPanel.Controls.Add(Me.gbxPagos)
        Me.PrincipalPanel.Controls.Add(Me.Panel4)
        Me.PrincipalPanel.Controls.Add(Me.GroupBox2)
        Me.PrincipalPanel.Enabled = False
        Me.PrincipalPanel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrincipalPanel.Location = New System.Drawing.Point(0, 40)
        Me.PrincipalPanel.Name = "PrincipalPanel"
        Me.PrincipalPanel.Size = New System.Drawing.Size(618, 426)
        Me.PrincipalPanel.TabIndex = 170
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
        Me.dgvFacturaLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colServicio, Me.colGasto, Me.colLinDescripcion, Me.colLinImporte, Me.colIva, Me.colSuntuario, Me.colSubTotal})
        Me.dgvFacturaLineas.ContextMenuStrip = Me.cmsLinea
        DataGridViewCellStyle21.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle21.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle21.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle21.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle21.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle21.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle21.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvFacturaLineas.DefaultCellStyle = DataGridViewCellStyle21
        Me.dgvFacturaLineas.Location = New System.Drawing.Point(9, 265)
        Me.dgvFacturaLineas.Name = "dgvFacturaLineas"
        Me.dgvFacturaLineas.ReadOnly = True
        Me.dgvFacturaLineas.RowHeadersVisible = False
        Me.dgvFacturaLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvFacturaLineas.Size = New System.Drawing.Size(599, 115)
        Me.dgvFacturaLineas.TabIndex = 0
        '
        'cmsLinea
        '
        Me.cmsLinea.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificarLineaFac, Me.btnModificarLinea, Me.btnModificarDescripcion, Me.btnEliminarSuntuario, Me.btnEliminarLinea})
        Me.cmsLinea.Name = "cmsLinea"
        Me.cmsLinea.Size = New System.Drawing.Size(191, 114)
        '
        'btnModificarLineaFac
        '
        Me.btnModificarLineaFac.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnIndicarServicio, Me.btnIndicarGasto})
        Me.btnModificarLineaFac.Image = CType(resources.GetObject("btnModificarLineaFac.Image"), System.Drawing.Image)
        Me.btnModificarLineaFac.Name = "btnModificarLineaFac"
        Me.btnModificarLineaFac.Size = New System.Drawing.Size(190, 22)
        Me.btnModificarLineaFac.Text = "Modificar"
        '
        'btnIndicarServicio
        '
        Me.btnIndicarServicio.Name = "btnIndicarServicio"
        Me.btnIndicarServicio.Size = New System.Drawing.Size(165, 22)
        Me.btnIndicarServicio.Text = "Indicar Concepto"
        '
        'btnIndicarGasto
        '
        Me.btnIndicarGasto.Name = "btnIndicarGasto"
        Me.btnIndicarGasto.Size = New System.Drawing.Size(165, 22)
        Me.btnIndicarGasto.Text = "Indicar Gasto"
        '
        'btnModificarLinea
        '
        Me.btnModificarLinea.Image = CType(resources.GetObject("btnModificarLinea.Image"), System.Drawing.Image)
        Me.btnModificarLinea.Name = "btnModificarLinea"
        Me.btnModificarLinea.Size = New System.Drawing.Size(190, 22)
        Me.btnModificarLinea.Text = "Modificar"
        '
        'btnModificarDescripcion
        '
        Me.btnModificarDescripcion.Image = CType(resources.GetObject("btnModificarDescripcion.Image"), System.Drawing.Image)
        Me.btnModificarDescripcion.Name = "btnModificarDescripcion"
        Me.btnModificarDescripcion.Size = New System.Drawing.Size(190, 22)
        Me.btnModificarDescripcion.Text = "Modificar Descripción"
        '
        'btnEliminarSuntuario
        '
        Me.btnEliminarSuntuario.Name = "btnEliminarSuntuario"
        Me.btnEliminarSuntuario.Size = New System.Drawing.Size(190, 22)
        Me.btnEliminarSuntuario.Text = "Eliminar Suntuario"
        '
        'btnEliminarLinea
        '
        Me.btnEliminarLinea.Image = CType(resources.GetObject("btnEliminarLinea.Image"), System.Drawing.Image)
        Me.btnEliminarLinea.Name = "btnEliminarLinea"
        Me.btnEliminarLinea.Size = New System.Drawing.Size(190, 22)
        Me.btnEliminarLinea.Text = "Eliminar"
        '
        'tbcLineas
        '
        Me.tbcLineas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbcLineas.Controls.Add(Me.tbpServicio)
        Me.tbcLineas.Controls.Add(Me.tbpGasto)
        Me.tbcLineas.Location = New System.Drawing.Point(9, 170)
        Me.tbcLineas.Name = "tbcLineas"
        Me.tbcLineas.SelectedIndex = 0
        Me.tbcLineas.Size = New System.Drawing.Size(599, 89)
        Me.tbcLineas.TabIndex = 4
        '
        'tbpServicio
        '
        Me.tbpServicio.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tbpServicio.Controls.Add(Me.spcServicio)
        Me.tbpServicio.ForeColor = System.Drawing.Color.White
        Me.tbpServicio.Location = New System.Drawing.Point(4, 22)
        Me.tbpServicio.Name = "tbpServicio"
        Me.tbpServicio.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpServicio.Size = New System.Drawing.Size(591, 63)
        Me.tbpServicio.TabIndex = 0
        Me.tbpServicio.Text = "Concepto"
        '
        'spcServicio
        '
        Me.spcServicio.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcServicio.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcServicio.IsSplitterFixed = True
        Me.spcServicio.Location = New System.Drawing.Point(3, 3)
        Me.spcServicio.Name = "spcServicio"
        '
        'spcServicio.Panel1
        '
        Me.spcServicio.Panel1.Controls.Add(Me.lblServicio)
        Me.spcServicio.Panel1.Controls.Add(Me.cbxServicio)
        '
        'spcServicio.Panel2
        '
        Me.spcServicio.Panel2.Controls.Add(Me.spcServDcha)
        Me.spcServicio.Size = New System.Drawing.Size(585, 57)
        Me.spcServicio.SplitterDistance = 200
        Me.spcServicio.TabIndex = 46
        '
        'lblServicio
        '
        Me.lblServicio.AutoSize = True
        Me.lblServicio.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServicio.ForeColor = System.Drawing.Color.White
        Me.lblServicio.Location = New System.Drawing.Point(9, 23)
        Me.lblServicio.Name = "lblServicio"
        Me.lblServicio.Size = New System.Drawing.Size(66, 13)
        Me.lblServicio.TabIndex = 49
        Me.lblServicio.Text = "Concepto:"
        '
        'cbxServicio
        '
        Me.cbxServicio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxServicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxServicio.DropDownWidth = 320
        Me.cbxServicio.FormattingEnabled = True
        Me.cbxServicio.Location = New System.Drawing.Point(77, 19)
        Me.cbxServicio.Name = "cbxServicio"
        Me.cbxServicio.Size = New System.Drawing.Size(120, 21)
        Me.cbxServicio.TabIndex = 0
        '
        'spcServDcha
        '
        Me.spcServDcha.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcServDcha.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcServDcha.IsSplitterFixed = True
        Me.spcServDcha.Location = New System.Drawing.Point(0, 0)
        Me.spcServDcha.Name = "spcServDcha"
        '
        'spcServDcha.Panel1
        '
        Me.spcServDcha.Panel1.Controls.Add(Me.btnBuscarCheques)
        '
        'spcServDcha.Panel2
        '
        Me.spcServDcha.Panel2.Controls.Add(Me.btnCancelarServ)
        Me.spcServDcha.Panel2.Controls.Add(Me.btnAgregarServ)
        Me.spcServDcha.Panel2.Controls.Add(Me.lblImporteServ)
        Me.spcServDcha.Panel2.Controls.Add(Me.lblIvaServ)
        Me.spcServDcha.Panel2.Controls.Add(Me.txtImporte)
        Me.spcServDcha.Panel2.Controls.Add(Me.cbxIva)
        Me.spcServDcha.Size = New System.Drawing.Size(381, 57)
        Me.spcServDcha.SplitterDistance = 126
        Me.spcServDcha.TabIndex = 0
        '
        'btnBuscarCheques
        '
        Me.btnBuscarCheques.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarCheques.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarCheques.Location = New System.Drawing.Point(4, 17)
        Me.btnBuscarCheques.Name = "btnBuscarCheques"
        Me.btnBuscarCheques.Size = New System.Drawing.Size(119, 25)
        Me.btnBuscarCheques.TabIndex = 169
        Me.btnBuscarCheques.Text = "Buscar Cheques"
        Me.btnBuscarCheques.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBuscarCheques.UseVisualStyleBackColor = True
        '
        'btnCancelarServ
        '
        Me.btnCancelarServ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelarServ.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancelarServ.Image = CType(resources.GetObject("btnCancelarServ.Image"), System.Drawing.Image)
        Me.btnCancelarServ.Location = New System.Drawing.Point(219, 29)
        Me.btnCancelarServ.Name = "btnCancelarServ"
        Me.btnCancelarServ.Size = New System.Drawing.Size(29, 26)
        Me.btnCancelarServ.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.btnCancelarServ, "Cancelar")
        Me.btnCancelarServ.UseVisualStyleBackColor = True
        '
        'btnAgregarServ
        '
        Me.btnAgregarServ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarServ.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnAgregarServ.Image = CType(resources.GetObject("btnAgregarServ.Image"), System.Drawing.Image)
        Me.btnAgregarServ.Location = New System.Drawing.Point(219, 2)
        Me.btnAgregarServ.Name = "btnAgregarServ"
        Me.btnAgregarServ.Size = New System.Drawing.Size(29, 26)
        Me.btnAgregarServ.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.btnAgregarServ, "Agregar")
        Me.btnAgregarServ.UseVisualStyleBackColor = True
        '
        'lblImporteServ
        '
        Me.lblImporteServ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblImporteServ.AutoSize = True
        Me.lblImporteServ.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblImporteServ.ForeColor = System.Drawing.Color.White
        Me.lblImporteServ.Location = New System.Drawing.Point(3, 23)
        Me.lblImporteServ.Name = "lblImporteServ"
        Me.lblImporteServ.Size = New System.Drawing.Size(58, 13)
        Me.lblImporteServ.TabIndex = 49
        Me.lblImporteServ.Text = "Importe:"
        '
        'lblIvaServ
        '
        Me.lblIvaServ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblIvaServ.AutoSize = True
        Me.lblIvaServ.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIvaServ.ForeColor = System.Drawing.Color.White
        Me.lblIvaServ.Location = New System.Drawing.Point(132, 23)
        Me.lblIvaServ.Name = "lblIvaServ"
        Me.lblIvaServ.Size = New System.Drawing.Size(31, 13)
        Me.lblIvaServ.TabIndex = 1
        Me.lblIvaServ.Text = "Iva:"
        '
        'txtImporte
        '
        Me.txtImporte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtImporte.Location = New System.Drawing.Point(64, 19)
        Me.txtImporte.Name = "txtImporte"
        Me.txtImporte.Size = New System.Drawing.Size(63, 21)
        Me.txtImporte.TabIndex = 0
        '
        'cbxIva
        '
        Me.cbxIva.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxIva.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxIva.FormattingEnabled = True
        Me.cbxIva.Location = New System.Drawing.Point(165, 19)
        Me.cbxIva.Name = "cbxIva"
        Me.cbxIva.Size = New System.Drawing.Size(50, 21)
        Me.cbxIva.TabIndex = 53
        '
        'tbpGasto
        '
        Me.tbpGasto.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tbpGasto.Controls.Add(Me.pnlNroOrden)
        Me.tbpGasto.Controls.Add(Me.spcGasto)
        Me.tbpGasto.ForeColor = System.Drawing.Color.White
        Me.tbpGasto.Location = New System.Drawing.Point(4, 22)
        Me.tbpGasto.Name = "tbpGasto"
        Me.tbpGasto.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpGasto.Size = New System.Drawing.Size(591, 63)
        Me.tbpGasto.TabIndex = 1
        Me.tbpGasto.Text = "Gasto"
        '
        'pnlNroOrden
        '
        Me.pnlNroOrden.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlNroOrden.Controls.Add(Me.txtTipoGasto)
        Me.pnlNroOrden.Location = New System.Drawing.Point(327, 30)
        Me.pnlNroOrden.Name = "pnlNroOrden"
        Me.pnlNroOrden.Size = New System.Drawing.Size(208, 41)
        Me.pnlNroOrden.TabIndex = 200
        Me.pnlNroOrden.Visible = False
        '
        'txtTipoGasto
        '
        Me.txtTipoGasto.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTipoGasto.Location = New System.Drawing.Point(12, 8)
        Me.txtTipoGasto.Name = "txtTipoGasto"
        Me.txtTipoGasto.Size = New System.Drawing.Size(183, 21)
        Me.txtTipoGasto.TabIndex = 0
        '
        'spcGasto
        '
        Me.spcGasto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcGasto.IsSplitterFixed = True
        Me.spcGasto.Location = New System.Drawing.Point(3, 3)
        Me.spcGasto.Name = "spcGasto"
        '
        'spcGasto.Panel1
        '
        Me.spcGasto.Panel1.Controls.Add(Me.cbxGastos)
        Me.spcGasto.Panel1.Controls.Add(Me.Label9)
        '
        'spcGasto.Panel2
        '
        Me.spcGasto.Panel2.Controls.Add(Me.cbxIvaGasto)
        Me.spcGasto.Panel2.Controls.Add(Me.Label10)
        Me.spcGasto.Panel2.Controls.Add(Me.btnCancelarGasto)
        Me.spcGasto.Panel2.Controls.Add(Me.Label2)
        Me.spcGasto.Panel2.Controls.Add(Me.btnAgregarGasto)
        Me.spcGasto.Panel2.Controls.Add(Me.txtImporteGasto)
        Me.spcGasto.Size = New System.Drawing.Size(585, 57)
        Me.spcGasto.SplitterDistance = 330
        Me.spcGasto.TabIndex = 174
        '
        'cbxGastos
        '
        Me.cbxGastos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxGastos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxGastos.DropDownWidth = 350
        Me.cbxGastos.FormattingEnabled = True
        Me.cbxGastos.Location = New System.Drawing.Point(77, 19)
        Me.cbxGastos.Name = "cbxGastos"
        Me.cbxGastos.Size = New System.Drawing.Size(246, 21)
        Me.cbxGastos.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.White
        Me.Label9.Location = New System.Drawing.Point(30, 23)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(45, 13)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Gasto:"
        '
        'cbxIvaGasto
        '
        Me.cbxIvaGasto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxIvaGasto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxIvaGasto.FormattingEnabled = True
        Me.cbxIvaGasto.Location = New System.Drawing.Point(165, 19)
        Me.cbxIvaGasto.Name = "cbxIvaGasto"
        Me.cbxIvaGasto.Size = New System.Drawing.Size(50, 21)
        Me.cbxIvaGasto.TabIndex = 4
        '
        'Label10
        '
        Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.White
        Me.Label10.Location = New System.Drawing.Point(132, 23)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(31, 13)
        Me.Label10.TabIndex = 3
        Me.Label10.Text = "Iva:"
        '
        'btnCancelarGasto
        '
        Me.btnCancelarGasto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelarGasto.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancelarGasto.Image = CType(resources.GetObject("btnCancelarGasto.Image"), System.Drawing.Image)
        Me.btnCancelarGasto.Location = New System.Drawing.Point(219, 29)
        Me.btnCancelarGasto.Name = "btnCancelarGasto"
        Me.btnCancelarGasto.Size = New System.Drawing.Size(29, 26)
        Me.btnCancelarGasto.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.btnCancelarGasto, "Cancelar")
        Me.btnCancelarGasto.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(3, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(58, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Importe:"
        '
        'btnAgregarGasto
        '
        Me.btnAgregarGasto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarGasto.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnAgregarGasto.Image = CType(resources.GetObject("btnAgregarGasto.Image"), System.Drawing.Image)
        Me.btnAgregarGasto.Location = New System.Drawing.Point(219, 2)
        Me.btnAgregarGasto.Name = "btnAgregarGasto"
        Me.btnAgregarGasto.Size = New System.Drawing.Size(29, 26)
        Me.btnAgregarGasto.TabIndex = 0
        Me.btnAgregarGasto.UseVisualStyleBackColor = True
        '
        'txtImporteGasto
        '
        Me.txtImporteGasto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtImporteGasto.Location = New System.Drawing.Point(64, 19)
        Me.txtImporteGasto.Name = "txtImporteGasto"
        Me.txtImporteGasto.Size = New System.Drawing.Size(63, 21)
        Me.txtImporteGasto.TabIndex = 2
        '
        'gbxPagos
        '
        Me.gbxPagos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxPagos.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxPagos.Controls.Add(Me.dgvPago)
        Me.gbxPagos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxPagos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxPagos.Location = New System.Drawing.Point(309, 2)
        Me.gbxPagos.Name = "gbxPagos"
        Me.gbxPagos.Size = New System.Drawing.Size(299, 162)
        Me.gbxPagos.TabIndex = 1
        Me.gbxPagos.TabStop = False
        Me.gbxPagos.Text = "Forma de Pago"
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.lblDiferencia)
        Me.Panel4.Controls.Add(Me.lblTotalFactura)
        Me.Panel4.Location = New System.Drawing.Point(9, 386)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(599, 34)
        Me.Panel4.TabIndex = 170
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
        Me.lblTotalFactura.Location = New System.Drawing.Point(430, 10)
        Me.lblTotalFactura.Name = "lblTotalFactura"
        Me.lblTotalFactura.Size = New System.Drawing.Size(160, 14)
        Me.lblTotalFactura.TabIndex = 168
        Me.lblTotalFactura.Text = "Total: $0"
        Me.lblTotalFactura.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.GroupBox2.Controls.Add(Me.lblConsumidorFinal)
        Me.GroupBox2.Controls.Add(Me.chkConsumidorFinal)
        Me.GroupBox2.Controls.Add(Me.cbxPtoVta)
        Me.GroupBox2.Controls.Add(Me.cbxVendedor)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(FechaLabel)
        Me.GroupBox2.Controls.Add(Me.txtObservacion)
        Me.GroupBox2.Controls.Add(Me.dtpFecha)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.cbxTipo)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.txtNroFact)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(9, 2)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(291, 162)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Datos Factura"
        '
        'lblConsumidorFinal
        '
        Me.lblConsumidorFinal.AutoSize = True
        Me.lblConsumidorFinal.Location = New System.Drawing.Point(174, 98)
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
        Me.chkConsumidorFinal.Location = New System.Drawing.Point(159, 99)
        Me.chkConsumidorFinal.Name = "chkConsumidorFinal"
        Me.chkConsumidorFinal.Size = New System.Drawing.Size(15, 14)
        Me.chkConsumidorFinal.TabIndex = 174
        Me.chkConsumidorFinal.UseVisualStyleBackColor = True
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.DropDownWidth = 220
        Me.cbxPtoVta.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(134, 17)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(58, 21)
        Me.cbxPtoVta.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(6, 101)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(78, 13)
        Me.Label6.TabIndex = 167
        Me.Label6.Text = "Observación"
        '
        'txtObservacion
        '
        Me.txtObservacion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObservacion.Location = New System.Drawing.Point(11, 121)
        Me.txtObservacion.Multiline = True
        Me.txtObservacion.Name = "txtObservacion"
        Me.txtObservacion.Size = New System.Drawing.Size(269, 31)
        Me.txtObservacion.TabIndex = 6
        '
        'dtpFecha
        '
        Me.dtpFecha.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(159, 44)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(121, 21)
        Me.dtpFecha.TabIndex = 4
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
        Me.cbxTipo.Size = New System.Drawing.Size(48, 21)
        Me.cbxTipo.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(195, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 13)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "-"
        '
        'txtNroFact
        '
        Me.txtNroFact.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNroFact.Location = New System.Drawing.Point(210, 17)
        Me.txtNroFact.MaxLength = 8
        Me.txtNroFact.Name = "txtNroFact"
        Me.txtNroFact.Size = New System.Drawing.Size(70, 21)
        Me.txtNroFact.TabIndex = 1
        Me.txtNroFact.Text = "00000000"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(100, 20)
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
        Me.ToolStrip2.Size = New System.Drawing.Size(618, 37)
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
        Me.lblTitulo.Size = New System.Drawing.Size(292, 29)
        Me.lblTitulo.TabIndex = 172
        Me.lblTitulo.Text = "Nota de Crédito"
        Me.lblTitulo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tmrBuscar
        '
        Me.tmrBuscar.Interval = 5000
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
        'colLinDescripcion
        '
        Me.colLinDescripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colLinDescripcion.DataPropertyName = "vDescripcionCompleta"
        Me.colLinDescripcion.HeaderText = "Descripción"
        Me.colLinDescripcion.Name = "colLinDescripcion"
        Me.colLinDescripcion.ReadOnly = True
        Me.colLinDescripcion.Width = 98
        '
        'colLinImporte
        '
        Me.colLinImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colLinImporte.DataPropertyName = "precio"
        DataGridViewCellStyle24.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle24.Format = "N2"
        Me.colLinImporte.DefaultCellStyle = DataGridViewCellStyle24
        Me.colLinImporte.HeaderText = "Importe"
        Me.colLinImporte.Name = "colLinImporte"
        Me.colLinImporte.ReadOnly = True
        Me.colLinImporte.Width = 78
        '
        'colIva
        '
        Me.colIva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colIva.DataPropertyName = "iva"
        DataGridViewCellStyle25.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle25.Format = "N2"
        Me.colIva.DefaultCellStyle = DataGridViewCellStyle25
        Me.colIva.HeaderText = "Iva"
        Me.colIva.Name = "colIva"
        Me.colIva.ReadOnly = True
        Me.colIva.Width = 51
        '
        'colSuntuario
        '
        Me.colSuntuario.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colSuntuario.DataPropertyName = "suntuario"
        DataGridViewCellStyle26.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle26.Format = "N2"
        DataGridViewCellStyle26.NullValue = Nothing
        Me.colSuntuario.DefaultCellStyle = DataGridViewCellStyle26
        Me.colSuntuario.HeaderText = "Sunt"
        Me.colSuntuario.Name = "colSuntuario"
        Me.colSuntuario.ReadOnly = True
        Me.colSuntuario.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSuntuario.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colSuntuario.Width = 39
        '
        'colSubTotal
        '
        Me.colSubTotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colSubTotal.DataPropertyName = "v_Subtotal"
        DataGridViewCellStyle27.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle27.Format = "C2"
        DataGridViewCellStyle27.NullValue = Nothing
        Me.colSubTotal.DefaultCellStyle = DataGridViewCellStyle27
        Me.colSubTotal.HeaderText = "Sub Total"
        Me.colSubTotal.Name = "colSubTotal"
        Me.colSubTotal.ReadOnly = True
        Me.colSubTotal.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colSubTotal.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colSubTotal.Width = 67
        '
        'FrmNotaCD
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(618, 469)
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
        CType(Me.dgvFacturaLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLinea.ResumeLayout(False)
        Me.tbcLineas.ResumeLayout(False)
        Me.tbpServicio.ResumeLayout(False)
        Me.spcServicio.Panel1.ResumeLayout(False)
        Me.spcServicio.Panel1.PerformLayout()
        Me.spcServicio.Panel2.ResumeLayout(False)
        CType(Me.spcServicio, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcServicio.ResumeLayout(False)
        Me.spcServDcha.Panel1.ResumeLayout(False)
        Me.spcServDcha.Panel2.ResumeLayout(False)
        Me.spcServDcha.Panel2.PerformLayout()
        CType(Me.spcServDcha, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcServDcha.ResumeLayout(False)
        Me.tbpGasto.ResumeLayout(False)
        Me.pnlNroOrden.ResumeLayout(False)
        Me.pnlNroOrden.PerformLayout()
        Me.spcGasto.Panel1.ResumeLayout(False)
        Me.spcGasto.Panel1.PerformLayout()
        Me.spcGasto.Panel2.ResumeLayout(False)
        Me.spcGasto.Panel2.PerformLayout()
        CType(Me.spcGasto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcGasto.ResumeLayout(False)
        Me.gbxPagos.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
