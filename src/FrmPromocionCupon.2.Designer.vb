<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPromocionCupon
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPromocionCupon))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.spcTodo = New System.Windows.Forms.SplitContainer()
        Me.gbxBuscar = New System.Windows.Forms.GroupBox()
        Me.dtpVigente = New System.Windows.Forms.DateTimePicker()
        Me.chkVigentes = New System.Windows.Forms.CheckBox()
        Me.cbxBusBaja = New System.Windows.Forms.ComboBox()
        Me.lblMostrar = New System.Windows.Forms.Label()
        Me.txtBusTexto = New System.Windows.Forms.TextBox()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.lblBuscar = New System.Windows.Forms.Label()
        Me.spcAbajo = New System.Windows.Forms.SplitContainer()
        Me.tsPromocion = New System.Windows.Forms.ToolStrip()
        Me.btnPromNueva = New System.Windows.Forms.ToolStripButton()
        Me.btnPromModificar = New System.Windows.Forms.ToolStripButton()
        Me.btnPromBaja = New System.Windows.Forms.ToolStripButton()
        Me.btnPromGuardar = New System.Windows.Forms.ToolStripButton()
        Me.btnPromCancelar = New System.Windows.Forms.ToolStripButton()
        Me.spcPromociones = New System.Windows.Forms.SplitContainer()
        Me.gbxPromocion = New System.Windows.Forms.GroupBox()
        Me.lblPromSinFin = New System.Windows.Forms.Label()
        Me.lblPromDescripcion = New System.Windows.Forms.Label()
        Me.chkHasta = New System.Windows.Forms.CheckBox()
        Me.txtPromDescripción = New System.Windows.Forms.TextBox()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dgvPromociones = New System.Windows.Forms.DataGridView()
        Me.colPromoDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromoDesde = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromHasta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromBaja = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblTitPromocion = New System.Windows.Forms.Label()
        Me.spcLineas = New System.Windows.Forms.SplitContainer()
        Me.gbxLineas = New System.Windows.Forms.GroupBox()
        Me.lblLeyendaCli = New System.Windows.Forms.Label()
        Me.dgvClientes = New System.Windows.Forms.DataGridView()
        Me.colCliApeYNom = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCliDni = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCliUsuario = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsClientes = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnCliQuitar = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxLimites = New System.Windows.Forms.GroupBox()
        Me.lblCantUsoPorCli = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtTope = New System.Windows.Forms.TextBox()
        Me.txtCantUsoPorCli = New System.Windows.Forms.TextBox()
        Me.txtCantUsoTotal = New System.Windows.Forms.TextBox()
        Me.cbxTipoDescuento = New System.Windows.Forms.ComboBox()
        Me.lblPorcentaje = New System.Windows.Forms.Label()
        Me.lblPesos = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDescuento = New System.Windows.Forms.TextBox()
        Me.txtCodigo = New System.Windows.Forms.TextBox()
        Me.btnAgregarCliente = New System.Windows.Forms.Button()
        Me.lblLeyendaLinea = New System.Windows.Forms.Label()
        Me.lklVerClientes = New System.Windows.Forms.LinkLabel()
        Me.spcLineasClientes = New System.Windows.Forms.SplitContainer()
        Me.dgvLineas = New System.Windows.Forms.DataGridView()
        Me.colLinCodProd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinvDescuentoTipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEntCantCli = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinDescMac = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinUsoTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinUsoCli = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsLineas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnLinModificar = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnLinQuitar = New System.Windows.Forms.ToolStripMenuItem()
        Me.dgvClientesPromo = New System.Windows.Forms.DataGridView()
        Me.colCliPromApeYNom = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spcBotonesLineas = New System.Windows.Forms.SplitContainer()
        Me.btnLineaNueva = New System.Windows.Forms.Button()
        Me.btnLineaConfirmar = New System.Windows.Forms.Button()
        Me.btnLineaCancelar = New System.Windows.Forms.Button()
        Me.lblTitLineas = New System.Windows.Forms.Label()
        Me.tmrLeyenda = New System.Windows.Forms.Timer(Me.components)
        Me.ttpInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcTodo.Panel1.SuspendLayout()
        Me.spcTodo.Panel2.SuspendLayout()
        Me.spcTodo.SuspendLayout()
        Me.gbxBuscar.SuspendLayout()
        CType(Me.spcAbajo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcAbajo.Panel1.SuspendLayout()
        Me.spcAbajo.Panel2.SuspendLayout()
        Me.spcAbajo.SuspendLayout()
        Me.tsPromocion.SuspendLayout()
        CType(Me.spcPromociones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPromociones.Panel1.SuspendLayout()
        Me.spcPromociones.Panel2.SuspendLayout()
        Me.spcPromociones.SuspendLayout()
        Me.gbxPromocion.SuspendLayout()
        CType(Me.dgvPromociones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcLineas.Panel1.SuspendLayout()
        Me.spcLineas.Panel2.SuspendLayout()
        Me.spcLineas.SuspendLayout()
        Me.gbxLineas.SuspendLayout()
        CType(Me.dgvClientes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsClientes.SuspendLayout()
        Me.gbxLimites.SuspendLayout()
        CType(Me.spcLineasClientes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcLineasClientes.Panel1.SuspendLayout()
        Me.spcLineasClientes.Panel2.SuspendLayout()
        Me.spcLineasClientes.SuspendLayout()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLineas.SuspendLayout()
        CType(Me.dgvClientesPromo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcBotonesLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcBotonesLineas.Panel1.SuspendLayout()
        Me.spcBotonesLineas.Panel2.SuspendLayout()
        Me.spcBotonesLineas.SuspendLayout()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'spcTodo
        '
        Me.spcTodo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcTodo.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcTodo.IsSplitterFixed = True
        Me.spcTodo.Location = New System.Drawing.Point(0, 0)
        Me.spcTodo.Name = "spcTodo"
        Me.spcTodo.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcTodo.Panel1
        '
        Me.spcTodo.Panel1.Controls.Add(Me.gbxBuscar)
        '
        'spcTodo.Panel2
        '
        Me.spcTodo.Panel2.Controls.Add(Me.spcAbajo)
        Me.spcTodo.Size = New System.Drawing.Size(800, 450)
        Me.spcTodo.SplitterWidth = 8
        Me.spcTodo.TabIndex = 0
        '
        'gbxBuscar
        '
        Me.gbxBuscar.Controls.Add(Me.dtpVigente)
        Me.gbxBuscar.Controls.Add(Me.chkVigentes)
        Me.gbxBuscar.Controls.Add(Me.cbxBusBaja)
        Me.gbxBuscar.Controls.Add(Me.lblMostrar)
        Me.gbxBuscar.Controls.Add(Me.txtBusTexto)
        Me.gbxBuscar.Controls.Add(Me.btnBuscar)
        Me.gbxBuscar.Controls.Add(Me.lblBuscar)
        Me.gbxBuscar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxBuscar.Location = New System.Drawing.Point(0, 0)
        Me.gbxBuscar.Name = "gbxBuscar"
        Me.gbxBuscar.Size = New System.Drawing.Size(800, 50)
        Me.gbxBuscar.TabIndex = 0
        Me.gbxBuscar.TabStop = False
        Me.gbxBuscar.Text = "Buscar"
        '
        'dtpVigente
        '
        Me.dtpVigente.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpVigente.Location = New System.Drawing.Point(415, 19)
        Me.dtpVigente.Margin = New System.Windows.Forms.Padding(2)
        Me.dtpVigente.Name = "dtpVigente"
        Me.dtpVigente.Size = New System.Drawing.Size(109, 20)
        Me.dtpVigente.TabIndex = 6
        '
        'chkVigentes
        '
        Me.chkVigentes.AutoSize = True
        Me.chkVigentes.Checked = True
        Me.chkVigentes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVigentes.Location = New System.Drawing.Point(333, 21)
        Me.chkVigentes.Margin = New System.Windows.Forms.Padding(2)
        Me.chkVigentes.Name = "chkVigentes"
        Me.chkVigentes.Size = New System.Drawing.Size(81, 17)
        Me.chkVigentes.TabIndex = 5
        Me.chkVigentes.Text = "Vigentes al:"
        Me.chkVigentes.UseVisualStyleBackColor = True
        '
        'cbxBusBaja
        '
        Me.cbxBusBaja.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxBusBaja.FormattingEnabled = True
        Me.cbxBusBaja.Location = New System.Drawing.Point(581, 19)
        Me.cbxBusBaja.Name = "cbxBusBaja"
        Me.cbxBusBaja.Size = New System.Drawing.Size(121, 21)
        Me.cbxBusBaja.TabIndex = 7
        '
        'lblMostrar
        '
        Me.lblMostrar.AutoSize = True
        Me.lblMostrar.Location = New System.Drawing.Point(531, 23)
        Me.lblMostrar.Name = "lblMostrar"
        Me.lblMostrar.Size = New System.Drawing.Size(45, 13)
        Me.lblMostrar.TabIndex = 8
        Me.lblMostrar.Text = "Mostrar:"
        '
        'txtBusTexto
        '
        Me.txtBusTexto.Location = New System.Drawing.Point(84, 19)
        Me.txtBusTexto.Name = "txtBusTexto"
        Me.txtBusTexto.Size = New System.Drawing.Size(244, 20)
        Me.txtBusTexto.TabIndex = 1
        '
        'btnBuscar
        '
        Me.btnBuscar.Location = New System.Drawing.Point(706, 18)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(88, 23)
        Me.btnBuscar.TabIndex = 0
        Me.btnBuscar.Text = "Buscar"
        Me.btnBuscar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'lblBuscar
        '
        Me.lblBuscar.AutoSize = True
        Me.lblBuscar.Location = New System.Drawing.Point(35, 23)
        Me.lblBuscar.Name = "lblBuscar"
        Me.lblBuscar.Size = New System.Drawing.Size(43, 13)
        Me.lblBuscar.TabIndex = 4
        Me.lblBuscar.Text = "Buscar:"
        Me.ttpInfo.SetToolTip(Me.lblBuscar, "Busca por: Descripción, producto, y descuento.")
        '
        'spcAbajo
        '
        Me.spcAbajo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcAbajo.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcAbajo.Location = New System.Drawing.Point(0, 0)
        Me.spcAbajo.Name = "spcAbajo"
        '
        'spcAbajo.Panel1
        '
        Me.spcAbajo.Panel1.Controls.Add(Me.tsPromocion)
        Me.spcAbajo.Panel1.Controls.Add(Me.spcPromociones)
        Me.spcAbajo.Panel1.Controls.Add(Me.lblTitPromocion)
        '
        'spcAbajo.Panel2
        '
        Me.spcAbajo.Panel2.Controls.Add(Me.spcLineas)
        Me.spcAbajo.Panel2.Controls.Add(Me.lblTitLineas)
        Me.spcAbajo.Size = New System.Drawing.Size(800, 392)
        Me.spcAbajo.SplitterDistance = 386
        Me.spcAbajo.SplitterWidth = 5
        Me.spcAbajo.TabIndex = 0
        '
        'tsPromocion
        '
        Me.tsPromocion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tsPromocion.AutoSize = False
        Me.tsPromocion.Dock = System.Windows.Forms.DockStyle.None
        Me.tsPromocion.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsPromocion.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnPromNueva, Me.btnPromModificar, Me.btnPromBaja, Me.btnPromGuardar, Me.btnPromCancelar})
        Me.tsPromocion.Location = New System.Drawing.Point(4, 25)
        Me.tsPromocion.Name = "tsPromocion"
        Me.tsPromocion.Size = New System.Drawing.Size(380, 25)
        Me.tsPromocion.TabIndex = 7
        Me.tsPromocion.Text = "ToolStrip1"
        '
        'btnPromNueva
        '
        Me.btnPromNueva.Image = CType(resources.GetObject("btnPromNueva.Image"), System.Drawing.Image)
        Me.btnPromNueva.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPromNueva.Name = "btnPromNueva"
        Me.btnPromNueva.Size = New System.Drawing.Size(61, 22)
        Me.btnPromNueva.Text = "Nueva"
        '
        'btnPromModificar
        '
        Me.btnPromModificar.Image = CType(resources.GetObject("btnPromModificar.Image"), System.Drawing.Image)
        Me.btnPromModificar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPromModificar.Name = "btnPromModificar"
        Me.btnPromModificar.Size = New System.Drawing.Size(78, 22)
        Me.btnPromModificar.Text = "Modificar"
        '
        'btnPromBaja
        '
        Me.btnPromBaja.Image = CType(resources.GetObject("btnPromBaja.Image"), System.Drawing.Image)
        Me.btnPromBaja.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPromBaja.Name = "btnPromBaja"
        Me.btnPromBaja.Size = New System.Drawing.Size(86, 22)
        Me.btnPromBaja.Text = "Dar de Baja"
        '
        'btnPromGuardar
        '
        Me.btnPromGuardar.Image = CType(resources.GetObject("btnPromGuardar.Image"), System.Drawing.Image)
        Me.btnPromGuardar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPromGuardar.Name = "btnPromGuardar"
        Me.btnPromGuardar.Size = New System.Drawing.Size(69, 22)
        Me.btnPromGuardar.Text = "Guardar"
        '
        'btnPromCancelar
        '
        Me.btnPromCancelar.Image = CType(resources.GetObject("btnPromCancelar.Image"), System.Drawing.Image)
        Me.btnPromCancelar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPromCancelar.Name = "btnPromCancelar"
        Me.btnPromCancelar.Size = New System.Drawing.Size(73, 22)
        Me.btnPromCancelar.Text = "Cancelar"
        '
        'spcPromociones
        '
        Me.spcPromociones.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcPromociones.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcPromociones.IsSplitterFixed = True
        Me.spcPromociones.Location = New System.Drawing.Point(3, 53)
        Me.spcPromociones.Name = "spcPromociones"
        Me.spcPromociones.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPromociones.Panel1
        '
        Me.spcPromociones.Panel1.Controls.Add(Me.gbxPromocion)
        '
        'spcPromociones.Panel2
        '
        Me.spcPromociones.Panel2.Controls.Add(Me.dgvPromociones)
        Me.spcPromociones.Size = New System.Drawing.Size(380, 336)
        Me.spcPromociones.SplitterDistance = 72
        Me.spcPromociones.SplitterWidth = 8
        Me.spcPromociones.TabIndex = 6
        '
        'gbxPromocion
        '
        Me.gbxPromocion.Controls.Add(Me.lblPromSinFin)
        Me.gbxPromocion.Controls.Add(Me.lblPromDescripcion)
        Me.gbxPromocion.Controls.Add(Me.chkHasta)
        Me.gbxPromocion.Controls.Add(Me.txtPromDescripción)
        Me.gbxPromocion.Controls.Add(Me.dtpHasta)
        Me.gbxPromocion.Controls.Add(Me.Label1)
        Me.gbxPromocion.Controls.Add(Me.dtpDesde)
        Me.gbxPromocion.Controls.Add(Me.Label3)
        Me.gbxPromocion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxPromocion.Location = New System.Drawing.Point(0, 0)
        Me.gbxPromocion.Name = "gbxPromocion"
        Me.gbxPromocion.Size = New System.Drawing.Size(380, 72)
        Me.gbxPromocion.TabIndex = 2
        Me.gbxPromocion.TabStop = False
        Me.gbxPromocion.Text = "Nueva Promoción"
        '
        'lblPromSinFin
        '
        Me.lblPromSinFin.AutoSize = True
        Me.lblPromSinFin.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPromSinFin.Location = New System.Drawing.Point(257, 24)
        Me.lblPromSinFin.Name = "lblPromSinFin"
        Me.lblPromSinFin.Size = New System.Drawing.Size(107, 15)
        Me.lblPromSinFin.TabIndex = 4
        Me.lblPromSinFin.Text = "Sin fecha de fin"
        Me.lblPromSinFin.Visible = False
        '
        'lblPromDescripcion
        '
        Me.lblPromDescripcion.AutoSize = True
        Me.lblPromDescripcion.Location = New System.Drawing.Point(6, 21)
        Me.lblPromDescripcion.Name = "lblPromDescripcion"
        Me.lblPromDescripcion.Size = New System.Drawing.Size(66, 13)
        Me.lblPromDescripcion.TabIndex = 4
        Me.lblPromDescripcion.Text = "Descripción:"
        '
        'chkHasta
        '
        Me.chkHasta.AutoSize = True
        Me.chkHasta.Location = New System.Drawing.Point(194, 25)
        Me.chkHasta.Name = "chkHasta"
        Me.chkHasta.Size = New System.Drawing.Size(57, 17)
        Me.chkHasta.TabIndex = 7
        Me.chkHasta.Text = "Hasta:"
        Me.chkHasta.UseVisualStyleBackColor = True
        Me.chkHasta.Visible = False
        '
        'txtPromDescripción
        '
        Me.txtPromDescripción.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPromDescripción.Location = New System.Drawing.Point(78, 18)
        Me.txtPromDescripción.Name = "txtPromDescripción"
        Me.txtPromDescripción.Size = New System.Drawing.Size(285, 20)
        Me.txtPromDescripción.TabIndex = 0
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHasta.Location = New System.Drawing.Point(260, 44)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(101, 20)
        Me.dtpHasta.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(31, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Desde:"
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesde.Location = New System.Drawing.Point(78, 44)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(112, 20)
        Me.dtpDesde.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(213, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Hasta:"
        '
        'dgvPromociones
        '
        Me.dgvPromociones.AllowUserToAddRows = False
        Me.dgvPromociones.AllowUserToDeleteRows = False
        Me.dgvPromociones.AllowUserToResizeRows = False
        Me.dgvPromociones.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPromociones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPromociones.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPromoDescripcion, Me.colPromoDesde, Me.colPromHasta, Me.colPromBaja})
        Me.dgvPromociones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPromociones.Location = New System.Drawing.Point(0, 0)
        Me.dgvPromociones.Name = "dgvPromociones"
        Me.dgvPromociones.ReadOnly = True
        Me.dgvPromociones.RowHeadersVisible = False
        Me.dgvPromociones.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPromociones.Size = New System.Drawing.Size(380, 256)
        Me.dgvPromociones.TabIndex = 1
        '
        'colPromoDescripcion
        '
        Me.colPromoDescripcion.DataPropertyName = "descripcion"
        Me.colPromoDescripcion.HeaderText = "Descripción"
        Me.colPromoDescripcion.Name = "colPromoDescripcion"
        Me.colPromoDescripcion.ReadOnly = True
        Me.colPromoDescripcion.Width = 88
        '
        'colPromoDesde
        '
        Me.colPromoDesde.DataPropertyName = "fecha_inicio"
        Me.colPromoDesde.HeaderText = "Desde"
        Me.colPromoDesde.Name = "colPromoDesde"
        Me.colPromoDesde.ReadOnly = True
        Me.colPromoDesde.Width = 63
        '
        'colPromHasta
        '
        Me.colPromHasta.DataPropertyName = "fecha_fin"
        Me.colPromHasta.HeaderText = "Hasta"
        Me.colPromHasta.Name = "colPromHasta"
        Me.colPromHasta.ReadOnly = True
        Me.colPromHasta.Width = 60
        '
        'colPromBaja
        '
        Me.colPromBaja.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colPromBaja.DataPropertyName = "vStrFechaBaja"
        Me.colPromBaja.HeaderText = "Baja"
        Me.colPromBaja.Name = "colPromBaja"
        Me.colPromBaja.ReadOnly = True
        Me.colPromBaja.Width = 53
        '
        'lblTitPromocion
        '
        Me.lblTitPromocion.AutoSize = True
        Me.lblTitPromocion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitPromocion.Location = New System.Drawing.Point(3, 0)
        Me.lblTitPromocion.Name = "lblTitPromocion"
        Me.lblTitPromocion.Size = New System.Drawing.Size(161, 15)
        Me.lblTitPromocion.TabIndex = 4
        Me.lblTitPromocion.Text = "Grupos de Promociones"
        '
        'spcLineas
        '
        Me.spcLineas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcLineas.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcLineas.IsSplitterFixed = True
        Me.spcLineas.Location = New System.Drawing.Point(6, 25)
        Me.spcLineas.Name = "spcLineas"
        Me.spcLineas.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcLineas.Panel1
        '
        Me.spcLineas.Panel1.Controls.Add(Me.gbxLineas)
        '
        'spcLineas.Panel2
        '
        Me.spcLineas.Panel2.Controls.Add(Me.lblLeyendaLinea)
        Me.spcLineas.Panel2.Controls.Add(Me.lklVerClientes)
        Me.spcLineas.Panel2.Controls.Add(Me.spcLineasClientes)
        Me.spcLineas.Panel2.Controls.Add(Me.spcBotonesLineas)
        Me.spcLineas.Size = New System.Drawing.Size(389, 364)
        Me.spcLineas.SplitterDistance = 220
        Me.spcLineas.SplitterWidth = 8
        Me.spcLineas.TabIndex = 5
        '
        'gbxLineas
        '
        Me.gbxLineas.Controls.Add(Me.lblLeyendaCli)
        Me.gbxLineas.Controls.Add(Me.dgvClientes)
        Me.gbxLineas.Controls.Add(Me.gbxLimites)
        Me.gbxLineas.Controls.Add(Me.cbxTipoDescuento)
        Me.gbxLineas.Controls.Add(Me.lblPorcentaje)
        Me.gbxLineas.Controls.Add(Me.lblPesos)
        Me.gbxLineas.Controls.Add(Me.Label11)
        Me.gbxLineas.Controls.Add(Me.Label5)
        Me.gbxLineas.Controls.Add(Me.Label4)
        Me.gbxLineas.Controls.Add(Me.txtDescuento)
        Me.gbxLineas.Controls.Add(Me.txtCodigo)
        Me.gbxLineas.Controls.Add(Me.btnAgregarCliente)
        Me.gbxLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxLineas.Location = New System.Drawing.Point(0, 0)
        Me.gbxLineas.Name = "gbxLineas"
        Me.gbxLineas.Size = New System.Drawing.Size(389, 220)
        Me.gbxLineas.TabIndex = 2
        Me.gbxLineas.TabStop = False
        Me.gbxLineas.Text = "Agregar Cupón"
        '
        'lblLeyendaCli
        '
        Me.lblLeyendaCli.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLeyendaCli.AutoEllipsis = True
        Me.lblLeyendaCli.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLeyendaCli.Location = New System.Drawing.Point(4, 193)
        Me.lblLeyendaCli.Name = "lblLeyendaCli"
        Me.lblLeyendaCli.Size = New System.Drawing.Size(223, 24)
        Me.lblLeyendaCli.TabIndex = 8
        Me.lblLeyendaCli.Text = "El cliente ya está agregado en la promoción"
        Me.lblLeyendaCli.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblLeyendaCli.Visible = False
        '
        'dgvClientes
        '
        Me.dgvClientes.AllowUserToAddRows = False
        Me.dgvClientes.AllowUserToDeleteRows = False
        Me.dgvClientes.AllowUserToResizeRows = False
        Me.dgvClientes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvClientes.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvClientes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvClientes.ColumnHeadersVisible = False
        Me.dgvClientes.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCliApeYNom, Me.colCliDni, Me.colCliUsuario})
        Me.dgvClientes.ContextMenuStrip = Me.cmsClientes
        Me.dgvClientes.Location = New System.Drawing.Point(58, 124)
        Me.dgvClientes.Name = "dgvClientes"
        Me.dgvClientes.ReadOnly = True
        Me.dgvClientes.RowHeadersVisible = False
        Me.dgvClientes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvClientes.Size = New System.Drawing.Size(322, 90)
        Me.dgvClientes.TabIndex = 8
        '
        'colCliApeYNom
        '
        Me.colCliApeYNom.DataPropertyName = "ApeyNom"
        Me.colCliApeYNom.HeaderText = "Nombre"
        Me.colCliApeYNom.Name = "colCliApeYNom"
        Me.colCliApeYNom.ReadOnly = True
        Me.colCliApeYNom.Width = 5
        '
        'colCliDni
        '
        Me.colCliDni.DataPropertyName = "nro_documento"
        Me.colCliDni.HeaderText = "Dni"
        Me.colCliDni.Name = "colCliDni"
        Me.colCliDni.ReadOnly = True
        Me.colCliDni.Width = 5
        '
        'colCliUsuario
        '
        Me.colCliUsuario.DataPropertyName = "vUsuario"
        Me.colCliUsuario.HeaderText = "Usuario"
        Me.colCliUsuario.Name = "colCliUsuario"
        Me.colCliUsuario.ReadOnly = True
        Me.colCliUsuario.Width = 5
        '
        'cmsClientes
        '
        Me.cmsClientes.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCliQuitar})
        Me.cmsClientes.Name = "cmsClientes"
        Me.cmsClientes.Size = New System.Drawing.Size(108, 26)
        '
        'btnCliQuitar
        '
        Me.btnCliQuitar.Name = "btnCliQuitar"
        Me.btnCliQuitar.Size = New System.Drawing.Size(107, 22)
        Me.btnCliQuitar.Text = "Quitar"
        '
        'gbxLimites
        '
        Me.gbxLimites.Controls.Add(Me.lblCantUsoPorCli)
        Me.gbxLimites.Controls.Add(Me.Label9)
        Me.gbxLimites.Controls.Add(Me.Label8)
        Me.gbxLimites.Controls.Add(Me.txtTope)
        Me.gbxLimites.Controls.Add(Me.txtCantUsoPorCli)
        Me.gbxLimites.Controls.Add(Me.txtCantUsoTotal)
        Me.gbxLimites.Location = New System.Drawing.Point(6, 67)
        Me.gbxLimites.Name = "gbxLimites"
        Me.gbxLimites.Size = New System.Drawing.Size(390, 51)
        Me.gbxLimites.TabIndex = 3
        Me.gbxLimites.TabStop = False
        Me.gbxLimites.Text = "Límites"
        '
        'lblCantUsoPorCli
        '
        Me.lblCantUsoPorCli.Location = New System.Drawing.Point(260, 15)
        Me.lblCantUsoPorCli.Name = "lblCantUsoPorCli"
        Me.lblCantUsoPorCli.Size = New System.Drawing.Size(59, 31)
        Me.lblCantUsoPorCli.TabIndex = 3
        Me.lblCantUsoPorCli.Text = "Cant Uso" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "por Cli:"
        Me.lblCantUsoPorCli.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(137, 15)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(59, 31)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "Cant Uso Total:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(6, 15)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 31)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Descuento Máx ($):"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTope
        '
        Me.txtTope.Location = New System.Drawing.Point(66, 21)
        Me.txtTope.Name = "txtTope"
        Me.txtTope.Size = New System.Drawing.Size(65, 20)
        Me.txtTope.TabIndex = 4
        '
        'txtCantUsoPorCli
        '
        Me.txtCantUsoPorCli.Location = New System.Drawing.Point(320, 21)
        Me.txtCantUsoPorCli.Name = "txtCantUsoPorCli"
        Me.txtCantUsoPorCli.Size = New System.Drawing.Size(58, 20)
        Me.txtCantUsoPorCli.TabIndex = 6
        '
        'txtCantUsoTotal
        '
        Me.txtCantUsoTotal.Location = New System.Drawing.Point(202, 21)
        Me.txtCantUsoTotal.Name = "txtCantUsoTotal"
        Me.txtCantUsoTotal.Size = New System.Drawing.Size(58, 20)
        Me.txtCantUsoTotal.TabIndex = 5
        '
        'cbxTipoDescuento
        '
        Me.cbxTipoDescuento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipoDescuento.FormattingEnabled = True
        Me.cbxTipoDescuento.Location = New System.Drawing.Point(123, 45)
        Me.cbxTipoDescuento.Name = "cbxTipoDescuento"
        Me.cbxTipoDescuento.Size = New System.Drawing.Size(143, 21)
        Me.cbxTipoDescuento.TabIndex = 1
        '
        'lblPorcentaje
        '
        Me.lblPorcentaje.AutoSize = True
        Me.lblPorcentaje.Location = New System.Drawing.Point(370, 49)
        Me.lblPorcentaje.Name = "lblPorcentaje"
        Me.lblPorcentaje.Size = New System.Drawing.Size(15, 13)
        Me.lblPorcentaje.TabIndex = 4
        Me.lblPorcentaje.Text = "%"
        '
        'lblPesos
        '
        Me.lblPesos.AutoSize = True
        Me.lblPesos.Location = New System.Drawing.Point(275, 48)
        Me.lblPesos.Name = "lblPesos"
        Me.lblPesos.Size = New System.Drawing.Size(13, 13)
        Me.lblPesos.TabIndex = 4
        Me.lblPesos.Text = "$"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(12, 124)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(47, 13)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Clientes:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(55, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(62, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Descuento:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(25, 22)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(92, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Código de Cupón:"
        '
        'txtDescuento
        '
        Me.txtDescuento.Location = New System.Drawing.Point(290, 45)
        Me.txtDescuento.Name = "txtDescuento"
        Me.txtDescuento.Size = New System.Drawing.Size(80, 20)
        Me.txtDescuento.TabIndex = 2
        '
        'txtCodigo
        '
        Me.txtCodigo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCodigo.Location = New System.Drawing.Point(123, 19)
        Me.txtCodigo.Name = "txtCodigo"
        Me.txtCodigo.Size = New System.Drawing.Size(247, 20)
        Me.txtCodigo.TabIndex = 0
        '
        'btnAgregarCliente
        '
        Me.btnAgregarCliente.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnAgregarCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAgregarCliente.ForeColor = System.Drawing.Color.Black
        Me.btnAgregarCliente.Location = New System.Drawing.Point(28, 150)
        Me.btnAgregarCliente.Name = "btnAgregarCliente"
        Me.btnAgregarCliente.Size = New System.Drawing.Size(25, 25)
        Me.btnAgregarCliente.TabIndex = 7
        Me.btnAgregarCliente.UseVisualStyleBackColor = True
        '
        'lblLeyendaLinea
        '
        Me.lblLeyendaLinea.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLeyendaLinea.AutoEllipsis = True
        Me.lblLeyendaLinea.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLeyendaLinea.Location = New System.Drawing.Point(4, 3)
        Me.lblLeyendaLinea.Name = "lblLeyendaLinea"
        Me.lblLeyendaLinea.Size = New System.Drawing.Size(209, 17)
        Me.lblLeyendaLinea.TabIndex = 13
        Me.lblLeyendaLinea.Text = "No se encontraron productos."
        Me.lblLeyendaLinea.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblLeyendaLinea.Visible = False
        '
        'lklVerClientes
        '
        Me.lklVerClientes.AutoSize = True
        Me.lklVerClientes.Location = New System.Drawing.Point(6, 20)
        Me.lklVerClientes.Name = "lklVerClientes"
        Me.lklVerClientes.Size = New System.Drawing.Size(60, 13)
        Me.lklVerClientes.TabIndex = 15
        Me.lklVerClientes.TabStop = True
        Me.lklVerClientes.Text = "VerClientes"
        '
        'spcLineasClientes
        '
        Me.spcLineasClientes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcLineasClientes.Location = New System.Drawing.Point(6, 39)
        Me.spcLineasClientes.Name = "spcLineasClientes"
        '
        'spcLineasClientes.Panel1
        '
        Me.spcLineasClientes.Panel1.Controls.Add(Me.dgvLineas)
        '
        'spcLineasClientes.Panel2
        '
        Me.spcLineasClientes.Panel2.Controls.Add(Me.dgvClientesPromo)
        Me.spcLineasClientes.Size = New System.Drawing.Size(380, 94)
        Me.spcLineasClientes.SplitterDistance = 257
        Me.spcLineasClientes.SplitterWidth = 8
        Me.spcLineasClientes.TabIndex = 14
        '
        'dgvLineas
        '
        Me.dgvLineas.AllowUserToAddRows = False
        Me.dgvLineas.AllowUserToDeleteRows = False
        Me.dgvLineas.AllowUserToResizeRows = False
        Me.dgvLineas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvLineas.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvLineas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLinCodProd, Me.colLinvDescuentoTipo, Me.colEntCantCli, Me.colLinDescMac, Me.colLinUsoTotal, Me.colLinUsoCli})
        Me.dgvLineas.ContextMenuStrip = Me.cmsLineas
        Me.dgvLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLineas.Location = New System.Drawing.Point(0, 0)
        Me.dgvLineas.Name = "dgvLineas"
        Me.dgvLineas.ReadOnly = True
        Me.dgvLineas.RowHeadersVisible = False
        Me.dgvLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLineas.Size = New System.Drawing.Size(257, 94)
        Me.dgvLineas.TabIndex = 12
        '
        'colLinCodProd
        '
        Me.colLinCodProd.DataPropertyName = "codigo"
        Me.colLinCodProd.HeaderText = "Código"
        Me.colLinCodProd.Name = "colLinCodProd"
        Me.colLinCodProd.ReadOnly = True
        Me.colLinCodProd.Width = 65
        '
        'colLinvDescuentoTipo
        '
        Me.colLinvDescuentoTipo.DataPropertyName = "vDescuentoTipo"
        Me.colLinvDescuentoTipo.HeaderText = "Descuento"
        Me.colLinvDescuentoTipo.Name = "colLinvDescuentoTipo"
        Me.colLinvDescuentoTipo.ReadOnly = True
        Me.colLinvDescuentoTipo.Width = 84
        '
        'colEntCantCli
        '
        Me.colEntCantCli.DataPropertyName = "vCantCli"
        Me.colEntCantCli.HeaderText = "# Cli"
        Me.colEntCantCli.Name = "colEntCantCli"
        Me.colEntCantCli.ReadOnly = True
        Me.colEntCantCli.Width = 53
        '
        'colLinDescMac
        '
        Me.colLinDescMac.DataPropertyName = "tope"
        Me.colLinDescMac.HeaderText = "Máx"
        Me.colLinDescMac.Name = "colLinDescMac"
        Me.colLinDescMac.ReadOnly = True
        Me.colLinDescMac.Width = 52
        '
        'colLinUsoTotal
        '
        Me.colLinUsoTotal.DataPropertyName = "vLimiteUsoTotalAdic"
        Me.colLinUsoTotal.HeaderText = "Cant Uso Total"
        Me.colLinUsoTotal.Name = "colLinUsoTotal"
        Me.colLinUsoTotal.ReadOnly = True
        Me.colLinUsoTotal.Width = 103
        '
        'colLinUsoCli
        '
        Me.colLinUsoCli.DataPropertyName = "vLimiteUsoXCliAdic"
        Me.colLinUsoCli.HeaderText = "Cant Uso x Cli"
        Me.colLinUsoCli.Name = "colLinUsoCli"
        Me.colLinUsoCli.ReadOnly = True
        Me.colLinUsoCli.Width = 98
        '
        'cmsLineas
        '
        Me.cmsLineas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnLinModificar, Me.btnLinQuitar})
        Me.cmsLineas.Name = "ContextMenuStrip1"
        Me.cmsLineas.Size = New System.Drawing.Size(126, 48)
        '
        'btnLinModificar
        '
        Me.btnLinModificar.Name = "btnLinModificar"
        Me.btnLinModificar.Size = New System.Drawing.Size(125, 22)
        Me.btnLinModificar.Text = "Modificar"
        '
        'btnLinQuitar
        '
        Me.btnLinQuitar.Name = "btnLinQuitar"
        Me.btnLinQuitar.Size = New System.Drawing.Size(125, 22)
        Me.btnLinQuitar.Text = "Quitar"
        '
        'dgvClientesPromo
        '
        Me.dgvClientesPromo.AllowUserToAddRows = False
        Me.dgvClientesPromo.AllowUserToDeleteRows = False
        Me.dgvClientesPromo.AllowUserToResizeRows = False
        Me.dgvClientesPromo.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvClientesPromo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvClientesPromo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCliPromApeYNom, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3})
        Me.dgvClientesPromo.ContextMenuStrip = Me.cmsClientes
        Me.dgvClientesPromo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvClientesPromo.Location = New System.Drawing.Point(0, 0)
        Me.dgvClientesPromo.Name = "dgvClientesPromo"
        Me.dgvClientesPromo.ReadOnly = True
        Me.dgvClientesPromo.RowHeadersVisible = False
        Me.dgvClientesPromo.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvClientesPromo.Size = New System.Drawing.Size(115, 94)
        Me.dgvClientesPromo.TabIndex = 9
        '
        'colCliPromApeYNom
        '
        Me.colCliPromApeYNom.DataPropertyName = "ApeyNom"
        Me.colCliPromApeYNom.HeaderText = "Cliente"
        Me.colCliPromApeYNom.Name = "colCliPromApeYNom"
        Me.colCliPromApeYNom.ReadOnly = True
        Me.colCliPromApeYNom.Width = 64
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "nro_documento"
        Me.DataGridViewTextBoxColumn2.HeaderText = "DNI"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Width = 51
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "vUsuario"
        Me.DataGridViewTextBoxColumn3.HeaderText = "Usuario Web"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Width = 94
        '
        'spcBotonesLineas
        '
        Me.spcBotonesLineas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcBotonesLineas.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcBotonesLineas.IsSplitterFixed = True
        Me.spcBotonesLineas.Location = New System.Drawing.Point(134, 3)
        Me.spcBotonesLineas.Name = "spcBotonesLineas"
        '
        'spcBotonesLineas.Panel1
        '
        Me.spcBotonesLineas.Panel1.Controls.Add(Me.btnLineaNueva)
        '
        'spcBotonesLineas.Panel2
        '
        Me.spcBotonesLineas.Panel2.Controls.Add(Me.btnLineaConfirmar)
        Me.spcBotonesLineas.Panel2.Controls.Add(Me.btnLineaCancelar)
        Me.spcBotonesLineas.Size = New System.Drawing.Size(252, 25)
        Me.spcBotonesLineas.SplitterDistance = 82
        Me.spcBotonesLineas.TabIndex = 10
        '
        'btnLineaNueva
        '
        Me.btnLineaNueva.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLineaNueva.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLineaNueva.ForeColor = System.Drawing.Color.Black
        Me.btnLineaNueva.Location = New System.Drawing.Point(2, 0)
        Me.btnLineaNueva.Name = "btnLineaNueva"
        Me.btnLineaNueva.Size = New System.Drawing.Size(77, 25)
        Me.btnLineaNueva.TabIndex = 0
        Me.btnLineaNueva.Text = "Agregar"
        Me.btnLineaNueva.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnLineaNueva.UseVisualStyleBackColor = True
        '
        'btnLineaConfirmar
        '
        Me.btnLineaConfirmar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLineaConfirmar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLineaConfirmar.ForeColor = System.Drawing.Color.Black
        Me.btnLineaConfirmar.Location = New System.Drawing.Point(3, 0)
        Me.btnLineaConfirmar.Name = "btnLineaConfirmar"
        Me.btnLineaConfirmar.Size = New System.Drawing.Size(77, 25)
        Me.btnLineaConfirmar.TabIndex = 1
        Me.btnLineaConfirmar.Text = "Confimar"
        Me.btnLineaConfirmar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnLineaConfirmar.UseVisualStyleBackColor = True
        '
        'btnLineaCancelar
        '
        Me.btnLineaCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLineaCancelar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLineaCancelar.ForeColor = System.Drawing.Color.Black
        Me.btnLineaCancelar.Location = New System.Drawing.Point(86, 0)
        Me.btnLineaCancelar.Name = "btnLineaCancelar"
        Me.btnLineaCancelar.Size = New System.Drawing.Size(77, 25)
        Me.btnLineaCancelar.TabIndex = 2
        Me.btnLineaCancelar.Text = "Cancelar"
        Me.btnLineaCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnLineaCancelar.UseVisualStyleBackColor = True
        '
        'lblTitLineas
        '
        Me.lblTitLineas.AutoSize = True
        Me.lblTitLineas.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitLineas.Location = New System.Drawing.Point(3, 0)
        Me.lblTitLineas.Name = "lblTitLineas"
        Me.lblTitLineas.Size = New System.Drawing.Size(162, 15)
        Me.lblTitLineas.TabIndex = 4
        Me.lblTitLineas.Text = "Detalle de la Promoción"
        '
        'tmrLeyenda
        '
        Me.tmrLeyenda.Interval = 3000
        '
        'erpError
        '
        Me.erpError.ContainerControl = Me
        '
        'FrmPromocionCupon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me.spcTodo)
        Me.Name = "FrmPromocionCupon"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Promociones para Cupones"
        Me.spcTodo.Panel1.ResumeLayout(False)
        Me.spcTodo.Panel2.ResumeLayout(False)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.ResumeLayout(False)
        Me.gbxBuscar.ResumeLayout(False)
        Me.gbxBuscar.PerformLayout()
        Me.spcAbajo.Panel1.ResumeLayout(False)
        Me.spcAbajo.Panel1.PerformLayout()
        Me.spcAbajo.Panel2.ResumeLayout(False)
        Me.spcAbajo.Panel2.PerformLayout()
        CType(Me.spcAbajo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcAbajo.ResumeLayout(False)
        Me.tsPromocion.ResumeLayout(False)
        Me.tsPromocion.PerformLayout()
        Me.spcPromociones.Panel1.ResumeLayout(False)
        Me.spcPromociones.Panel2.ResumeLayout(False)
        CType(Me.spcPromociones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPromociones.ResumeLayout(False)
        Me.gbxPromocion.ResumeLayout(False)
        Me.gbxPromocion.PerformLayout()
        CType(Me.dgvPromociones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcLineas.Panel1.ResumeLayout(False)
        Me.spcLineas.Panel2.ResumeLayout(False)
        Me.spcLineas.Panel2.PerformLayout()
        CType(Me.spcLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcLineas.ResumeLayout(False)
        Me.gbxLineas.ResumeLayout(False)
        Me.gbxLineas.PerformLayout()
        CType(Me.dgvClientes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsClientes.ResumeLayout(False)
        Me.gbxLimites.ResumeLayout(False)
        Me.gbxLimites.PerformLayout()
        Me.spcLineasClientes.Panel1.ResumeLayout(False)
        Me.spcLineasClientes.Panel2.ResumeLayout(False)
        CType(Me.spcLineasClientes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcLineasClientes.ResumeLayout(False)
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLineas.ResumeLayout(False)
        CType(Me.dgvClientesPromo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcBotonesLineas.Panel1.ResumeLayout(False)
        Me.spcBotonesLineas.Panel2.ResumeLayout(False)
        CType(Me.spcBotonesLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcBotonesLineas.ResumeLayout(False)
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
