<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAdmVencimientoProductos
    Inherits System.Windows.Forms.Form

    'Form invalida a Dispose para limpiar la lista de componentes.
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
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.GridFinder1 = New modFunciones.GridFinder()
        Me.tbpActPreciosProgramados = New System.Windows.Forms.TabPage()
        Me.spcTodo = New System.Windows.Forms.SplitContainer()
        Me.gbxFiltros = New System.Windows.Forms.GroupBox()
        Me.rbtnNinguno = New System.Windows.Forms.RadioButton()
        Me.rbtnTodos = New System.Windows.Forms.RadioButton()
        Me.cbxDeposito = New System.Windows.Forms.ComboBox()
        Me.lblDeposito = New System.Windows.Forms.Label()
        Me.chbFechas = New System.Windows.Forms.CheckBox()
        Me.pnlFechas = New System.Windows.Forms.Panel()
        Me.lblHasta = New System.Windows.Forms.Label()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.lblDesde = New System.Windows.Forms.Label()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.dgvProductos = New System.Windows.Forms.DataGridView()
        Me.colSelecc = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colEstadoVencido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVencimiento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCodBarra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNroLote = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDeposito = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductoLote = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnGenerarRemitoProveedor = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnGenerarVenta = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacturaPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnDarDeBaja = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarFechaVencimiento = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnQuitarDeDepositoVencidos = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbcGeneral = New System.Windows.Forms.TabControl()
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnBajaDeStock = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnBajaDeStockPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbpActPreciosProgramados.SuspendLayout()
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcTodo.Panel1.SuspendLayout()
        Me.spcTodo.Panel2.SuspendLayout()
        Me.spcTodo.SuspendLayout()
        Me.gbxFiltros.SuspendLayout()
        Me.pnlFechas.SuspendLayout()
        CType(Me.dgvProductos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip.SuspendLayout()
        Me.tbcGeneral.SuspendLayout()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridFinder1
        '
        Me.GridFinder1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridFinder1.Location = New System.Drawing.Point(562, 18)
        Me.GridFinder1.Name = "GridFinder1"
        Me.GridFinder1.Size = New System.Drawing.Size(210, 60)
        Me.GridFinder1.TabIndex = 13
        '
        'tbpActPreciosProgramados
        '
        Me.tbpActPreciosProgramados.Controls.Add(Me.spcTodo)
        Me.tbpActPreciosProgramados.Location = New System.Drawing.Point(4, 22)
        Me.tbpActPreciosProgramados.Name = "tbpActPreciosProgramados"
        Me.tbpActPreciosProgramados.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpActPreciosProgramados.Size = New System.Drawing.Size(788, 422)
        Me.tbpActPreciosProgramados.TabIndex = 0
        Me.tbpActPreciosProgramados.Text = "Adm. Vencimiento Productos"
        Me.tbpActPreciosProgramados.UseVisualStyleBackColor = True
        '
        'spcTodo
        '
        Me.spcTodo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcTodo.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcTodo.Location = New System.Drawing.Point(3, 3)
        Me.spcTodo.Name = "spcTodo"
        Me.spcTodo.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcTodo.Panel1
        '
        Me.spcTodo.Panel1.Controls.Add(Me.gbxFiltros)
        '
        'spcTodo.Panel2
        '
        Me.spcTodo.Panel2.Controls.Add(Me.dgvProductos)
        Me.spcTodo.Size = New System.Drawing.Size(782, 416)
        Me.spcTodo.SplitterDistance = 115
        Me.spcTodo.SplitterWidth = 8
        Me.spcTodo.TabIndex = 2
        '
        'gbxFiltros
        '
        Me.gbxFiltros.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbxFiltros.Controls.Add(Me.rbtnNinguno)
        Me.gbxFiltros.Controls.Add(Me.rbtnTodos)
        Me.gbxFiltros.Controls.Add(Me.cbxDeposito)
        Me.gbxFiltros.Controls.Add(Me.lblDeposito)
        Me.gbxFiltros.Controls.Add(Me.GridFinder1)
        Me.gbxFiltros.Controls.Add(Me.chbFechas)
        Me.gbxFiltros.Controls.Add(Me.pnlFechas)
        Me.gbxFiltros.Controls.Add(Me.btnBuscar)
        Me.gbxFiltros.Location = New System.Drawing.Point(3, 3)
        Me.gbxFiltros.Name = "gbxFiltros"
        Me.gbxFiltros.Size = New System.Drawing.Size(776, 109)
        Me.gbxFiltros.TabIndex = 14
        Me.gbxFiltros.TabStop = False
        Me.gbxFiltros.Text = "Filtros"
        '
        'rbtnNinguno
        '
        Me.rbtnNinguno.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbtnNinguno.AutoSize = True
        Me.rbtnNinguno.Checked = True
        Me.rbtnNinguno.Location = New System.Drawing.Point(705, 86)
        Me.rbtnNinguno.Name = "rbtnNinguno"
        Me.rbtnNinguno.Size = New System.Drawing.Size(65, 17)
        Me.rbtnNinguno.TabIndex = 27
        Me.rbtnNinguno.TabStop = True
        Me.rbtnNinguno.Text = "Ninguno"
        Me.rbtnNinguno.UseVisualStyleBackColor = True
        '
        'rbtnTodos
        '
        Me.rbtnTodos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbtnTodos.AutoSize = True
        Me.rbtnTodos.Location = New System.Drawing.Point(644, 86)
        Me.rbtnTodos.Name = "rbtnTodos"
        Me.rbtnTodos.Size = New System.Drawing.Size(55, 17)
        Me.rbtnTodos.TabIndex = 27
        Me.rbtnTodos.Text = "Todos"
        Me.rbtnTodos.UseVisualStyleBackColor = True
        '
        'cbxDeposito
        '
        Me.cbxDeposito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxDeposito.FormattingEnabled = True
        Me.cbxDeposito.Location = New System.Drawing.Point(89, 17)
        Me.cbxDeposito.Name = "cbxDeposito"
        Me.cbxDeposito.Size = New System.Drawing.Size(195, 21)
        Me.cbxDeposito.TabIndex = 25
        '
        'lblDeposito
        '
        Me.lblDeposito.AutoSize = True
        Me.lblDeposito.Location = New System.Drawing.Point(31, 21)
        Me.lblDeposito.Name = "lblDeposito"
        Me.lblDeposito.Size = New System.Drawing.Size(52, 13)
        Me.lblDeposito.TabIndex = 24
        Me.lblDeposito.Text = "Depósito:"
        '
        'chbFechas
        '
        Me.chbFechas.Location = New System.Drawing.Point(8, 44)
        Me.chbFechas.Name = "chbFechas"
        Me.chbFechas.Size = New System.Drawing.Size(75, 39)
        Me.chbFechas.TabIndex = 23
        Me.chbFechas.Text = "Habilitar Fechas"
        Me.chbFechas.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chbFechas.UseVisualStyleBackColor = True
        '
        'pnlFechas
        '
        Me.pnlFechas.Controls.Add(Me.lblHasta)
        Me.pnlFechas.Controls.Add(Me.dtpHasta)
        Me.pnlFechas.Controls.Add(Me.lblDesde)
        Me.pnlFechas.Controls.Add(Me.dtpDesde)
        Me.pnlFechas.Location = New System.Drawing.Point(89, 49)
        Me.pnlFechas.Name = "pnlFechas"
        Me.pnlFechas.Size = New System.Drawing.Size(395, 28)
        Me.pnlFechas.TabIndex = 22
        '
        'lblHasta
        '
        Me.lblHasta.AutoSize = True
        Me.lblHasta.Location = New System.Drawing.Point(199, 7)
        Me.lblHasta.Name = "lblHasta"
        Me.lblHasta.Size = New System.Drawing.Size(38, 13)
        Me.lblHasta.TabIndex = 17
        Me.lblHasta.Text = "Hasta:"
        '
        'dtpHasta
        '
        Me.dtpHasta.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpHasta.Location = New System.Drawing.Point(246, 3)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(145, 20)
        Me.dtpHasta.TabIndex = 18
        '
        'lblDesde
        '
        Me.lblDesde.AutoSize = True
        Me.lblDesde.Location = New System.Drawing.Point(3, 7)
        Me.lblDesde.Name = "lblDesde"
        Me.lblDesde.Size = New System.Drawing.Size(41, 13)
        Me.lblDesde.TabIndex = 14
        Me.lblDesde.Text = "Desde:"
        '
        'dtpDesde
        '
        Me.dtpDesde.CustomFormat = "dd/MM/yyyy HH:mm"
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDesde.Location = New System.Drawing.Point(50, 3)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(145, 20)
        Me.dtpDesde.TabIndex = 16
        '
        'btnBuscar
        '
        Me.btnBuscar.Image = My.Resources.Resources.buscar
        Me.btnBuscar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBuscar.Location = New System.Drawing.Point(490, 28)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(66, 39)
        Me.btnBuscar.TabIndex = 21
        Me.btnBuscar.Text = "Buscar"
        Me.btnBuscar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'dgvProductos
        '
        Me.dgvProductos.AllowUserToAddRows = False
        Me.dgvProductos.AllowUserToDeleteRows = False
        Me.dgvProductos.AllowUserToOrderColumns = True
        Me.dgvProductos.AllowUserToResizeRows = False
        Me.dgvProductos.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(221, Byte), Integer))
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvProductos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvProductos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvProductos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSelecc, Me.colEstadoVencido, Me.colCantidad, Me.colVencimiento, Me.colCodBarra, Me.colDescripcion, Me.colNroLote, Me.colDeposito, Me.id, Me.colProductoLote})
        Me.dgvProductos.ContextMenuStrip = Me.ContextMenuStrip
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        DataGridViewCellStyle2.Format = "N2"
        DataGridViewCellStyle2.NullValue = Nothing
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(105, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvProductos.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvProductos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvProductos.Location = New System.Drawing.Point(0, 0)
        Me.dgvProductos.Name = "dgvProductos"
        Me.dgvProductos.ReadOnly = True
        Me.dgvProductos.RowHeadersVisible = False
        Me.dgvProductos.RowHeadersWidth = 51
        Me.dgvProductos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvProductos.Size = New System.Drawing.Size(782, 293)
        Me.dgvProductos.TabIndex = 1
        '
        'colSelecc
        '
        Me.colSelecc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colSelecc.HeaderText = ""
        Me.colSelecc.Name = "colSelecc"
        Me.colSelecc.ReadOnly = True
        Me.colSelecc.Width = 5
        '
        'colEstadoVencido
        '
        Me.colEstadoVencido.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colEstadoVencido.DataPropertyName = "vStrEstadoVencimiento"
        Me.colEstadoVencido.HeaderText = "Estado"
        Me.colEstadoVencido.MinimumWidth = 6
        Me.colEstadoVencido.Name = "colEstadoVencido"
        Me.colEstadoVencido.ReadOnly = True
        Me.colEstadoVencido.Width = 70
        '
        'colCantidad
        '
        Me.colCantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCantidad.DataPropertyName = "cantidad"
        Me.colCantidad.HeaderText = "#"
        Me.colCantidad.Name = "colCantidad"
        Me.colCantidad.ReadOnly = True
        Me.colCantidad.Width = 41
        '
        'colVencimiento
        '
        Me.colVencimiento.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colVencimiento.DataPropertyName = "vencimiento"
        Me.colVencimiento.DefaultCellStyle.Format = "d"
        Me.colVencimiento.HeaderText = "Vencimiento"
        Me.colVencimiento.MinimumWidth = 6
        Me.colVencimiento.Name = "colVencimiento"
        Me.colVencimiento.ReadOnly = True
        Me.colVencimiento.Width = 101
        '
        'colCodBarra
        '
        Me.colCodBarra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCodBarra.DataPropertyName = "vStrCodBarra"
        Me.colCodBarra.HeaderText = "Cod. Barra"
        Me.colCodBarra.MinimumWidth = 6
        Me.colCodBarra.Name = "colCodBarra"
        Me.colCodBarra.ReadOnly = True
        Me.colCodBarra.Width = 95
        '
        'colDescripcion
        '
        Me.colDescripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colDescripcion.DataPropertyName = "vStrDescripcion"
        Me.colDescripcion.HeaderText = "Producto"
        Me.colDescripcion.MinimumWidth = 6
        Me.colDescripcion.Name = "colDescripcion"
        Me.colDescripcion.ReadOnly = True
        Me.colDescripcion.Width = 82
        '
        'colNroLote
        '
        Me.colNroLote.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colNroLote.DataPropertyName = "nro_lote"
        Me.colNroLote.HeaderText = "Nro. Lote"
        Me.colNroLote.Name = "colNroLote"
        Me.colNroLote.ReadOnly = True
        Me.colNroLote.Width = 84
        '
        'colDeposito
        '
        Me.colDeposito.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colDeposito.DataPropertyName = "vStrNombDeposito"
        Me.colDeposito.HeaderText = "Depósito"
        Me.colDeposito.Name = "colDeposito"
        Me.colDeposito.ReadOnly = True
        Me.colDeposito.Width = 82
        '
        'id
        '
        Me.id.DataPropertyName = "id"
        Me.id.HeaderText = "id"
        Me.id.MinimumWidth = 6
        Me.id.Name = "id"
        Me.id.ReadOnly = True
        Me.id.Visible = False
        Me.id.Width = 125
        '
        'colProductoLote
        '
        Me.colProductoLote.DataPropertyName = "vProductoLote"
        Me.colProductoLote.HeaderText = "ProductoLote"
        Me.colProductoLote.Name = "colProductoLote"
        Me.colProductoLote.ReadOnly = True
        Me.colProductoLote.Visible = False
        '
        'ContextMenuStrip
        '
        Me.ContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGenerarRemitoProveedor, Me.btnGenerarVenta, Me.btnDarDeBaja, Me.btnModificarFechaVencimiento, Me.btnQuitarDeDepositoVencidos})
        Me.ContextMenuStrip.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip.Size = New System.Drawing.Size(229, 114)
        '
        'btnGenerarRemitoProveedor
        '
        Me.btnGenerarRemitoProveedor.Name = "btnGenerarRemitoProveedor"
        Me.btnGenerarRemitoProveedor.Size = New System.Drawing.Size(228, 22)
        Me.btnGenerarRemitoProveedor.Text = "Generar Remito Proveedor"
        '
        'btnGenerarVenta
        '
        Me.btnGenerarVenta.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnFactura, Me.btnFacturaPrueba})
        Me.btnGenerarVenta.Name = "btnGenerarVenta"
        Me.btnGenerarVenta.Size = New System.Drawing.Size(228, 22)
        Me.btnGenerarVenta.Text = "Generar Venta"
        '
        'btnFactura
        '
        Me.btnFactura.Name = "btnFactura"
        Me.btnFactura.Size = New System.Drawing.Size(153, 22)
        Me.btnFactura.Text = "Factura"
        '
        'btnFacturaPrueba
        '
        Me.btnFacturaPrueba.Name = "btnFacturaPrueba"
        Me.btnFacturaPrueba.Size = New System.Drawing.Size(153, 22)
        Me.btnFacturaPrueba.Text = "Factura Prueba"
        '
        'btnDarDeBaja
        '
        Me.btnDarDeBaja.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBajaDeStock, Me.btnBajaDeStockPrueba})
        Me.btnDarDeBaja.Name = "btnDarDeBaja"
        Me.btnDarDeBaja.Size = New System.Drawing.Size(228, 22)
        Me.btnDarDeBaja.Text = "Dar de Baja"
        '
        'btnModificarFechaVencimiento
        '
        Me.btnModificarFechaVencimiento.Name = "btnModificarFechaVencimiento"
        Me.btnModificarFechaVencimiento.Size = New System.Drawing.Size(228, 22)
        Me.btnModificarFechaVencimiento.Text = "Modificar Fecha Vencimiento"
        '
        'btnQuitarDeDepositoVencidos
        '
        Me.btnQuitarDeDepositoVencidos.Name = "btnQuitarDeDepositoVencidos"
        Me.btnQuitarDeDepositoVencidos.Size = New System.Drawing.Size(228, 22)
        Me.btnQuitarDeDepositoVencidos.Text = "Quitar de Depósito Vencidos"
        '
        'tbcGeneral
        '
        Me.tbcGeneral.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbcGeneral.Controls.Add(Me.tbpActPreciosProgramados)
        Me.tbcGeneral.Location = New System.Drawing.Point(2, 1)
        Me.tbcGeneral.Name = "tbcGeneral"
        Me.tbcGeneral.SelectedIndex = 0
        Me.tbcGeneral.Size = New System.Drawing.Size(796, 448)
        Me.tbcGeneral.TabIndex = 0
        '
        'erpError
        '
        Me.erpError.ContainerControl = Me
        '
        'btnBajaDeStock
        '
        Me.btnBajaDeStock.Name = "btnBajaDeStock"
        Me.btnBajaDeStock.Size = New System.Drawing.Size(192, 22)
        Me.btnBajaDeStock.Text = "Baja de Stock"
        '
        'btnBajaDeStockPrueba
        '
        Me.btnBajaDeStockPrueba.Name = "btnBajaDeStockPrueba"
        Me.btnBajaDeStockPrueba.Size = New System.Drawing.Size(192, 22)
        Me.btnBajaDeStockPrueba.Text = "Baja de Stock (Prueba)"
        '
        'FrmAdmVencimientoProductos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.tbcGeneral)
        Me.Name = "FrmAdmVencimientoProductos"
        Me.Text = "FrmAdmVencimientoProductos"
        Me.tbpActPreciosProgramados.ResumeLayout(False)
        Me.spcTodo.Panel1.ResumeLayout(False)
        Me.spcTodo.Panel2.ResumeLayout(False)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.ResumeLayout(False)
        Me.gbxFiltros.ResumeLayout(False)
        Me.gbxFiltros.PerformLayout()
        Me.pnlFechas.ResumeLayout(False)
        Me.pnlFechas.PerformLayout()
        CType(Me.dgvProductos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip.ResumeLayout(False)
        Me.tbcGeneral.ResumeLayout(False)
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbpActPreciosProgramados As System.Windows.Forms.TabPage
    Friend WithEvents tbcGeneral As System.Windows.Forms.TabControl
    Friend WithEvents dgvProductos As System.Windows.Forms.DataGridView
    Friend WithEvents GridFinder1 As modFunciones.GridFinder
    Friend WithEvents spcTodo As System.Windows.Forms.SplitContainer
    Friend WithEvents gbxFiltros As System.Windows.Forms.GroupBox
    Friend WithEvents lblDesde As System.Windows.Forms.Label
    Friend WithEvents dtpDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblHasta As System.Windows.Forms.Label
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnGenerarRemitoProveedor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chbFechas As System.Windows.Forms.CheckBox
    Friend WithEvents pnlFechas As System.Windows.Forms.Panel
    Friend WithEvents btnGenerarVenta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnDarDeBaja As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnModificarFechaVencimiento As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnFactura As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnFacturaPrueba As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblDeposito As System.Windows.Forms.Label
    Friend WithEvents cbxDeposito As System.Windows.Forms.ComboBox
    Friend WithEvents erpError As System.Windows.Forms.ErrorProvider
    Friend WithEvents colSelecc As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colEstadoVencido As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCantidad As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colVencimiento As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCodBarra As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDescripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colNroLote As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDeposito As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents id As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProductoLote As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents rbtnNinguno As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnTodos As System.Windows.Forms.RadioButton
    Friend WithEvents btnQuitarDeDepositoVencidos As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnBajaDeStock As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnBajaDeStockPrueba As System.Windows.Forms.ToolStripMenuItem
End Class
