Partial Class FrmFacturaClienteCantidad
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim FechaLabel As System.Windows.Forms.Label
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFacturaClienteCantidad))
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtCodigoProducto = New System.Windows.Forms.TextBox()
        Me.dgvLineas = New System.Windows.Forms.DataGridView()
        Me.cmsLinea = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnPromocion = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPromoTodaLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPromoIndividual = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnTodoFacturaProporcion = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAgregarDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSelCantidad = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnModificarPrecio = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAgregarAnticipo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarImporte = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chkCobrarEnReparto = New System.Windows.Forms.CheckBox()
        Me.chkConciliar = New System.Windows.Forms.CheckBox()
        Me.lblTipoFactura = New System.Windows.Forms.Label()
        Me.lblNroFiscal = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtObservacion = New System.Windows.Forms.TextBox()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblPtoVta = New System.Windows.Forms.Label()
        Me.txtNroFact = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.btnImprimirPrefactura = New System.Windows.Forms.ToolStripButton()
        Me.btnSalir = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.gbxLineas = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.toolOpcion = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnBuscarProducto = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnBuscarServicio = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnBuscarCheque = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnBuscarCombo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnBuscarPromociones = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblTotalFactura = New System.Windows.Forms.Label()
        Me.gbxFacturaImpuesto = New System.Windows.Forms.GroupBox()
        Me.btnFacturaImpuesto = New System.Windows.Forms.Button()
        Me.dgvFacturaImpuesto = New System.Windows.Forms.DataGridView()
        Me.colImpuestoImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsFacturaImpuesto = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnAgregarImpuesto = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarImpuesto = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnQuitarImpuesto = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblPromocion = New System.Windows.Forms.Label()
        Me.lblDiferencia = New System.Windows.Forms.Label()
        Me.cbxVendedor = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblTotalPago = New System.Windows.Forms.Label()
        Me.gbxPagos = New System.Windows.Forms.GroupBox()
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
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.splitPrincipal = New System.Windows.Forms.SplitContainer()
        Me.txtExpediente = New System.Windows.Forms.TextBox()
        Me.chkExpediente = New System.Windows.Forms.CheckBox()
        Me.Cantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCodigo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Precio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bonificacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IVA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SubTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDeposito = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.producto_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.promocion_linea_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        FechaLabel = New System.Windows.Forms.Label()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLinea.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.gbxLineas.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbxFacturaImpuesto.SuspendLayout()
        CType(Me.dgvFacturaImpuesto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsFacturaImpuesto.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.gbxPagos.SuspendLayout()
        CType(Me.dgvPago, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPagos.SuspendLayout()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.splitPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitPrincipal.Panel1.SuspendLayout()
        Me.splitPrincipal.SuspendLayout()
        Me.SuspendLayout()
        '
        'FechaLabel
        '
        FechaLabel.AutoSize = True
        FechaLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        FechaLabel.ForeColor = System.Drawing.Color.SaddleBrown
        FechaLabel.Location = New System.Drawing.Point(254, 53)
        FechaLabel.Name = "FechaLabel"
        FechaLabel.Size = New System.Drawing.Size(45, 13)
        FechaLabel.TabIndex = 165
        FechaLabel.Text = "Fecha:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.SaddleBrown
        Me.Label2.Location = New System.Drawing.Point(10, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 155
        Me.Label2.Text = "Descripción:"
        '
        'txtDescripcion
        '
        Me.txtDescripcion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescripcion.Location = New System.Drawing.Point(93, 37)
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(148, 21)
        Me.txtDescripcion.TabIndex = 1
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.SaddleBrown
        Me.Label13.Location = New System.Drawing.Point(8, 22)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(79, 13)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = " Cód. Barra:"
        '
        'txtCodigoProducto
        '
        Me.txtCodigoProducto.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCodigoProducto.Location = New System.Drawing.Point(93, 11)
        Me.txtCodigoProducto.Name = "txtCodigoProducto"
        Me.txtCodigoProducto.Size = New System.Drawing.Size(148, 21)
        Me.txtCodigoProducto.TabIndex = 0
        '
        'dgvLineas
        '
        Me.dgvLineas.AllowUserToAddRows = False
        Me.dgvLineas.AllowUserToDeleteRows = False
        Me.dgvLineas.AllowUserToResizeRows = False
        Me.dgvLineas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvLineas.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.dgvLineas.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvLineas.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Cantidad, Me.colCodigo, Me.descripcion, Me.Precio, Me.bonificacion, Me.IVA, Me.SubTotal, Me.colDeposito, Me.producto_id, Me.promocion_linea_id})
        Me.dgvLineas.ContextMenuStrip = Me.cmsLinea
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.Color.SaddleBrown
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(105, Byte), Integer))
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvLineas.DefaultCellStyle = DataGridViewCellStyle5
        Me.dgvLineas.Location = New System.Drawing.Point(4, 217)
        Me.dgvLineas.MultiSelect = False
        Me.dgvLineas.Name = "dgvLineas"
        Me.dgvLineas.ReadOnly = True
        Me.dgvLineas.RowHeadersVisible = False
        Me.dgvLineas.RowTemplate.Height = 24
        Me.dgvLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLineas.Size = New System.Drawing.Size(741, 231)
        Me.dgvLineas.TabIndex = 1
        '
        'cmsLinea
        '
        Me.cmsLinea.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnPromocion, Me.btnAgregarDesc, Me.btnSelCantidad, Me.ToolStripSeparator5, Me.btnModificarPrecio, Me.ToolStripSeparator3, Me.btnAgregarAnticipo, Me.btnModificarImporte, Me.ToolStripSeparator4})
        Me.cmsLinea.Name = "cmsLinea"
        Me.cmsLinea.Size = New System.Drawing.Size(185, 154)
        '
        'btnPromocion
        '
        Me.btnPromocion.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnPromoTodaLinea, Me.btnPromoIndividual, Me.btnTodoFacturaProporcion})
        Me.btnPromocion.Name = "btnPromocion"
        Me.btnPromocion.Size = New System.Drawing.Size(184, 22)
        Me.btnPromocion.Text = "Bonificación"
        '
        'btnPromoTodaLinea
        '
        Me.btnPromoTodaLinea.Name = "btnPromoTodaLinea"
        Me.btnPromoTodaLinea.Size = New System.Drawing.Size(188, 22)
        Me.btnPromoTodaLinea.Text = "Línea Completa"
        '
        'btnPromoIndividual
        '
        Me.btnPromoIndividual.Name = "btnPromoIndividual"
        Me.btnPromoIndividual.Size = New System.Drawing.Size(188, 22)
        Me.btnPromoIndividual.Text = "Promoción Individual"
        '
        'btnTodoFacturaProporcion
        '
        Me.btnTodoFacturaProporcion.Name = "btnTodoFacturaProporcion"
        Me.btnTodoFacturaProporcion.Size = New System.Drawing.Size(188, 22)
        Me.btnTodoFacturaProporcion.Text = "Factura"
        '
        'btnAgregarDesc
        '
        Me.btnAgregarDesc.Name = "btnAgregarDesc"
        Me.btnAgregarDesc.Size = New System.Drawing.Size(184, 22)
        Me.btnAgregarDesc.Text = "Agregar Descripción"
        '
        'btnSelCantidad
        '
        Me.btnSelCantidad.Name = "btnSelCantidad"
        Me.btnSelCantidad.Size = New System.Drawing.Size(184, 22)
        Me.btnSelCantidad.Text = "Sel.Cantidad (F2)"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(181, 6)
        '
        'btnModificarPrecio
        '
        Me.btnModificarPrecio.Image = CType(resources.GetObject("btnModificarPrecio.Image"), System.Drawing.Image)
        Me.btnModificarPrecio.Name = "btnModificarPrecio"
        Me.btnModificarPrecio.Size = New System.Drawing.Size(184, 22)
        Me.btnModificarPrecio.Text = "Modificar Precio (F3)"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(181, 6)
        '
        'btnAgregarAnticipo
        '
        Me.btnAgregarAnticipo.Image = CType(resources.GetObject("btnAgregarAnticipo.Image"), System.Drawing.Image)
        Me.btnAgregarAnticipo.Name = "btnAgregarAnticipo"
        Me.btnAgregarAnticipo.Size = New System.Drawing.Size(184, 22)
        Me.btnAgregarAnticipo.Text = "Buscar Anticipos"
        '
        'btnModificarImporte
        '
        Me.btnModificarImporte.Image = CType(resources.GetObject("btnModificarImporte.Image"), System.Drawing.Image)
        Me.btnModificarImporte.Name = "btnModificarImporte"
        Me.btnModificarImporte.Size = New System.Drawing.Size(184, 22)
        Me.btnModificarImporte.Text = "Modificar Importe"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(181, 6)
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.GroupBox2.Controls.Add(Me.chkCobrarEnReparto)
        Me.GroupBox2.Controls.Add(Me.chkConciliar)
        Me.GroupBox2.Controls.Add(Me.lblTipoFactura)
        Me.GroupBox2.Controls.Add(Me.lblNroFiscal)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.cbxPtoVta)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(FechaLabel)
        Me.GroupBox2.Controls.Add(Me.txtObservacion)
        Me.GroupBox2.Controls.Add(Me.dtpFecha)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.lblPtoVta)
        Me.GroupBox2.Controls.Add(Me.txtNroFact)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.Color.SaddleBrown
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(396, 142)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Datos Factura"
        '
        'chkCobrarEnReparto
        '
        Me.chkCobrarEnReparto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCobrarEnReparto.AutoSize = True
        Me.chkCobrarEnReparto.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCobrarEnReparto.Location = New System.Drawing.Point(256, 80)
        Me.chkCobrarEnReparto.Margin = New System.Windows.Forms.Padding(0)
        Me.chkCobrarEnReparto.Name = "chkCobrarEnReparto"
        Me.chkCobrarEnReparto.Size = New System.Drawing.Size(133, 17)
        Me.chkCobrarEnReparto.TabIndex = 179
        Me.chkCobrarEnReparto.Text = "Cobrar en Reparto"
        Me.chkCobrarEnReparto.UseVisualStyleBackColor = True
        '
        'chkConciliar
        '
        Me.chkConciliar.AutoSize = True
        Me.chkConciliar.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConciliar.Location = New System.Drawing.Point(4, 123)
        Me.chkConciliar.Name = "chkConciliar"
        Me.chkConciliar.Size = New System.Drawing.Size(82, 17)
        Me.chkConciliar.TabIndex = 178
        Me.chkConciliar.Text = "Conciliar?"
        Me.chkConciliar.UseVisualStyleBackColor = True
        Me.chkConciliar.Visible = False
        '
        'lblTipoFactura
        '
        Me.lblTipoFactura.AutoSize = True
        Me.lblTipoFactura.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipoFactura.ForeColor = System.Drawing.Color.SaddleBrown
        Me.lblTipoFactura.Location = New System.Drawing.Point(51, 19)
        Me.lblTipoFactura.Name = "lblTipoFactura"
        Me.lblTipoFactura.Size = New System.Drawing.Size(19, 18)
        Me.lblTipoFactura.TabIndex = 177
        Me.lblTipoFactura.Text = "A"
        '
        'lblNroFiscal
        '
        Me.lblNroFiscal.AutoSize = True
        Me.lblNroFiscal.BackColor = System.Drawing.Color.Transparent
        Me.lblNroFiscal.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNroFiscal.ForeColor = System.Drawing.Color.Black
        Me.lblNroFiscal.Location = New System.Drawing.Point(11, 104)
        Me.lblNroFiscal.Name = "lblNroFiscal"
        Me.lblNroFiscal.Size = New System.Drawing.Size(72, 16)
        Me.lblNroFiscal.TabIndex = 176
        Me.lblNroFiscal.Text = "12345678"
        Me.lblNroFiscal.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Black
        Me.Label8.Location = New System.Drawing.Point(11, 85)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(51, 16)
        Me.Label8.TabIndex = 175
        Me.Label8.Text = "Fiscal:"
        Me.Label8.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.SaddleBrown
        Me.Label9.Location = New System.Drawing.Point(144, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(57, 13)
        Me.Label9.TabIndex = 173
        Me.Label9.Text = "Pto.Vta.:"
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(205, 21)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(185, 21)
        Me.cbxPtoVta.TabIndex = 172
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.SaddleBrown
        Me.Label6.Location = New System.Drawing.Point(113, 84)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(78, 13)
        Me.Label6.TabIndex = 167
        Me.Label6.Text = "Observación"
        '
        'txtObservacion
        '
        Me.txtObservacion.Font = New System.Drawing.Font("Verdana", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObservacion.Location = New System.Drawing.Point(116, 100)
        Me.txtObservacion.Multiline = True
        Me.txtObservacion.Name = "txtObservacion"
        Me.txtObservacion.Size = New System.Drawing.Size(274, 36)
        Me.txtObservacion.TabIndex = 171
        '
        'dtpFecha
        '
        Me.dtpFecha.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(301, 50)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(88, 21)
        Me.dtpFecha.TabIndex = 166
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.SaddleBrown
        Me.Label7.Location = New System.Drawing.Point(9, 24)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(36, 13)
        Me.Label7.TabIndex = 164
        Me.Label7.Text = "Tipo:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.SaddleBrown
        Me.Label5.Location = New System.Drawing.Point(95, 53)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 13)
        Me.Label5.TabIndex = 48
        Me.Label5.Text = "-"
        '
        'lblPtoVta
        '
        Me.lblPtoVta.AutoSize = True
        Me.lblPtoVta.BackColor = System.Drawing.Color.Transparent
        Me.lblPtoVta.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPtoVta.ForeColor = System.Drawing.Color.White
        Me.lblPtoVta.Location = New System.Drawing.Point(49, 53)
        Me.lblPtoVta.Name = "lblPtoVta"
        Me.lblPtoVta.Size = New System.Drawing.Size(39, 14)
        Me.lblPtoVta.TabIndex = 47
        Me.lblPtoVta.Text = "0001"
        '
        'txtNroFact
        '
        Me.txtNroFact.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNroFact.Location = New System.Drawing.Point(114, 50)
        Me.txtNroFact.Name = "txtNroFact"
        Me.txtNroFact.Size = New System.Drawing.Size(132, 21)
        Me.txtNroFact.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.SaddleBrown
        Me.Label1.Location = New System.Drawing.Point(9, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Nro.:"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.ToolStrip2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGuardar, Me.btnImprimirPrefactura, Me.btnSalir, Me.ToolStripLabel1})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip2.Size = New System.Drawing.Size(757, 39)
        Me.ToolStrip2.TabIndex = 0
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'btnGuardar
        '
        Me.btnGuardar.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.btnGuardar.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGuardar.ForeColor = System.Drawing.Color.SaddleBrown
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGuardar.Margin = New System.Windows.Forms.Padding(2, 1, 0, 2)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(70, 36)
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'btnImprimirPrefactura
        '
        Me.btnImprimirPrefactura.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.btnImprimirPrefactura.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImprimirPrefactura.ForeColor = System.Drawing.Color.SaddleBrown
        Me.btnImprimirPrefactura.Image = CType(resources.GetObject("btnImprimirPrefactura.Image"), System.Drawing.Image)
        Me.btnImprimirPrefactura.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnImprimirPrefactura.Margin = New System.Windows.Forms.Padding(2, 1, 0, 2)
        Me.btnImprimirPrefactura.Name = "btnImprimirPrefactura"
        Me.btnImprimirPrefactura.Size = New System.Drawing.Size(75, 36)
        Me.btnImprimirPrefactura.Text = "Imprimir"
        Me.btnImprimirPrefactura.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnImprimirPrefactura.Visible = False
        '
        'btnSalir
        '
        Me.btnSalir.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnSalir.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.btnSalir.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.ForeColor = System.Drawing.Color.SaddleBrown
        Me.btnSalir.Image = CType(resources.GetObject("btnSalir.Image"), System.Drawing.Image)
        Me.btnSalir.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSalir.Margin = New System.Windows.Forms.Padding(0, 2, 5, 2)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(54, 35)
        Me.btnSalir.Text = "Volver"
        Me.btnSalir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Verdana", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripLabel1.ForeColor = System.Drawing.Color.SaddleBrown
        Me.ToolStripLabel1.Margin = New System.Windows.Forms.Padding(120, 1, 0, 2)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(0, 36)
        '
        'gbxLineas
        '
        Me.gbxLineas.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.gbxLineas.Controls.Add(Me.Panel1)
        Me.gbxLineas.Controls.Add(Me.txtCodigoProducto)
        Me.gbxLineas.Controls.Add(Me.txtDescripcion)
        Me.gbxLineas.Controls.Add(Me.Label2)
        Me.gbxLineas.Controls.Add(Me.Label13)
        Me.gbxLineas.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxLineas.ForeColor = System.Drawing.Color.SaddleBrown
        Me.gbxLineas.Location = New System.Drawing.Point(3, 148)
        Me.gbxLineas.Name = "gbxLineas"
        Me.gbxLineas.Size = New System.Drawing.Size(396, 63)
        Me.gbxLineas.TabIndex = 0
        Me.gbxLineas.TabStop = False
        Me.gbxLineas.Text = "Items"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ToolStrip1)
        Me.Panel1.Location = New System.Drawing.Point(254, 13)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(128, 27)
        Me.Panel1.TabIndex = 178
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator1, Me.toolOpcion, Me.ToolStripSeparator2})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(128, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolOpcion
        '
        Me.toolOpcion.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBuscarProducto, Me.btnBuscarServicio, Me.btnBuscarCheque, Me.btnBuscarCombo, Me.btnBuscarPromociones})
        Me.toolOpcion.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.toolOpcion.Image = CType(resources.GetObject("toolOpcion.Image"), System.Drawing.Image)
        Me.toolOpcion.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolOpcion.Name = "toolOpcion"
        Me.toolOpcion.Size = New System.Drawing.Size(81, 22)
        Me.toolOpcion.Text = "Buscar"
        '
        'btnBuscarProducto
        '
        Me.btnBuscarProducto.Name = "btnBuscarProducto"
        Me.btnBuscarProducto.Size = New System.Drawing.Size(143, 22)
        Me.btnBuscarProducto.Text = "Producto"
        '
        'btnBuscarServicio
        '
        Me.btnBuscarServicio.Name = "btnBuscarServicio"
        Me.btnBuscarServicio.Size = New System.Drawing.Size(143, 22)
        Me.btnBuscarServicio.Text = "Servicio"
        '
        'btnBuscarCheque
        '
        Me.btnBuscarCheque.Name = "btnBuscarCheque"
        Me.btnBuscarCheque.Size = New System.Drawing.Size(143, 22)
        Me.btnBuscarCheque.Text = "Cheque"
        '
        'btnBuscarCombo
        '
        Me.btnBuscarCombo.Name = "btnBuscarCombo"
        Me.btnBuscarCombo.Size = New System.Drawing.Size(143, 22)
        Me.btnBuscarCombo.Text = "Combo"
        Me.btnBuscarCombo.Visible = False
        '
        'btnBuscarPromociones
        '
        Me.btnBuscarPromociones.Name = "btnBuscarPromociones"
        Me.btnBuscarPromociones.Size = New System.Drawing.Size(143, 22)
        Me.btnBuscarPromociones.Text = "Promoción"
        Me.btnBuscarPromociones.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblTotalFactura, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.gbxFacturaImpuesto, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(4, 504)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(748, 116)
        Me.TableLayoutPanel1.TabIndex = 176
        '
        'lblTotalFactura
        '
        Me.lblTotalFactura.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblTotalFactura.AutoSize = True
        Me.lblTotalFactura.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.lblTotalFactura.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalFactura.ForeColor = System.Drawing.Color.SaddleBrown
        Me.lblTotalFactura.Location = New System.Drawing.Point(637, 46)
        Me.lblTotalFactura.Name = "lblTotalFactura"
        Me.lblTotalFactura.Size = New System.Drawing.Size(108, 23)
        Me.lblTotalFactura.TabIndex = 168
        Me.lblTotalFactura.Text = "Total: $0"
        '
        'gbxFacturaImpuesto
        '
        Me.gbxFacturaImpuesto.Controls.Add(Me.btnFacturaImpuesto)
        Me.gbxFacturaImpuesto.Controls.Add(Me.dgvFacturaImpuesto)
        Me.gbxFacturaImpuesto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxFacturaImpuesto.ForeColor = System.Drawing.Color.SaddleBrown
        Me.gbxFacturaImpuesto.Location = New System.Drawing.Point(3, 3)
        Me.gbxFacturaImpuesto.Name = "gbxFacturaImpuesto"
        Me.gbxFacturaImpuesto.Size = New System.Drawing.Size(293, 110)
        Me.gbxFacturaImpuesto.TabIndex = 170
        Me.gbxFacturaImpuesto.TabStop = False
        Me.gbxFacturaImpuesto.Text = "Recargos y Bonif. Grales"
        '
        'btnFacturaImpuesto
        '
        Me.btnFacturaImpuesto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFacturaImpuesto.Image = CType(resources.GetObject("btnFacturaImpuesto.Image"), System.Drawing.Image)
        Me.btnFacturaImpuesto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnFacturaImpuesto.Location = New System.Drawing.Point(255, 0)
        Me.btnFacturaImpuesto.Name = "btnFacturaImpuesto"
        Me.btnFacturaImpuesto.Size = New System.Drawing.Size(27, 20)
        Me.btnFacturaImpuesto.TabIndex = 166
        Me.btnFacturaImpuesto.UseVisualStyleBackColor = True
        Me.btnFacturaImpuesto.Visible = False
        '
        'dgvFacturaImpuesto
        '
        Me.dgvFacturaImpuesto.AllowUserToAddRows = False
        Me.dgvFacturaImpuesto.AllowUserToDeleteRows = False
        Me.dgvFacturaImpuesto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvFacturaImpuesto.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFacturaImpuesto.ColumnHeadersVisible = False
        Me.dgvFacturaImpuesto.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colImpuestoImporte})
        Me.dgvFacturaImpuesto.ContextMenuStrip = Me.cmsFacturaImpuesto
        Me.dgvFacturaImpuesto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFacturaImpuesto.Location = New System.Drawing.Point(3, 16)
        Me.dgvFacturaImpuesto.Name = "dgvFacturaImpuesto"
        Me.dgvFacturaImpuesto.ReadOnly = True
        Me.dgvFacturaImpuesto.RowHeadersVisible = False
        Me.dgvFacturaImpuesto.Size = New System.Drawing.Size(287, 91)
        Me.dgvFacturaImpuesto.TabIndex = 0
        '
        'colImpuestoImporte
        '
        Me.colImpuestoImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colImpuestoImporte.DataPropertyName = "v_ImpuestoImporte"
        Me.colImpuestoImporte.HeaderText = "Impuesto"
        Me.colImpuestoImporte.Name = "colImpuestoImporte"
        Me.colImpuestoImporte.ReadOnly = True
        Me.colImpuestoImporte.Visible = False
        '
        'cmsFacturaImpuesto
        '
        Me.cmsFacturaImpuesto.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAgregarImpuesto, Me.btnModificarImpuesto, Me.btnQuitarImpuesto})
        Me.cmsFacturaImpuesto.Name = "cmsFacturaImpuesto"
        Me.cmsFacturaImpuesto.Size = New System.Drawing.Size(126, 70)
        '
        'btnAgregarImpuesto
        '
        Me.btnAgregarImpuesto.Name = "btnAgregarImpuesto"
        Me.btnAgregarImpuesto.Size = New System.Drawing.Size(125, 22)
        Me.btnAgregarImpuesto.Text = "Agregar"
        Me.btnAgregarImpuesto.Visible = False
        '
        'btnModificarImpuesto
        '
        Me.btnModificarImpuesto.Name = "btnModificarImpuesto"
        Me.btnModificarImpuesto.Size = New System.Drawing.Size(125, 22)
        Me.btnModificarImpuesto.Text = "Modificar"
        Me.btnModificarImpuesto.Visible = False
        '
        'btnQuitarImpuesto
        '
        Me.btnQuitarImpuesto.Image = CType(resources.GetObject("btnQuitarImpuesto.Image"), System.Drawing.Image)
        Me.btnQuitarImpuesto.Name = "btnQuitarImpuesto"
        Me.btnQuitarImpuesto.Size = New System.Drawing.Size(125, 22)
        Me.btnQuitarImpuesto.Text = "Quitar"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.lblPromocion, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lblDiferencia, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(302, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 37.23404!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 62.76596!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(218, 110)
        Me.TableLayoutPanel2.TabIndex = 169
        '
        'lblPromocion
        '
        Me.lblPromocion.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPromocion.AutoSize = True
        Me.lblPromocion.BackColor = System.Drawing.Color.Transparent
        Me.lblPromocion.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPromocion.ForeColor = System.Drawing.Color.PaleGreen
        Me.lblPromocion.Location = New System.Drawing.Point(3, 68)
        Me.lblPromocion.Name = "lblPromocion"
        Me.lblPromocion.Size = New System.Drawing.Size(212, 14)
        Me.lblPromocion.TabIndex = 175
        Me.lblPromocion.Text = "Promoción y Recargos: $0"
        Me.lblPromocion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDiferencia
        '
        Me.lblDiferencia.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDiferencia.AutoSize = True
        Me.lblDiferencia.BackColor = System.Drawing.Color.Transparent
        Me.lblDiferencia.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDiferencia.ForeColor = System.Drawing.Color.White
        Me.lblDiferencia.Location = New System.Drawing.Point(3, 13)
        Me.lblDiferencia.Name = "lblDiferencia"
        Me.lblDiferencia.Size = New System.Drawing.Size(212, 14)
        Me.lblDiferencia.TabIndex = 170
        Me.lblDiferencia.Text = "Diferencia: $0"
        Me.lblDiferencia.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbxVendedor
        '
        Me.cbxVendedor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxVendedor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxVendedor.FormattingEnabled = True
        Me.cbxVendedor.Location = New System.Drawing.Point(552, 168)
        Me.cbxVendedor.Name = "cbxVendedor"
        Me.cbxVendedor.Size = New System.Drawing.Size(193, 21)
        Me.cbxVendedor.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(468, 168)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(78, 16)
        Me.Label4.TabIndex = 173
        Me.Label4.Text = "Vendedor"
        '
        'lblTotalPago
        '
        Me.lblTotalPago.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotalPago.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.lblTotalPago.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalPago.ForeColor = System.Drawing.Color.SaddleBrown
        Me.lblTotalPago.Location = New System.Drawing.Point(413, 148)
        Me.lblTotalPago.Name = "lblTotalPago"
        Me.lblTotalPago.Size = New System.Drawing.Size(336, 17)
        Me.lblTotalPago.TabIndex = 171
        Me.lblTotalPago.Text = "Total Pesos: $0"
        Me.lblTotalPago.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'gbxPagos
        '
        Me.gbxPagos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxPagos.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.gbxPagos.Controls.Add(Me.dgvPago)
        Me.gbxPagos.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxPagos.ForeColor = System.Drawing.Color.SaddleBrown
        Me.gbxPagos.Location = New System.Drawing.Point(399, 3)
        Me.gbxPagos.Name = "gbxPagos"
        Me.gbxPagos.Size = New System.Drawing.Size(350, 142)
        Me.gbxPagos.TabIndex = 168
        Me.gbxPagos.TabStop = False
        Me.gbxPagos.Text = "Forma de Pago"
        '
        'dgvPago
        '
        Me.dgvPago.AllowUserToAddRows = False
        Me.dgvPago.AllowUserToDeleteRows = False
        Me.dgvPago.AllowUserToOrderColumns = True
        Me.dgvPago.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.dgvPago.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPago.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.formapagoDataGridView, Me.importeDataGridView, Me.ImportePesos, Me.loteDataGridView, Me.cuponDataGridView, Me.Conciliado})
        Me.dgvPago.ContextMenuStrip = Me.cmsPagos
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.SaddleBrown
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(105, Byte), Integer))
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPago.DefaultCellStyle = DataGridViewCellStyle6
        Me.dgvPago.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPago.Location = New System.Drawing.Point(3, 18)
        Me.dgvPago.Name = "dgvPago"
        Me.dgvPago.ReadOnly = True
        Me.dgvPago.RowHeadersVisible = False
        Me.dgvPago.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPago.Size = New System.Drawing.Size(344, 121)
        Me.dgvPago.TabIndex = 0
        '
        'formapagoDataGridView
        '
        Me.formapagoDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.formapagoDataGridView.DataPropertyName = "NombreFormaPago"
        Me.formapagoDataGridView.HeaderText = "Forma"
        Me.formapagoDataGridView.Name = "formapagoDataGridView"
        Me.formapagoDataGridView.ReadOnly = True
        Me.formapagoDataGridView.Width = 74
        '
        'importeDataGridView
        '
        Me.importeDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.importeDataGridView.DataPropertyName = "importe"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle7.Format = "C2"
        DataGridViewCellStyle7.NullValue = "0"
        Me.importeDataGridView.DefaultCellStyle = DataGridViewCellStyle7
        Me.importeDataGridView.HeaderText = "Importe $"
        Me.importeDataGridView.Name = "importeDataGridView"
        Me.importeDataGridView.ReadOnly = True
        Me.importeDataGridView.Width = 98
        '
        'ImportePesos
        '
        Me.ImportePesos.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ImportePesos.DataPropertyName = "ImportePesos"
        DataGridViewCellStyle8.Format = "C2"
        Me.ImportePesos.DefaultCellStyle = DataGridViewCellStyle8
        Me.ImportePesos.HeaderText = "Importe $"
        Me.ImportePesos.Name = "ImportePesos"
        Me.ImportePesos.ReadOnly = True
        Me.ImportePesos.Visible = False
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
        Me.cmsPagos.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAgregarPago, Me.btnModificarPago, Me.btnEliminarPago})
        Me.cmsPagos.Name = "cmsPagos"
        Me.cmsPagos.Size = New System.Drawing.Size(126, 70)
        '
        'btnAgregarPago
        '
        Me.btnAgregarPago.Image = CType(resources.GetObject("btnAgregarPago.Image"), System.Drawing.Image)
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
        Me.btnEliminarPago.Image = CType(resources.GetObject("btnEliminarPago.Image"), System.Drawing.Image)
        Me.btnEliminarPago.Name = "btnEliminarPago"
        Me.btnEliminarPago.Size = New System.Drawing.Size(125, 22)
        Me.btnEliminarPago.Text = "Quitar"
        '
        'erpError
        '
        Me.erpError.ContainerControl = Me
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(112, Byte), Integer), CType(CType(75, Byte), Integer))
        Me.lblTitulo.Font = New System.Drawing.Font("Verdana", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.Transparent
        Me.lblTitulo.Location = New System.Drawing.Point(316, 4)
        Me.lblTitulo.Margin = New System.Windows.Forms.Padding(0)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(115, 29)
        Me.lblTitulo.TabIndex = 168
        Me.lblTitulo.Text = "Factura"
        '
        'splitPrincipal
        '
        Me.splitPrincipal.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splitPrincipal.Location = New System.Drawing.Point(0, 42)
        Me.splitPrincipal.Name = "splitPrincipal"
        Me.splitPrincipal.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitPrincipal.Panel1
        '
        Me.splitPrincipal.Panel1.Controls.Add(Me.dgvLineas)
        Me.splitPrincipal.Panel1.Controls.Add(Me.txtExpediente)
        Me.splitPrincipal.Panel1.Controls.Add(Me.chkExpediente)
        Me.splitPrincipal.Panel1.Controls.Add(Me.gbxLineas)
        Me.splitPrincipal.Panel1.Controls.Add(Me.GroupBox2)
        Me.splitPrincipal.Panel1.Controls.Add(Me.gbxPagos)
        Me.splitPrincipal.Panel1.Controls.Add(Me.lblTotalPago)
        Me.splitPrincipal.Panel1.Controls.Add(Me.Label4)
        Me.splitPrincipal.Panel1.Controls.Add(Me.cbxVendedor)
        Me.splitPrincipal.Panel2Collapsed = True
        Me.splitPrincipal.Size = New System.Drawing.Size(752, 456)
        Me.splitPrincipal.SplitterDistance = 381
        Me.splitPrincipal.TabIndex = 177
        '
        'txtExpediente
        '
        Me.txtExpediente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExpediente.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExpediente.Location = New System.Drawing.Point(497, 193)
        Me.txtExpediente.Name = "txtExpediente"
        Me.txtExpediente.Size = New System.Drawing.Size(245, 21)
        Me.txtExpediente.TabIndex = 3
        Me.txtExpediente.Visible = False
        '
        'chkExpediente
        '
        Me.chkExpediente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkExpediente.AutoSize = True
        Me.chkExpediente.Location = New System.Drawing.Point(416, 195)
        Me.chkExpediente.Name = "chkExpediente"
        Me.chkExpediente.Size = New System.Drawing.Size(79, 17)
        Me.chkExpediente.TabIndex = 175
        Me.chkExpediente.Text = "Expediente"
        Me.chkExpediente.UseVisualStyleBackColor = True
        '
        'Cantidad
        '
        Me.Cantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Cantidad.DataPropertyName = "cantidad"
        DataGridViewCellStyle9.Format = "N2"
        DataGridViewCellStyle9.NullValue = Nothing
        Me.Cantidad.DefaultCellStyle = DataGridViewCellStyle9
        Me.Cantidad.HeaderText = "#"
        Me.Cantidad.Name = "Cantidad"
        Me.Cantidad.ReadOnly = True
        Me.Cantidad.Width = 39
        '
        'colCodigo
        '
        Me.colCodigo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCodigo.DataPropertyName = "cod_bar"
        Me.colCodigo.HeaderText = "Código"
        Me.colCodigo.Name = "colCodigo"
        Me.colCodigo.ReadOnly = True
        Me.colCodigo.Width = 65
        '
        'descripcion
        '
        Me.descripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.descripcion.DataPropertyName = "descripcion"
        Me.descripcion.HeaderText = "Descripción"
        Me.descripcion.Name = "descripcion"
        Me.descripcion.ReadOnly = True
        Me.descripcion.Width = 88
        '
        'Precio
        '
        Me.Precio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Precio.DataPropertyName = "precio"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle10.Format = "C2"
        DataGridViewCellStyle10.NullValue = "0,00"
        Me.Precio.DefaultCellStyle = DataGridViewCellStyle10
        Me.Precio.HeaderText = "Precio"
        Me.Precio.Name = "Precio"
        Me.Precio.ReadOnly = True
        Me.Precio.Width = 62
        '
        'bonificacion
        '
        Me.bonificacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.bonificacion.DataPropertyName = "bonificacion"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle12.Format = "C2"
        DataGridViewCellStyle12.NullValue = "0,00"
        Me.bonificacion.DefaultCellStyle = DataGridViewCellStyle12
        Me.bonificacion.HeaderText = "Bonif."
        Me.bonificacion.Name = "bonificacion"
        Me.bonificacion.ReadOnly = True
        Me.bonificacion.Width = 59
        '
        'IVA
        '
        Me.IVA.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.IVA.DataPropertyName = "iva"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.Format = "N2"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.IVA.DefaultCellStyle = DataGridViewCellStyle4
        Me.IVA.HeaderText = "I.V.A."
        Me.IVA.Name = "IVA"
        Me.IVA.ReadOnly = True
        Me.IVA.Width = 58
        '
        'SubTotal
        '
        Me.SubTotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.SubTotal.DataPropertyName = "v_Subtotal"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle11.Format = "C2"
        DataGridViewCellStyle11.NullValue = "0,00"
        Me.SubTotal.DefaultCellStyle = DataGridViewCellStyle11
        Me.SubTotal.HeaderText = "Sub Total"
        Me.SubTotal.Name = "SubTotal"
        Me.SubTotal.ReadOnly = True
        Me.SubTotal.Width = 78
        '
        'colDeposito
        '
        Me.colDeposito.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colDeposito.DataPropertyName = "v_LstDeposito"
        Me.colDeposito.HeaderText = "Déposito"
        Me.colDeposito.Name = "colDeposito"
        Me.colDeposito.ReadOnly = True
        '
        'producto_id
        '
        Me.producto_id.DataPropertyName = "producto_id"
        Me.producto_id.HeaderText = "producto_id"
        Me.producto_id.Name = "producto_id"
        Me.producto_id.ReadOnly = True
        Me.producto_id.Visible = False
        '
        'promocion_linea_id
        '
        Me.promocion_linea_id.DataPropertyName = "promocion_linea_id"
        Me.promocion_linea_id.HeaderText = "promocion_linea_id"
        Me.promocion_linea_id.Name = "promocion_linea_id"
        Me.promocion_linea_id.ReadOnly = True
        Me.promocion_linea_id.Visible = False
        '
        'FrmFacturaClienteCantidad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(187, Byte), Integer), CType(CType(173, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(757, 626)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.splitPrincipal)
        Me.Controls.Add(Me.lblTitulo)
        Me.Controls.Add(Me.ToolStrip2)
        Me.ForeColor = System.Drawing.Color.SaddleBrown
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(773, 664)
        Me.Name = "FrmFacturaClienteCantidad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Factura de Cliente"
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLinea.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.gbxLineas.ResumeLayout(False)
        Me.gbxLineas.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.gbxFacturaImpuesto.ResumeLayout(False)
        CType(Me.dgvFacturaImpuesto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsFacturaImpuesto.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.gbxPagos.ResumeLayout(False)
        CType(Me.dgvPago, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPagos.ResumeLayout(False)
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitPrincipal.Panel1.ResumeLayout(False)
        Me.splitPrincipal.Panel1.PerformLayout()
        CType(Me.splitPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitPrincipal.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
