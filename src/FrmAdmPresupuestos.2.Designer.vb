<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAdmPresupuestos
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAdmPresupuestos))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tbcPestanias = New System.Windows.Forms.TabControl()
        Me.tbpPresupuestos = New System.Windows.Forms.TabPage()
        Me.spcPresupuestos = New System.Windows.Forms.SplitContainer()
        Me.gbxPresupuesto = New System.Windows.Forms.GroupBox()
        Me.dgvPresupuestos = New System.Windows.Forms.DataGridView()
        Me.colPendiente = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn24 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPresOrdenTrabajo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFormaPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSucursal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn25 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsPresupuesto = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificar = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnDuplicar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCargarFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.CargarFacturaPruebaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCargarPrefactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCargarPedido = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnReimprimirPresupuesto = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEnviarPorMailPresup = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnEliminarPresupuesto = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxPresupLinea = New System.Windows.Forms.GroupBox()
        Me.dgvPresLineas = New System.Windows.Forms.DataGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbxSucursal = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpHastaPresup = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtpDesdePresup = New System.Windows.Forms.DateTimePicker()
        Me.tsPresupuesto = New System.Windows.Forms.ToolStrip()
        Me.btnAgregarPresup = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnPresupNuevo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.colLinPendiente = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colCantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCodigo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBultos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbcPestanias.SuspendLayout()
        Me.tbpPresupuestos.SuspendLayout()
        CType(Me.spcPresupuestos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPresupuestos.Panel1.SuspendLayout()
        Me.spcPresupuestos.Panel2.SuspendLayout()
        Me.spcPresupuestos.SuspendLayout()
        Me.gbxPresupuesto.SuspendLayout()
        CType(Me.dgvPresupuestos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPresupuesto.SuspendLayout()
        Me.gbxPresupLinea.SuspendLayout()
        CType(Me.dgvPresLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.tsPresupuesto.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbcPestanias
        '
        Me.tbcPestanias.Controls.Add(Me.tbpPresupuestos)
        Me.tbcPestanias.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbcPestanias.Location = New System.Drawing.Point(0, 0)
        Me.tbcPestanias.Name = "tbcPestanias"
        Me.tbcPestanias.SelectedIndex = 0
        Me.tbcPestanias.Size = New System.Drawing.Size(815, 462)
        Me.tbcPestanias.TabIndex = 0
        '
        'tbpPresupuestos
        '
        Me.tbpPresupuestos.Controls.Add(Me.spcPresupuestos)
        Me.tbpPresupuestos.Controls.Add(Me.GroupBox1)
        Me.tbpPresupuestos.Location = New System.Drawing.Point(4, 22)
        Me.tbpPresupuestos.Name = "tbpPresupuestos"
        Me.tbpPresupuestos.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpPresupuestos.Size = New System.Drawing.Size(807, 436)
        Me.tbpPresupuestos.TabIndex = 0
        Me.tbpPresupuestos.Text = "Presupuestos"
        Me.tbpPresupuestos.UseVisualStyleBackColor = True
        '
        'spcPresupuestos
        '
        Me.spcPresupuestos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.spcPresupuestos.Location = New System.Drawing.Point(11, 58)
        Me.spcPresupuestos.Name = "spcPresupuestos"
        Me.spcPresupuestos.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPresupuestos.Panel1
        '
        Me.spcPresupuestos.Panel1.Controls.Add(Me.gbxPresupuesto)
        '
        'spcPresupuestos.Panel2
        '
        Me.spcPresupuestos.Panel2.Controls.Add(Me.gbxPresupLinea)
        Me.spcPresupuestos.Size = New System.Drawing.Size(786, 370)
        Me.spcPresupuestos.SplitterDistance = 198
        Me.spcPresupuestos.SplitterWidth = 8
        Me.spcPresupuestos.TabIndex = 66
        '
        'gbxPresupuesto
        '
        Me.gbxPresupuesto.Controls.Add(Me.dgvPresupuestos)
        Me.gbxPresupuesto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxPresupuesto.Location = New System.Drawing.Point(0, 0)
        Me.gbxPresupuesto.Name = "gbxPresupuesto"
        Me.gbxPresupuesto.Size = New System.Drawing.Size(786, 198)
        Me.gbxPresupuesto.TabIndex = 1
        Me.gbxPresupuesto.TabStop = False
        Me.gbxPresupuesto.Text = "Presupuestos"
        '
        'dgvPresupuestos
        '
        Me.dgvPresupuestos.AllowUserToAddRows = False
        Me.dgvPresupuestos.AllowUserToDeleteRows = False
        Me.dgvPresupuestos.AllowUserToOrderColumns = True
        Me.dgvPresupuestos.AllowUserToResizeRows = False
        Me.dgvPresupuestos.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvPresupuestos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPresupuestos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPendiente, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn6, Me.colCliente, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn24, Me.colPresOrdenTrabajo, Me.colFormaPago, Me.colSucursal, Me.DataGridViewTextBoxColumn25})
        Me.dgvPresupuestos.ContextMenuStrip = Me.cmsPresupuesto
        Me.dgvPresupuestos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPresupuestos.Location = New System.Drawing.Point(3, 16)
        Me.dgvPresupuestos.MultiSelect = False
        Me.dgvPresupuestos.Name = "dgvPresupuestos"
        Me.dgvPresupuestos.ReadOnly = True
        Me.dgvPresupuestos.RowHeadersVisible = False
        Me.dgvPresupuestos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPresupuestos.Size = New System.Drawing.Size(780, 179)
        Me.dgvPresupuestos.TabIndex = 15
        '
        'colPendiente
        '
        Me.colPendiente.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colPendiente.HeaderText = ""
        Me.colPendiente.Name = "colPendiente"
        Me.colPendiente.ReadOnly = True
        Me.colPendiente.Width = 20
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "fechahora"
        DataGridViewCellStyle1.Format = "g"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.DataGridViewTextBoxColumn3.DefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridViewTextBoxColumn3.HeaderText = "Fecha"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Width = 62
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn6.DataPropertyName = "nro_presupuesto"
        Me.DataGridViewTextBoxColumn6.HeaderText = "Número"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.Width = 69
        '
        'colCliente
        '
        Me.colCliente.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCliente.DataPropertyName = "vCliente"
        Me.colCliente.HeaderText = "Cliente"
        Me.colCliente.Name = "colCliente"
        Me.colCliente.ReadOnly = True
        Me.colCliente.Width = 64
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn7.DataPropertyName = "vPrecioTotal"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.Format = "C2"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.DataGridViewTextBoxColumn7.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewTextBoxColumn7.HeaderText = "Total"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.Width = 56
        '
        'DataGridViewTextBoxColumn24
        '
        Me.DataGridViewTextBoxColumn24.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn24.DataPropertyName = "vUsuario"
        Me.DataGridViewTextBoxColumn24.HeaderText = "Vendedor"
        Me.DataGridViewTextBoxColumn24.Name = "DataGridViewTextBoxColumn24"
        Me.DataGridViewTextBoxColumn24.ReadOnly = True
        Me.DataGridViewTextBoxColumn24.Width = 78
        '
        'colPresOrdenTrabajo
        '
        Me.colPresOrdenTrabajo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colPresOrdenTrabajo.DataPropertyName = "vOrdenesTrabajoNro"
        Me.colPresOrdenTrabajo.HeaderText = "Orden de Trabajo"
        Me.colPresOrdenTrabajo.Name = "colPresOrdenTrabajo"
        Me.colPresOrdenTrabajo.ReadOnly = True
        Me.colPresOrdenTrabajo.Width = 115
        '
        'colFormaPago
        '
        Me.colFormaPago.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colFormaPago.DataPropertyName = "vFormaPago"
        Me.colFormaPago.HeaderText = "Forma de Pago"
        Me.colFormaPago.Name = "colFormaPago"
        Me.colFormaPago.ReadOnly = True
        Me.colFormaPago.Width = 104
        '
        'colSucursal
        '
        Me.colSucursal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colSucursal.DataPropertyName = "vSucursal"
        Me.colSucursal.HeaderText = "Sucursal"
        Me.colSucursal.Name = "colSucursal"
        Me.colSucursal.ReadOnly = True
        Me.colSucursal.Width = 73
        '
        'DataGridViewTextBoxColumn25
        '
        Me.DataGridViewTextBoxColumn25.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn25.DataPropertyName = "observaciones"
        Me.DataGridViewTextBoxColumn25.HeaderText = "Observación"
        Me.DataGridViewTextBoxColumn25.Name = "DataGridViewTextBoxColumn25"
        Me.DataGridViewTextBoxColumn25.ReadOnly = True
        Me.DataGridViewTextBoxColumn25.Width = 92
        '
        'cmsPresupuesto
        '
        Me.cmsPresupuesto.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificar, Me.btnDuplicar, Me.ToolStripSeparator1, Me.btnCargarFactura, Me.CargarFacturaPruebaToolStripMenuItem, Me.btnCargarPrefactura, Me.btnCargarPedido, Me.ToolStripSeparator2, Me.btnReimprimirPresupuesto, Me.btnEnviarPorMailPresup, Me.ToolStripSeparator3, Me.btnEliminarPresupuesto})
        Me.cmsPresupuesto.Name = "cmsReimprimirPresup"
        Me.cmsPresupuesto.Size = New System.Drawing.Size(192, 192)
        '
        'btnModificar
        '
        Me.btnModificar.Image = CType(resources.GetObject("btnModificar.Image"), System.Drawing.Image)
        Me.btnModificar.Name = "btnModificar"
        Me.btnModificar.Size = New System.Drawing.Size(191, 22)
        Me.btnModificar.Text = "Modificar"
        '
        'btnDuplicar
        '
        Me.btnDuplicar.Image = CType(resources.GetObject("btnDuplicar.Image"), System.Drawing.Image)
        Me.btnDuplicar.Name = "btnDuplicar"
        Me.btnDuplicar.Size = New System.Drawing.Size(191, 22)
        Me.btnDuplicar.Text = "Duplicar"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(188, 6)
        '
        'btnCargarFactura
        '
        Me.btnCargarFactura.Name = "btnCargarFactura"
        Me.btnCargarFactura.Size = New System.Drawing.Size(191, 22)
        Me.btnCargarFactura.Text = "Cargar Factura"
        '
        'CargarFacturaPruebaToolStripMenuItem
        '
        Me.CargarFacturaPruebaToolStripMenuItem.Name = "CargarFacturaPruebaToolStripMenuItem"
        Me.CargarFacturaPruebaToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.CargarFacturaPruebaToolStripMenuItem.Text = "Cargar Factura Prueba"
        '
        'btnCargarPrefactura
        '
        Me.btnCargarPrefactura.Name = "btnCargarPrefactura"
        Me.btnCargarPrefactura.Size = New System.Drawing.Size(191, 22)
        Me.btnCargarPrefactura.Text = "Cargar Prefactura"
        '
        'btnCargarPedido
        '
        Me.btnCargarPedido.AccessibleName = "Cargar pedido"
        Me.btnCargarPedido.Name = "btnCargarPedido"
        Me.btnCargarPedido.Size = New System.Drawing.Size(191, 22)
        Me.btnCargarPedido.Text = "Cargar Pedido"
        Me.btnCargarPedido.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(188, 6)
        '
        'btnReimprimirPresupuesto
        '
        Me.btnReimprimirPresupuesto.Image = CType(resources.GetObject("btnReimprimirPresupuesto.Image"), System.Drawing.Image)
        Me.btnReimprimirPresupuesto.Name = "btnReimprimirPresupuesto"
        Me.btnReimprimirPresupuesto.Size = New System.Drawing.Size(191, 22)
        Me.btnReimprimirPresupuesto.Text = "Reimprimir"
        '
        'btnEnviarPorMailPresup
        '
        Me.btnEnviarPorMailPresup.Name = "btnEnviarPorMailPresup"
        Me.btnEnviarPorMailPresup.Size = New System.Drawing.Size(191, 22)
        Me.btnEnviarPorMailPresup.Text = "Enviar por Mail"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(188, 6)
        '
        'btnEliminarPresupuesto
        '
        Me.btnEliminarPresupuesto.Image = My.Resources.Resources.cross
        Me.btnEliminarPresupuesto.Name = "btnEliminarPresupuesto"
        Me.btnEliminarPresupuesto.Size = New System.Drawing.Size(191, 22)
        Me.btnEliminarPresupuesto.Text = "Eliminar"
        '
        'gbxPresupLinea
        '
        Me.gbxPresupLinea.Controls.Add(Me.dgvPresLineas)
        Me.gbxPresupLinea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxPresupLinea.Location = New System.Drawing.Point(0, 0)
        Me.gbxPresupLinea.Name = "gbxPresupLinea"
        Me.gbxPresupLinea.Size = New System.Drawing.Size(786, 164)
        Me.gbxPresupLinea.TabIndex = 1
        Me.gbxPresupLinea.TabStop = False
        Me.gbxPresupLinea.Text = "Detalle del Presupuesto"
        '
        'dgvPresLineas
        '
        Me.dgvPresLineas.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.dgvPresLineas.AllowUserToAddRows = False
        Me.dgvPresLineas.AllowUserToDeleteRows = False
        Me.dgvPresLineas.AllowUserToOrderColumns = True
        Me.dgvPresLineas.AllowUserToResizeRows = False
        Me.dgvPresLineas.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvPresLineas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPresLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLinPendiente, Me.colCantidad, Me.colCodigo, Me.DataGridViewTextBoxColumn10, Me.colBultos, Me.DataGridViewTextBoxColumn11, Me.DataGridViewTextBoxColumn13, Me.DataGridViewTextBoxColumn12})
        Me.dgvPresLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPresLineas.Location = New System.Drawing.Point(3, 16)
        Me.dgvPresLineas.MultiSelect = False
        Me.dgvPresLineas.Name = "dgvPresLineas"
        Me.dgvPresLineas.ReadOnly = True
        Me.dgvPresLineas.RowHeadersVisible = False
        Me.dgvPresLineas.RowTemplate.Height = 24
        Me.dgvPresLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPresLineas.Size = New System.Drawing.Size(780, 145)
        Me.dgvPresLineas.TabIndex = 45
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cbxSucursal)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.btnBuscar)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.dtpHastaPresup)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.dtpDesdePresup)
        Me.GroupBox1.Controls.Add(Me.tsPresupuesto)
        Me.GroupBox1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(11, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(786, 46)
        Me.GroupBox1.TabIndex = 65
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Buscar"
        '
        'cbxSucursal
        '
        Me.cbxSucursal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSucursal.FormattingEnabled = True
        Me.cbxSucursal.Location = New System.Drawing.Point(397, 17)
        Me.cbxSucursal.Name = "cbxSucursal"
        Me.cbxSucursal.Size = New System.Drawing.Size(105, 21)
        Me.cbxSucursal.TabIndex = 178
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(330, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 177
        Me.Label3.Text = "Sucursal:"
        '
        'btnBuscar
        '
        Me.btnBuscar.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscar.ForeColor = System.Drawing.Color.Black
        Me.btnBuscar.Image = CType(resources.GetObject("btnBuscar.Image"), System.Drawing.Image)
        Me.btnBuscar.Location = New System.Drawing.Point(508, 13)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(28, 28)
        Me.btnBuscar.TabIndex = 174
        Me.btnBuscar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnBuscar, "Refrescar (F3)")
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(174, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 172
        Me.Label1.Text = "Hasta:"
        '
        'dtpHastaPresup
        '
        Me.dtpHastaPresup.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHastaPresup.Location = New System.Drawing.Point(224, 17)
        Me.dtpHastaPresup.Name = "dtpHastaPresup"
        Me.dtpHastaPresup.Size = New System.Drawing.Size(98, 21)
        Me.dtpHastaPresup.TabIndex = 171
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
        'dtpDesdePresup
        '
        Me.dtpDesdePresup.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesdePresup.Location = New System.Drawing.Point(70, 17)
        Me.dtpDesdePresup.Name = "dtpDesdePresup"
        Me.dtpDesdePresup.Size = New System.Drawing.Size(98, 21)
        Me.dtpDesdePresup.TabIndex = 169
        '
        'tsPresupuesto
        '
        Me.tsPresupuesto.Dock = System.Windows.Forms.DockStyle.None
        Me.tsPresupuesto.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAgregarPresup})
        Me.tsPresupuesto.Location = New System.Drawing.Point(549, 14)
        Me.tsPresupuesto.Name = "tsPresupuesto"
        Me.tsPresupuesto.Size = New System.Drawing.Size(90, 25)
        Me.tsPresupuesto.TabIndex = 173
        Me.tsPresupuesto.Text = "ToolStrip1"
        '
        'btnAgregarPresup
        '
        Me.btnAgregarPresup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnPresupNuevo})
        Me.btnAgregarPresup.Image = CType(resources.GetObject("btnAgregarPresup.Image"), System.Drawing.Image)
        Me.btnAgregarPresup.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAgregarPresup.Name = "btnAgregarPresup"
        Me.btnAgregarPresup.Size = New System.Drawing.Size(78, 22)
        Me.btnAgregarPresup.Text = "Agregar"
        '
        'btnPresupNuevo
        '
        Me.btnPresupNuevo.Name = "btnPresupNuevo"
        Me.btnPresupNuevo.Size = New System.Drawing.Size(139, 22)
        Me.btnPresupNuevo.Text = "Presupuesto"
        '
        'colLinPendiente
        '
        Me.colLinPendiente.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.colLinPendiente.HeaderText = ""
        Me.colLinPendiente.Name = "colLinPendiente"
        Me.colLinPendiente.ReadOnly = True
        Me.colLinPendiente.Width = 20
        '
        'colCantidad
        '
        Me.colCantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCantidad.DataPropertyName = "cantidad"
        DataGridViewCellStyle3.Format = "N2"
        DataGridViewCellStyle3.NullValue = Nothing
        Me.colCantidad.DefaultCellStyle = DataGridViewCellStyle3
        Me.colCantidad.HeaderText = "#"
        Me.colCantidad.Name = "colCantidad"
        Me.colCantidad.ReadOnly = True
        Me.colCantidad.Width = 39
        '
        'colCodigo
        '
        Me.colCodigo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCodigo.DataPropertyName = "v_Codigo"
        Me.colCodigo.HeaderText = "Código"
        Me.colCodigo.Name = "colCodigo"
        Me.colCodigo.ReadOnly = True
        Me.colCodigo.Width = 65
        '
        'DataGridViewTextBoxColumn10
        '
        Me.DataGridViewTextBoxColumn10.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn10.DataPropertyName = "vDescripcionAmbas"
        Me.DataGridViewTextBoxColumn10.HeaderText = "Descripción"
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        Me.DataGridViewTextBoxColumn10.ReadOnly = True
        Me.DataGridViewTextBoxColumn10.Width = 88
        '
        'colBultos
        '
        Me.colBultos.DataPropertyName = "vCantBultos"
        DataGridViewCellStyle4.Format = "N2"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.colBultos.DefaultCellStyle = DataGridViewCellStyle4
        Me.colBultos.HeaderText = "Bultos"
        Me.colBultos.Name = "colBultos"
        Me.colBultos.ReadOnly = True
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn11.DataPropertyName = "precio"
        DataGridViewCellStyle5.Format = "C2"
        Me.DataGridViewTextBoxColumn11.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridViewTextBoxColumn11.HeaderText = "P.U. c/IVA"
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.ReadOnly = True
        Me.DataGridViewTextBoxColumn11.Width = 84
        '
        'DataGridViewTextBoxColumn13
        '
        Me.DataGridViewTextBoxColumn13.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn13.DataPropertyName = "vDescuentoUnitario"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Format = "C2"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.DataGridViewTextBoxColumn13.DefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridViewTextBoxColumn13.HeaderText = "Desc/Rec"
        Me.DataGridViewTextBoxColumn13.Name = "DataGridViewTextBoxColumn13"
        Me.DataGridViewTextBoxColumn13.ReadOnly = True
        Me.DataGridViewTextBoxColumn13.Width = 82
        '
        'DataGridViewTextBoxColumn12
        '
        Me.DataGridViewTextBoxColumn12.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn12.DataPropertyName = "vTotalLinea"
        DataGridViewCellStyle7.Format = "C2"
        Me.DataGridViewTextBoxColumn12.DefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridViewTextBoxColumn12.HeaderText = "Sub Total"
        Me.DataGridViewTextBoxColumn12.Name = "DataGridViewTextBoxColumn12"
        Me.DataGridViewTextBoxColumn12.ReadOnly = True
        Me.DataGridViewTextBoxColumn12.Width = 78
        '
        'FrmAdmPresupuestos
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.ClientSize = New System.Drawing.Size(815, 462)
        Me.Controls.Add(Me.tbcPestanias)
        Me.KeyPreview = True
        Me.Name = "FrmAdmPresupuestos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Presupuestos"
        Me.tbcPestanias.ResumeLayout(False)
        Me.tbpPresupuestos.ResumeLayout(False)
        Me.spcPresupuestos.Panel1.ResumeLayout(False)
        Me.spcPresupuestos.Panel2.ResumeLayout(False)
        CType(Me.spcPresupuestos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPresupuestos.ResumeLayout(False)
        Me.gbxPresupuesto.ResumeLayout(False)
        CType(Me.dgvPresupuestos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPresupuesto.ResumeLayout(False)
        Me.gbxPresupLinea.ResumeLayout(False)
        CType(Me.dgvPresLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tsPresupuesto.ResumeLayout(False)
        Me.tsPresupuesto.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
