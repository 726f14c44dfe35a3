Partial Class FrmContratoServicio
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmContratoServicio))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.cmsContratoEntrega = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnQuitarEntrega = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsServicios = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnQuitarServicio = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModificarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BonificacionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModificarDescripcionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarImporte = New System.Windows.Forms.ToolStripMenuItem()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnAgregarEntrega = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnModificarClienteSuc = New System.Windows.Forms.Button()
        Me.btnAgregarClienteSuc = New System.Windows.Forms.Button()
        Me.btnAgregarServicio = New System.Windows.Forms.Button()
        Me.btnCancelarProd = New System.Windows.Forms.Button()
        Me.btnAgregarProd = New System.Windows.Forms.Button()
        Me.btnCancelarEntidad = New System.Windows.Forms.Button()
        Me.btnAgregarEntidad = New System.Windows.Forms.Button()
        Me.dtpFechaInicio = New System.Windows.Forms.DateTimePicker()
        Me.lblFechaInicio = New System.Windows.Forms.Label()
        Me.btnModificarFechaInicio = New System.Windows.Forms.Button()
        Me.spcTodo = New System.Windows.Forms.SplitContainer()
        Me.pnlNroComprobante = New System.Windows.Forms.Panel()
        Me.lblNroComprobante = New System.Windows.Forms.Label()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.txtNroComprobante = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cbxMoneda = New System.Windows.Forms.ComboBox()
        Me.lblDiasCarenciaServ = New System.Windows.Forms.Label()
        Me.nudDiasCarenciaServ = New System.Windows.Forms.NumericUpDown()
        Me.cbxIva = New System.Windows.Forms.ComboBox()
        Me.nudCant = New System.Windows.Forms.NumericUpDown()
        Me.cbxTipoServicio = New System.Windows.Forms.ComboBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.txtImporteServ = New System.Windows.Forms.TextBox()
        Me.lblCliente = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dgvServicios = New System.Windows.Forms.DataGridView()
        Me.colCantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBonificacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.costo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinSubtotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbcContrato = New System.Windows.Forms.TabControl()
        Me.tabEntrega = New System.Windows.Forms.TabPage()
        Me.pnlEntrega = New System.Windows.Forms.Panel()
        Me.txtImporteEntr = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbxTipoPago = New System.Windows.Forms.ComboBox()
        Me.dtpHorario = New System.Windows.Forms.DateTimePicker()
        Me.cbxClienteSuc = New System.Windows.Forms.ComboBox()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.clbDias = New System.Windows.Forms.CheckedListBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.dgvContratoEntrega = New System.Windows.Forms.DataGridView()
        Me.colEntrDomicilio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEntrImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEntrHorario = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEntrPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEntrModalidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tabProducto = New System.Windows.Forms.TabPage()
        Me.txtCodigoProd = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.pnlDescripcionProd = New System.Windows.Forms.Panel()
        Me.lblDescripcionProd = New System.Windows.Forms.Label()
        Me.txtObservacionProd = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnBuscarProd = New System.Windows.Forms.Button()
        Me.dgvProductos = New System.Windows.Forms.DataGridView()
        Me.colDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCodigo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colObservacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColPropiedades = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsProductos = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnQuitarProd = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarObservacion = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarCodigo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tabEntidad = New System.Windows.Forms.TabPage()
        Me.cbxTipoRelacion = New System.Windows.Forms.ComboBox()
        Me.lblTipoVinculo = New System.Windows.Forms.Label()
        Me.lblDiasCarencia = New System.Windows.Forms.Label()
        Me.nudDiasCarencia = New System.Windows.Forms.NumericUpDown()
        Me.lblEntidad = New System.Windows.Forms.Label()
        Me.pnlApeyNomEntidad = New System.Windows.Forms.Panel()
        Me.lblApeYNomEntidad = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.btnBuscarEntidad = New System.Windows.Forms.Button()
        Me.dgvEntidad = New System.Windows.Forms.DataGridView()
        Me.colApeYNom = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDni = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRelacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDiasCarencia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsEntidades = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnQuitarEntidad = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarEntidad = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtObservacion = New System.Windows.Forms.TextBox()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.nudDiaCobro = New System.Windows.Forms.NumericUpDown()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.dtpFechaFin = New System.Windows.Forms.DateTimePicker()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbxFormaPago = New System.Windows.Forms.ComboBox()
        Me.chkFechaFin = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkConciliado = New System.Windows.Forms.CheckBox()
        Me.cmsContratoEntrega.SuspendLayout()
        Me.cmsServicios.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcTodo.Panel1.SuspendLayout()
        Me.spcTodo.Panel2.SuspendLayout()
        Me.spcTodo.SuspendLayout()
        Me.pnlNroComprobante.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.nudDiasCarenciaServ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCant, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvServicios, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbcContrato.SuspendLayout()
        Me.tabEntrega.SuspendLayout()
        Me.pnlEntrega.SuspendLayout()
        CType(Me.dgvContratoEntrega, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabProducto.SuspendLayout()
        Me.pnlDescripcionProd.SuspendLayout()
        CType(Me.dgvProductos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsProductos.SuspendLayout()
        Me.tabEntidad.SuspendLayout()
        CType(Me.nudDiasCarencia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlApeyNomEntidad.SuspendLayout()
        CType(Me.dgvEntidad, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsEntidades.SuspendLayout()
        CType(Me.nudDiaCobro, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmsContratoEntrega
        '
        Me.cmsContratoEntrega.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnQuitarEntrega})
        Me.cmsContratoEntrega.Name = "cmsContratoEntrega"
        Me.cmsContratoEntrega.Size = New System.Drawing.Size(108, 26)
        '
        'btnQuitarEntrega
        '
        Me.btnQuitarEntrega.Name = "btnQuitarEntrega"
        Me.btnQuitarEntrega.Size = New System.Drawing.Size(107, 22)
        Me.btnQuitarEntrega.Text = "Quitar"
        '
        'cmsServicios
        '
        Me.cmsServicios.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnQuitarServicio, Me.ModificarToolStripMenuItem, Me.BonificacionToolStripMenuItem, Me.ModificarDescripcionToolStripMenuItem, Me.btnModificarImporte})
        Me.cmsServicios.Name = "cmsServicios"
        Me.cmsServicios.Size = New System.Drawing.Size(191, 114)
        '
        'btnQuitarServicio
        '
        Me.btnQuitarServicio.Image = CType(resources.GetObject("btnQuitarServicio.Image"), System.Drawing.Image)
        Me.btnQuitarServicio.Name = "btnQuitarServicio"
        Me.btnQuitarServicio.Size = New System.Drawing.Size(190, 22)
        Me.btnQuitarServicio.Text = "Quitar"
        '
        'ModificarToolStripMenuItem
        '
        Me.ModificarToolStripMenuItem.Name = "ModificarToolStripMenuItem"
        Me.ModificarToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.ModificarToolStripMenuItem.Text = "Modificar"
        '
        'BonificacionToolStripMenuItem
        '
        Me.BonificacionToolStripMenuItem.Name = "BonificacionToolStripMenuItem"
        Me.BonificacionToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.BonificacionToolStripMenuItem.Text = "Bonificación"
        '
        'ModificarDescripcionToolStripMenuItem
        '
        Me.ModificarDescripcionToolStripMenuItem.Name = "ModificarDescripcionToolStripMenuItem"
        Me.ModificarDescripcionToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.ModificarDescripcionToolStripMenuItem.Text = "Modificar Descripción"
        '
        'btnModificarImporte
        '
        Me.btnModificarImporte.Image = CType(resources.GetObject("btnModificarImporte.Image"), System.Drawing.Image)
        Me.btnModificarImporte.Name = "btnModificarImporte"
        Me.btnModificarImporte.Size = New System.Drawing.Size(190, 22)
        Me.btnModificarImporte.Text = "Modificar Importe"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'btnAgregarEntrega
        '
        Me.btnAgregarEntrega.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarEntrega.ForeColor = System.Drawing.Color.Black
        Me.ErrorProvider1.SetIconAlignment(Me.btnAgregarEntrega, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.btnAgregarEntrega.Image = CType(resources.GetObject("btnAgregarEntrega.Image"), System.Drawing.Image)
        Me.btnAgregarEntrega.Location = New System.Drawing.Point(719, 71)
        Me.btnAgregarEntrega.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnAgregarEntrega.Name = "btnAgregarEntrega"
        Me.btnAgregarEntrega.Size = New System.Drawing.Size(28, 28)
        Me.btnAgregarEntrega.TabIndex = 250
        Me.ToolTip1.SetToolTip(Me.btnAgregarEntrega, "Agregar Entrega")
        Me.btnAgregarEntrega.UseVisualStyleBackColor = True
        '
        'btnModificarClienteSuc
        '
        Me.btnModificarClienteSuc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnModificarClienteSuc.ForeColor = System.Drawing.Color.Black
        Me.btnModificarClienteSuc.Image = CType(resources.GetObject("btnModificarClienteSuc.Image"), System.Drawing.Image)
        Me.btnModificarClienteSuc.Location = New System.Drawing.Point(672, 10)
        Me.btnModificarClienteSuc.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnModificarClienteSuc.Name = "btnModificarClienteSuc"
        Me.btnModificarClienteSuc.Size = New System.Drawing.Size(28, 28)
        Me.btnModificarClienteSuc.TabIndex = 248
        Me.ToolTip1.SetToolTip(Me.btnModificarClienteSuc, "Modificar Domicilio")
        Me.btnModificarClienteSuc.UseVisualStyleBackColor = True
        '
        'btnAgregarClienteSuc
        '
        Me.btnAgregarClienteSuc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarClienteSuc.ForeColor = System.Drawing.Color.Black
        Me.btnAgregarClienteSuc.Image = CType(resources.GetObject("btnAgregarClienteSuc.Image"), System.Drawing.Image)
        Me.btnAgregarClienteSuc.Location = New System.Drawing.Point(633, 10)
        Me.btnAgregarClienteSuc.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnAgregarClienteSuc.Name = "btnAgregarClienteSuc"
        Me.btnAgregarClienteSuc.Size = New System.Drawing.Size(28, 28)
        Me.btnAgregarClienteSuc.TabIndex = 249
        Me.ToolTip1.SetToolTip(Me.btnAgregarClienteSuc, "Agregar Domicilio")
        Me.btnAgregarClienteSuc.UseVisualStyleBackColor = True
        '
        'btnAgregarServicio
        '
        Me.btnAgregarServicio.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarServicio.Image = CType(resources.GetObject("btnAgregarServicio.Image"), System.Drawing.Image)
        Me.btnAgregarServicio.Location = New System.Drawing.Point(722, 6)
        Me.btnAgregarServicio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnAgregarServicio.Name = "btnAgregarServicio"
        Me.btnAgregarServicio.Size = New System.Drawing.Size(28, 28)
        Me.btnAgregarServicio.TabIndex = 235
        Me.ToolTip1.SetToolTip(Me.btnAgregarServicio, "Agregar")
        Me.btnAgregarServicio.UseVisualStyleBackColor = True
        '
        'btnCancelarProd
        '
        Me.btnCancelarProd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelarProd.BackColor = System.Drawing.Color.Transparent
        Me.btnCancelarProd.ForeColor = System.Drawing.Color.Black
        Me.btnCancelarProd.Image = CType(resources.GetObject("btnCancelarProd.Image"), System.Drawing.Image)
        Me.btnCancelarProd.Location = New System.Drawing.Point(721, 43)
        Me.btnCancelarProd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnCancelarProd.Name = "btnCancelarProd"
        Me.btnCancelarProd.Size = New System.Drawing.Size(28, 28)
        Me.btnCancelarProd.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.btnCancelarProd, "Cancelar")
        Me.btnCancelarProd.UseVisualStyleBackColor = False
        '
        'btnAgregarProd
        '
        Me.btnAgregarProd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarProd.ForeColor = System.Drawing.Color.Black
        Me.btnAgregarProd.Image = CType(resources.GetObject("btnAgregarProd.Image"), System.Drawing.Image)
        Me.btnAgregarProd.Location = New System.Drawing.Point(721, 9)
        Me.btnAgregarProd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnAgregarProd.Name = "btnAgregarProd"
        Me.btnAgregarProd.Size = New System.Drawing.Size(28, 28)
        Me.btnAgregarProd.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.btnAgregarProd, "Agregar")
        Me.btnAgregarProd.UseVisualStyleBackColor = True
        '
        'btnCancelarEntidad
        '
        Me.btnCancelarEntidad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelarEntidad.BackColor = System.Drawing.Color.Transparent
        Me.btnCancelarEntidad.ForeColor = System.Drawing.Color.Black
        Me.btnCancelarEntidad.Image = CType(resources.GetObject("btnCancelarEntidad.Image"), System.Drawing.Image)
        Me.btnCancelarEntidad.Location = New System.Drawing.Point(722, 44)
        Me.btnCancelarEntidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnCancelarEntidad.Name = "btnCancelarEntidad"
        Me.btnCancelarEntidad.Size = New System.Drawing.Size(28, 28)
        Me.btnCancelarEntidad.TabIndex = 16
        Me.ToolTip1.SetToolTip(Me.btnCancelarEntidad, "Cancelar")
        Me.btnCancelarEntidad.UseVisualStyleBackColor = False
        '
        'btnAgregarEntidad
        '
        Me.btnAgregarEntidad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarEntidad.ForeColor = System.Drawing.Color.Black
        Me.btnAgregarEntidad.Image = CType(resources.GetObject("btnAgregarEntidad.Image"), System.Drawing.Image)
        Me.btnAgregarEntidad.Location = New System.Drawing.Point(722, 8)
        Me.btnAgregarEntidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnAgregarEntidad.Name = "btnAgregarEntidad"
        Me.btnAgregarEntidad.Size = New System.Drawing.Size(28, 28)
        Me.btnAgregarEntidad.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.btnAgregarEntidad, "Agregar")
        Me.btnAgregarEntidad.UseVisualStyleBackColor = True
        '
        'dtpFechaInicio
        '
        Me.dtpFechaInicio.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dtpFechaInicio.CustomFormat = "HH:ss"
        Me.dtpFechaInicio.Enabled = False
        Me.dtpFechaInicio.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaInicio.Location = New System.Drawing.Point(626, 427)
        Me.dtpFechaInicio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.dtpFechaInicio.MinDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dtpFechaInicio.Name = "dtpFechaInicio"
        Me.dtpFechaInicio.Size = New System.Drawing.Size(113, 20)
        Me.dtpFechaInicio.TabIndex = 267
        Me.ToolTip1.SetToolTip(Me.dtpFechaInicio, "Fecha Inicio del Contrato")
        '
        'lblFechaInicio
        '
        Me.lblFechaInicio.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFechaInicio.AutoSize = True
        Me.lblFechaInicio.ForeColor = System.Drawing.Color.White
        Me.lblFechaInicio.Location = New System.Drawing.Point(551, 431)
        Me.lblFechaInicio.Name = "lblFechaInicio"
        Me.lblFechaInicio.Size = New System.Drawing.Size(68, 13)
        Me.lblFechaInicio.TabIndex = 268
        Me.lblFechaInicio.Text = "Fecha Inicio:"
        Me.ToolTip1.SetToolTip(Me.lblFechaInicio, "Fecha Inicio del Contrato")
        '
        'btnModificarFechaInicio
        '
        Me.btnModificarFechaInicio.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnModificarFechaInicio.Image = CType(resources.GetObject("btnModificarFechaInicio.Image"), System.Drawing.Image)
        Me.btnModificarFechaInicio.Location = New System.Drawing.Point(743, 423)
        Me.btnModificarFechaInicio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnModificarFechaInicio.Name = "btnModificarFechaInicio"
        Me.btnModificarFechaInicio.Size = New System.Drawing.Size(28, 28)
        Me.btnModificarFechaInicio.TabIndex = 269
        Me.ToolTip1.SetToolTip(Me.btnModificarFechaInicio, "Modificar Fecha Inicio del Contrato")
        Me.btnModificarFechaInicio.UseVisualStyleBackColor = True
        '
        'spcTodo
        '
        Me.spcTodo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcTodo.Location = New System.Drawing.Point(0, 2)
        Me.spcTodo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.spcTodo.Name = "spcTodo"
        Me.spcTodo.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcTodo.Panel1
        '
        Me.spcTodo.Panel1.Controls.Add(Me.pnlNroComprobante)
        Me.spcTodo.Panel1.Controls.Add(Me.Panel1)
        Me.spcTodo.Panel1.Controls.Add(Me.lblCliente)
        Me.spcTodo.Panel1.Controls.Add(Me.Label3)
        Me.spcTodo.Panel1.Controls.Add(Me.dgvServicios)
        '
        'spcTodo.Panel2
        '
        Me.spcTodo.Panel2.Controls.Add(Me.tbcContrato)
        Me.spcTodo.Size = New System.Drawing.Size(781, 407)
        Me.spcTodo.SplitterDistance = 183
        Me.spcTodo.SplitterWidth = 12
        Me.spcTodo.TabIndex = 2
        '
        'pnlNroComprobante
        '
        Me.pnlNroComprobante.Controls.Add(Me.lblNroComprobante)
        Me.pnlNroComprobante.Controls.Add(Me.cbxPtoVta)
        Me.pnlNroComprobante.Controls.Add(Me.txtNroComprobante)
        Me.pnlNroComprobante.Controls.Add(Me.Label12)
        Me.pnlNroComprobante.Location = New System.Drawing.Point(532, 10)
        Me.pnlNroComprobante.Name = "pnlNroComprobante"
        Me.pnlNroComprobante.Size = New System.Drawing.Size(244, 37)
        Me.pnlNroComprobante.TabIndex = 270
        '
        'lblNroComprobante
        '
        Me.lblNroComprobante.AutoSize = True
        Me.lblNroComprobante.BackColor = System.Drawing.Color.Transparent
        Me.lblNroComprobante.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNroComprobante.ForeColor = System.Drawing.Color.White
        Me.lblNroComprobante.Location = New System.Drawing.Point(3, 12)
        Me.lblNroComprobante.Name = "lblNroComprobante"
        Me.lblNroComprobante.Size = New System.Drawing.Size(32, 13)
        Me.lblNroComprobante.TabIndex = 265
        Me.lblNroComprobante.Text = "Nro:"
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(38, 8)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(61, 20)
        Me.cbxPtoVta.TabIndex = 269
        '
        'txtNroComprobante
        '
        Me.txtNroComprobante.Location = New System.Drawing.Point(118, 8)
        Me.txtNroComprobante.Name = "txtNroComprobante"
        Me.txtNroComprobante.Size = New System.Drawing.Size(109, 20)
        Me.txtNroComprobante.TabIndex = 268
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.White
        Me.Label12.Location = New System.Drawing.Point(101, 10)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(14, 16)
        Me.Label12.TabIndex = 266
        Me.Label12.Text = "-"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Panel1.Controls.Add(Me.cbxMoneda)
        Me.Panel1.Controls.Add(Me.lblDiasCarenciaServ)
        Me.Panel1.Controls.Add(Me.nudDiasCarenciaServ)
        Me.Panel1.Controls.Add(Me.cbxIva)
        Me.Panel1.Controls.Add(Me.nudCant)
        Me.Panel1.Controls.Add(Me.btnAgregarServicio)
        Me.Panel1.Controls.Add(Me.cbxTipoServicio)
        Me.Panel1.Controls.Add(Me.Label61)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label67)
        Me.Panel1.Controls.Add(Me.txtImporteServ)
        Me.Panel1.Location = New System.Drawing.Point(4, 56)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(772, 39)
        Me.Panel1.TabIndex = 264
        '
        'cbxMoneda
        '
        Me.cbxMoneda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxMoneda.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxMoneda.DropDownWidth = 60
        Me.cbxMoneda.FormattingEnabled = True
        Me.cbxMoneda.Location = New System.Drawing.Point(426, 8)
        Me.cbxMoneda.Name = "cbxMoneda"
        Me.cbxMoneda.Size = New System.Drawing.Size(31, 21)
        Me.cbxMoneda.TabIndex = 242
        '
        'lblDiasCarenciaServ
        '
        Me.lblDiasCarenciaServ.ForeColor = System.Drawing.Color.White
        Me.lblDiasCarenciaServ.Location = New System.Drawing.Point(620, 3)
        Me.lblDiasCarenciaServ.Name = "lblDiasCarenciaServ"
        Me.lblDiasCarenciaServ.Size = New System.Drawing.Size(55, 32)
        Me.lblDiasCarenciaServ.TabIndex = 241
        Me.lblDiasCarenciaServ.Text = "Días Carencia:"
        '
        'nudDiasCarenciaServ
        '
        Me.nudDiasCarenciaServ.Location = New System.Drawing.Point(675, 9)
        Me.nudDiasCarenciaServ.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.nudDiasCarenciaServ.Name = "nudDiasCarenciaServ"
        Me.nudDiasCarenciaServ.Size = New System.Drawing.Size(40, 20)
        Me.nudDiasCarenciaServ.TabIndex = 240
        '
        'cbxIva
        '
        Me.cbxIva.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxIva.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxIva.FormattingEnabled = True
        Me.cbxIva.Location = New System.Drawing.Point(463, 8)
        Me.cbxIva.Name = "cbxIva"
        Me.cbxIva.Size = New System.Drawing.Size(58, 21)
        Me.cbxIva.TabIndex = 239
        '
        'nudCant
        '
        Me.nudCant.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudCant.Location = New System.Drawing.Point(573, 9)
        Me.nudCant.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.nudCant.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudCant.Name = "nudCant"
        Me.nudCant.Size = New System.Drawing.Size(40, 20)
        Me.nudCant.TabIndex = 234
        Me.nudCant.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cbxTipoServicio
        '
        Me.cbxTipoServicio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxTipoServicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipoServicio.DropDownWidth = 250
        Me.cbxTipoServicio.FormattingEnabled = True
        Me.cbxTipoServicio.Location = New System.Drawing.Point(55, 9)
        Me.cbxTipoServicio.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbxTipoServicio.Name = "cbxTipoServicio"
        Me.cbxTipoServicio.Size = New System.Drawing.Size(240, 21)
        Me.cbxTipoServicio.TabIndex = 232
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.ForeColor = System.Drawing.Color.White
        Me.Label61.Location = New System.Drawing.Point(4, 13)
        Me.Label61.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(48, 13)
        Me.Label61.TabIndex = 236
        Me.Label61.Text = "Servicio:"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(533, 11)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 13)
        Me.Label4.TabIndex = 238
        Me.Label4.Text = "Cant:"
        '
        'Label67
        '
        Me.Label67.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label67.AutoSize = True
        Me.Label67.ForeColor = System.Drawing.Color.White
        Me.Label67.Location = New System.Drawing.Point(299, 13)
        Me.Label67.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(45, 13)
        Me.Label67.TabIndex = 237
        Me.Label67.Text = "Importe:"
        '
        'txtImporteServ
        '
        Me.txtImporteServ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtImporteServ.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtImporteServ.Location = New System.Drawing.Point(349, 9)
        Me.txtImporteServ.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtImporteServ.MaxLength = 50
        Me.txtImporteServ.Name = "txtImporteServ"
        Me.txtImporteServ.Size = New System.Drawing.Size(70, 20)
        Me.txtImporteServ.TabIndex = 233
        '
        'lblCliente
        '
        Me.lblCliente.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCliente.AutoEllipsis = True
        Me.lblCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCliente.ForeColor = System.Drawing.Color.White
        Me.lblCliente.Location = New System.Drawing.Point(86, 11)
        Me.lblCliente.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCliente.Name = "lblCliente"
        Me.lblCliente.Size = New System.Drawing.Size(439, 40)
        Me.lblCliente.TabIndex = 261
        Me.lblCliente.Text = "Pérez Juan"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(10, 13)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(42, 13)
        Me.Label3.TabIndex = 263
        Me.Label3.Text = "Cliente:"
        '
        'dgvServicios
        '
        Me.dgvServicios.AllowUserToAddRows = False
        Me.dgvServicios.AllowUserToDeleteRows = False
        Me.dgvServicios.AllowUserToOrderColumns = True
        Me.dgvServicios.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvServicios.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.dgvServicios.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvServicios.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvServicios.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvServicios.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCantidad, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.colBonificacion, Me.colIva, Me.costo, Me.colLinSubtotal})
        Me.dgvServicios.ContextMenuStrip = Me.cmsServicios
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvServicios.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvServicios.Location = New System.Drawing.Point(4, 105)
        Me.dgvServicios.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.dgvServicios.MultiSelect = False
        Me.dgvServicios.Name = "dgvServicios"
        Me.dgvServicios.ReadOnly = True
        Me.dgvServicios.RightToLeft = System.Windows.Forms.RightToLeft.No
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvServicios.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvServicios.RowHeadersVisible = False
        Me.dgvServicios.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvServicios.Size = New System.Drawing.Size(772, 73)
        Me.dgvServicios.TabIndex = 262
        '
        'colCantidad
        '
        Me.colCantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCantidad.DataPropertyName = "cantidad"
        Me.colCantidad.HeaderText = "#"
        Me.colCantidad.Name = "colCantidad"
        Me.colCantidad.ReadOnly = True
        Me.colCantidad.Width = 39
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "id"
        Me.DataGridViewTextBoxColumn2.HeaderText = "Idservicio"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Visible = False
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "vServicio"
        Me.DataGridViewTextBoxColumn3.HeaderText = "Servicio"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Width = 70
        '
        'colBonificacion
        '
        Me.colBonificacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colBonificacion.DataPropertyName = "bonificacion"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.Format = "C2"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.colBonificacion.DefaultCellStyle = DataGridViewCellStyle4
        Me.colBonificacion.HeaderText = "Bonif"
        Me.colBonificacion.Name = "colBonificacion"
        Me.colBonificacion.ReadOnly = True
        Me.colBonificacion.Width = 56
        '
        'colIva
        '
        Me.colIva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colIva.DataPropertyName = "iva"
        Me.colIva.HeaderText = "IVA"
        Me.colIva.Name = "colIva"
        Me.colIva.ReadOnly = True
        Me.colIva.Width = 49
        '
        'costo
        '
        Me.costo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.costo.DataPropertyName = "vImporte"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle5.Format = "C2"
        DataGridViewCellStyle5.NullValue = Nothing
        Me.costo.DefaultCellStyle = DataGridViewCellStyle5
        Me.costo.HeaderText = "Precio"
        Me.costo.Name = "costo"
        Me.costo.ReadOnly = True
        Me.costo.Width = 62
        '
        'colLinSubtotal
        '
        Me.colLinSubtotal.DataPropertyName = "vSubtotal"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Format = "C2"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.colLinSubtotal.DefaultCellStyle = DataGridViewCellStyle6
        Me.colLinSubtotal.HeaderText = "SubTotal"
        Me.colLinSubtotal.Name = "colLinSubtotal"
        Me.colLinSubtotal.ReadOnly = True
        '
        'tbcContrato
        '
        Me.tbcContrato.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbcContrato.Controls.Add(Me.tabEntrega)
        Me.tbcContrato.Controls.Add(Me.tabProducto)
        Me.tbcContrato.Controls.Add(Me.tabEntidad)
        Me.tbcContrato.Location = New System.Drawing.Point(4, 5)
        Me.tbcContrato.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tbcContrato.Name = "tbcContrato"
        Me.tbcContrato.SelectedIndex = 0
        Me.tbcContrato.Size = New System.Drawing.Size(772, 194)
        Me.tbcContrato.TabIndex = 261
        '
        'tabEntrega
        '
        Me.tabEntrega.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tabEntrega.Controls.Add(Me.pnlEntrega)
        Me.tabEntrega.Controls.Add(Me.dgvContratoEntrega)
        Me.tabEntrega.Location = New System.Drawing.Point(4, 22)
        Me.tabEntrega.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tabEntrega.Name = "tabEntrega"
        Me.tabEntrega.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tabEntrega.Size = New System.Drawing.Size(764, 168)
        Me.tabEntrega.TabIndex = 0
        Me.tabEntrega.Text = "Entrega"
        '
        'pnlEntrega
        '
        Me.pnlEntrega.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlEntrega.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.pnlEntrega.Controls.Add(Me.txtImporteEntr)
        Me.pnlEntrega.Controls.Add(Me.Label5)
        Me.pnlEntrega.Controls.Add(Me.Label1)
        Me.pnlEntrega.Controls.Add(Me.cbxTipoPago)
        Me.pnlEntrega.Controls.Add(Me.dtpHorario)
        Me.pnlEntrega.Controls.Add(Me.btnModificarClienteSuc)
        Me.pnlEntrega.Controls.Add(Me.btnAgregarEntrega)
        Me.pnlEntrega.Controls.Add(Me.btnAgregarClienteSuc)
        Me.pnlEntrega.Controls.Add(Me.cbxClienteSuc)
        Me.pnlEntrega.Controls.Add(Me.Label73)
        Me.pnlEntrega.Controls.Add(Me.Label75)
        Me.pnlEntrega.Controls.Add(Me.clbDias)
        Me.pnlEntrega.Controls.Add(Me.Label62)
        Me.pnlEntrega.Location = New System.Drawing.Point(4, 3)
        Me.pnlEntrega.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlEntrega.Name = "pnlEntrega"
        Me.pnlEntrega.Size = New System.Drawing.Size(756, 110)
        Me.pnlEntrega.TabIndex = 259
        '
        'txtImporteEntr
        '
        Me.txtImporteEntr.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtImporteEntr.Location = New System.Drawing.Point(316, 40)
        Me.txtImporteEntr.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtImporteEntr.MaxLength = 50
        Me.txtImporteEntr.Name = "txtImporteEntr"
        Me.txtImporteEntr.Size = New System.Drawing.Size(74, 20)
        Me.txtImporteEntr.TabIndex = 257
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(263, 44)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 13)
        Me.Label5.TabIndex = 256
        Me.Label5.Text = "Importe:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(398, 44)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 13)
        Me.Label1.TabIndex = 256
        Me.Label1.Text = "Tipo de pago:"
        '
        'cbxTipoPago
        '
        Me.cbxTipoPago.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxTipoPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipoPago.DropDownWidth = 300
        Me.cbxTipoPago.FormattingEnabled = True
        Me.cbxTipoPago.Location = New System.Drawing.Point(479, 40)
        Me.cbxTipoPago.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbxTipoPago.Name = "cbxTipoPago"
        Me.cbxTipoPago.Size = New System.Drawing.Size(266, 21)
        Me.cbxTipoPago.TabIndex = 246
        '
        'dtpHorario
        '
        Me.dtpHorario.CustomFormat = ""
        Me.dtpHorario.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtpHorario.Location = New System.Drawing.Point(135, 40)
        Me.dtpHorario.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.dtpHorario.Name = "dtpHorario"
        Me.dtpHorario.ShowUpDown = True
        Me.dtpHorario.Size = New System.Drawing.Size(119, 20)
        Me.dtpHorario.TabIndex = 251
        Me.dtpHorario.Value = New Date(2014, 2, 17, 12, 0, 0, 0)
        '
        'cbxClienteSuc
        '
        Me.cbxClienteSuc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxClienteSuc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxClienteSuc.DropDownWidth = 400
        Me.cbxClienteSuc.FormattingEnabled = True
        Me.cbxClienteSuc.Location = New System.Drawing.Point(135, 14)
        Me.cbxClienteSuc.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cbxClienteSuc.Name = "cbxClienteSuc"
        Me.cbxClienteSuc.Size = New System.Drawing.Size(490, 21)
        Me.cbxClienteSuc.TabIndex = 247
        '
        'Label73
        '
        Me.Label73.AutoSize = True
        Me.Label73.ForeColor = System.Drawing.Color.White
        Me.Label73.Location = New System.Drawing.Point(21, 18)
        Me.Label73.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(106, 13)
        Me.Label73.TabIndex = 254
        Me.Label73.Text = "Domicilio de entrega:"
        '
        'Label75
        '
        Me.Label75.AutoSize = True
        Me.Label75.ForeColor = System.Drawing.Color.White
        Me.Label75.Location = New System.Drawing.Point(83, 44)
        Me.Label75.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(44, 13)
        Me.Label75.TabIndex = 255
        Me.Label75.Text = "Horario:"
        '
        'clbDias
        '
        Me.clbDias.BackColor = System.Drawing.Color.FromArgb(CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.clbDias.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.clbDias.CheckOnClick = True
        Me.clbDias.ColumnWidth = 85
        Me.clbDias.ForeColor = System.Drawing.Color.White
        Me.clbDias.FormattingEnabled = True
        Me.clbDias.Items.AddRange(New Object() {"LUNES", "MARTES", "MIÉRCOLES", "JUEVES", "VIERNES", "SÁBADO", "DOMINGO"})
        Me.clbDias.Location = New System.Drawing.Point(135, 71)
        Me.clbDias.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.clbDias.MultiColumn = True
        Me.clbDias.Name = "clbDias"
        Me.clbDias.Size = New System.Drawing.Size(357, 30)
        Me.clbDias.TabIndex = 252
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.ForeColor = System.Drawing.Color.White
        Me.Label62.Location = New System.Drawing.Point(39, 71)
        Me.Label62.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(88, 26)
        Me.Label62.TabIndex = 253
        Me.Label62.Text = "Modalidad:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(días de servicio)"
        Me.Label62.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'dgvContratoEntrega
        '
        Me.dgvContratoEntrega.AllowUserToAddRows = False
        Me.dgvContratoEntrega.AllowUserToDeleteRows = False
        Me.dgvContratoEntrega.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvContratoEntrega.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.dgvContratoEntrega.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvContratoEntrega.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvContratoEntrega.ColumnHeadersVisible = False
        Me.dgvContratoEntrega.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colEntrDomicilio, Me.colEntrImporte, Me.colEntrHorario, Me.colEntrPago, Me.colEntrModalidad})
        Me.dgvContratoEntrega.ContextMenuStrip = Me.cmsContratoEntrega
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvContratoEntrega.DefaultCellStyle = DataGridViewCellStyle7
        Me.dgvContratoEntrega.Location = New System.Drawing.Point(4, 114)
        Me.dgvContratoEntrega.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.dgvContratoEntrega.Name = "dgvContratoEntrega"
        Me.dgvContratoEntrega.ReadOnly = True
        Me.dgvContratoEntrega.RowHeadersVisible = False
        Me.dgvContratoEntrega.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvContratoEntrega.Size = New System.Drawing.Size(759, 54)
        Me.dgvContratoEntrega.TabIndex = 258
        '
        'colEntrDomicilio
        '
        Me.colEntrDomicilio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colEntrDomicilio.DataPropertyName = "vDireccion"
        Me.colEntrDomicilio.HeaderText = "Domicilio"
        Me.colEntrDomicilio.Name = "colEntrDomicilio"
        Me.colEntrDomicilio.ReadOnly = True
        Me.colEntrDomicilio.Width = 5
        '
        'colEntrImporte
        '
        Me.colEntrImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colEntrImporte.DataPropertyName = "importe"
        DataGridViewCellStyle8.Format = "C2"
        DataGridViewCellStyle8.NullValue = Nothing
        Me.colEntrImporte.DefaultCellStyle = DataGridViewCellStyle8
        Me.colEntrImporte.HeaderText = "Importe"
        Me.colEntrImporte.Name = "colEntrImporte"
        Me.colEntrImporte.ReadOnly = True
        Me.colEntrImporte.Width = 5
        '
        'colEntrHorario
        '
        Me.colEntrHorario.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colEntrHorario.DataPropertyName = "horario"
        DataGridViewCellStyle9.Format = "t"
        DataGridViewCellStyle9.NullValue = Nothing
        Me.colEntrHorario.DefaultCellStyle = DataGridViewCellStyle9
        Me.colEntrHorario.HeaderText = "Horario"
        Me.colEntrHorario.Name = "colEntrHorario"
        Me.colEntrHorario.ReadOnly = True
        Me.colEntrHorario.Width = 5
        '
        'colEntrPago
        '
        Me.colEntrPago.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colEntrPago.DataPropertyName = "tipo_pago"
        Me.colEntrPago.HeaderText = "Pago"
        Me.colEntrPago.Name = "colEntrPago"
        Me.colEntrPago.ReadOnly = True
        Me.colEntrPago.Width = 5
        '
        'colEntrModalidad
        '
        Me.colEntrModalidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colEntrModalidad.DataPropertyName = "modalidad"
        Me.colEntrModalidad.HeaderText = "Modalidad"
        Me.colEntrModalidad.Name = "colEntrModalidad"
        Me.colEntrModalidad.ReadOnly = True
        Me.colEntrModalidad.Width = 5
        '
        'tabProducto
        '
        Me.tabProducto.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tabProducto.Controls.Add(Me.txtCodigoProd)
        Me.tabProducto.Controls.Add(Me.Label10)
        Me.tabProducto.Controls.Add(Me.Label9)
        Me.tabProducto.Controls.Add(Me.pnlDescripcionProd)
        Me.tabProducto.Controls.Add(Me.btnCancelarProd)
        Me.tabProducto.Controls.Add(Me.btnAgregarProd)
        Me.tabProducto.Controls.Add(Me.txtObservacionProd)
        Me.tabProducto.Controls.Add(Me.Label6)
        Me.tabProducto.Controls.Add(Me.btnBuscarProd)
        Me.tabProducto.Controls.Add(Me.dgvProductos)
        Me.tabProducto.ForeColor = System.Drawing.Color.White
        Me.tabProducto.Location = New System.Drawing.Point(4, 22)
        Me.tabProducto.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tabProducto.Name = "tabProducto"
        Me.tabProducto.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.tabProducto.Size = New System.Drawing.Size(764, 168)
        Me.tabProducto.TabIndex = 1
        Me.tabProducto.Text = "Producto"
        '
        'txtCodigoProd
        '
        Me.txtCodigoProd.Location = New System.Drawing.Point(123, 44)
        Me.txtCodigoProd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtCodigoProd.Multiline = True
        Me.txtCodigoProd.Name = "txtCodigoProd"
        Me.txtCodigoProd.Size = New System.Drawing.Size(232, 27)
        Me.txtCodigoProd.TabIndex = 10
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(65, 51)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(43, 13)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "Código:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(63, 19)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 13)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Producto:"
        '
        'pnlDescripcionProd
        '
        Me.pnlDescripcionProd.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlDescripcionProd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlDescripcionProd.Controls.Add(Me.lblDescripcionProd)
        Me.pnlDescripcionProd.Location = New System.Drawing.Point(123, 9)
        Me.pnlDescripcionProd.Name = "pnlDescripcionProd"
        Me.pnlDescripcionProd.Size = New System.Drawing.Size(591, 28)
        Me.pnlDescripcionProd.TabIndex = 7
        '
        'lblDescripcionProd
        '
        Me.lblDescripcionProd.AutoSize = True
        Me.lblDescripcionProd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescripcionProd.Location = New System.Drawing.Point(3, 5)
        Me.lblDescripcionProd.Name = "lblDescripcionProd"
        Me.lblDescripcionProd.Size = New System.Drawing.Size(0, 15)
        Me.lblDescripcionProd.TabIndex = 6
        '
        'txtObservacionProd
        '
        Me.txtObservacionProd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtObservacionProd.Location = New System.Drawing.Point(444, 44)
        Me.txtObservacionProd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtObservacionProd.Multiline = True
        Me.txtObservacionProd.Name = "txtObservacionProd"
        Me.txtObservacionProd.Size = New System.Drawing.Size(269, 27)
        Me.txtObservacionProd.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(366, 51)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(70, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Observación:"
        '
        'btnBuscarProd
        '
        Me.btnBuscarProd.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarProd.Image = CType(resources.GetObject("btnBuscarProd.Image"), System.Drawing.Image)
        Me.btnBuscarProd.Location = New System.Drawing.Point(14, 21)
        Me.btnBuscarProd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnBuscarProd.Name = "btnBuscarProd"
        Me.btnBuscarProd.Size = New System.Drawing.Size(41, 39)
        Me.btnBuscarProd.TabIndex = 1
        Me.btnBuscarProd.Tag = "Buscar Producto"
        Me.btnBuscarProd.UseVisualStyleBackColor = True
        '
        'dgvProductos
        '
        Me.dgvProductos.AllowUserToAddRows = False
        Me.dgvProductos.AllowUserToDeleteRows = False
        Me.dgvProductos.AllowUserToOrderColumns = True
        Me.dgvProductos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvProductos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvProductos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDescripcion, Me.colCodigo, Me.colObservacion, Me.ColPropiedades})
        Me.dgvProductos.ContextMenuStrip = Me.cmsProductos
        Me.dgvProductos.Location = New System.Drawing.Point(13, 81)
        Me.dgvProductos.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.dgvProductos.MultiSelect = False
        Me.dgvProductos.Name = "dgvProductos"
        Me.dgvProductos.ReadOnly = True
        Me.dgvProductos.RowHeadersVisible = False
        Me.dgvProductos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvProductos.Size = New System.Drawing.Size(735, 82)
        Me.dgvProductos.TabIndex = 0
        '
        'colDescripcion
        '
        Me.colDescripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colDescripcion.DataPropertyName = "ProdStkDescCompleta"
        Me.colDescripcion.HeaderText = "Producto"
        Me.colDescripcion.Name = "colDescripcion"
        Me.colDescripcion.ReadOnly = True
        Me.colDescripcion.Width = 75
        '
        'colCodigo
        '
        Me.colCodigo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCodigo.DataPropertyName = "codigo"
        Me.colCodigo.HeaderText = "Código"
        Me.colCodigo.Name = "colCodigo"
        Me.colCodigo.ReadOnly = True
        Me.colCodigo.Width = 65
        '
        'colObservacion
        '
        Me.colObservacion.DataPropertyName = "observacion"
        Me.colObservacion.HeaderText = "Observacion"
        Me.colObservacion.Name = "colObservacion"
        Me.colObservacion.ReadOnly = True
        '
        'ColPropiedades
        '
        Me.ColPropiedades.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.ColPropiedades.DataPropertyName = "vPropiedades"
        Me.ColPropiedades.HeaderText = "Propiedades"
        Me.ColPropiedades.Name = "ColPropiedades"
        Me.ColPropiedades.ReadOnly = True
        Me.ColPropiedades.Width = 91
        '
        'cmsProductos
        '
        Me.cmsProductos.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnQuitarProd, Me.btnModificarObservacion, Me.btnModificarCodigo})
        Me.cmsProductos.Name = "cmsProductos"
        Me.cmsProductos.Size = New System.Drawing.Size(195, 70)
        '
        'btnQuitarProd
        '
        Me.btnQuitarProd.Name = "btnQuitarProd"
        Me.btnQuitarProd.Size = New System.Drawing.Size(194, 22)
        Me.btnQuitarProd.Text = "Quitar"
        '
        'btnModificarObservacion
        '
        Me.btnModificarObservacion.Name = "btnModificarObservacion"
        Me.btnModificarObservacion.Size = New System.Drawing.Size(194, 22)
        Me.btnModificarObservacion.Text = "Modificar Observación"
        '
        'btnModificarCodigo
        '
        Me.btnModificarCodigo.Name = "btnModificarCodigo"
        Me.btnModificarCodigo.Size = New System.Drawing.Size(194, 22)
        Me.btnModificarCodigo.Text = "Modificar Código"
        '
        'tabEntidad
        '
        Me.tabEntidad.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tabEntidad.Controls.Add(Me.cbxTipoRelacion)
        Me.tabEntidad.Controls.Add(Me.lblTipoVinculo)
        Me.tabEntidad.Controls.Add(Me.lblDiasCarencia)
        Me.tabEntidad.Controls.Add(Me.nudDiasCarencia)
        Me.tabEntidad.Controls.Add(Me.lblEntidad)
        Me.tabEntidad.Controls.Add(Me.pnlApeyNomEntidad)
        Me.tabEntidad.Controls.Add(Me.btnCancelarEntidad)
        Me.tabEntidad.Controls.Add(Me.btnAgregarEntidad)
        Me.tabEntidad.Controls.Add(Me.btnBuscarEntidad)
        Me.tabEntidad.Controls.Add(Me.dgvEntidad)
        Me.tabEntidad.Location = New System.Drawing.Point(4, 22)
        Me.tabEntidad.Name = "tabEntidad"
        Me.tabEntidad.Padding = New System.Windows.Forms.Padding(3)
        Me.tabEntidad.Size = New System.Drawing.Size(764, 168)
        Me.tabEntidad.TabIndex = 2
        Me.tabEntidad.Text = "Entidad"
        '
        'cbxTipoRelacion
        '
        Me.cbxTipoRelacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipoRelacion.FormattingEnabled = True
        Me.cbxTipoRelacion.Location = New System.Drawing.Point(356, 49)
        Me.cbxTipoRelacion.Name = "cbxTipoRelacion"
        Me.cbxTipoRelacion.Size = New System.Drawing.Size(203, 21)
        Me.cbxTipoRelacion.TabIndex = 49
        '
        'lblTipoVinculo
        '
        Me.lblTipoVinculo.AutoSize = True
        Me.lblTipoVinculo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipoVinculo.ForeColor = System.Drawing.Color.White
        Me.lblTipoVinculo.Location = New System.Drawing.Point(251, 52)
        Me.lblTipoVinculo.Name = "lblTipoVinculo"
        Me.lblTipoVinculo.Size = New System.Drawing.Size(99, 13)
        Me.lblTipoVinculo.TabIndex = 50
        Me.lblTipoVinculo.Text = "Tipo de Vínculo:"
        '
        'lblDiasCarencia
        '
        Me.lblDiasCarencia.AutoSize = True
        Me.lblDiasCarencia.ForeColor = System.Drawing.Color.White
        Me.lblDiasCarencia.Location = New System.Drawing.Point(565, 52)
        Me.lblDiasCarencia.Name = "lblDiasCarencia"
        Me.lblDiasCarencia.Size = New System.Drawing.Size(78, 13)
        Me.lblDiasCarencia.TabIndex = 20
        Me.lblDiasCarencia.Text = "Días Carencia:"
        '
        'nudDiasCarencia
        '
        Me.nudDiasCarencia.Location = New System.Drawing.Point(647, 50)
        Me.nudDiasCarencia.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.nudDiasCarencia.Name = "nudDiasCarencia"
        Me.nudDiasCarencia.Size = New System.Drawing.Size(68, 20)
        Me.nudDiasCarencia.TabIndex = 19
        '
        'lblEntidad
        '
        Me.lblEntidad.AutoSize = True
        Me.lblEntidad.ForeColor = System.Drawing.Color.White
        Me.lblEntidad.Location = New System.Drawing.Point(64, 16)
        Me.lblEntidad.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEntidad.Name = "lblEntidad"
        Me.lblEntidad.Size = New System.Drawing.Size(46, 13)
        Me.lblEntidad.TabIndex = 18
        Me.lblEntidad.Text = "Entidad:"
        '
        'pnlApeyNomEntidad
        '
        Me.pnlApeyNomEntidad.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlApeyNomEntidad.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlApeyNomEntidad.Controls.Add(Me.lblApeYNomEntidad)
        Me.pnlApeyNomEntidad.Controls.Add(Me.Label13)
        Me.pnlApeyNomEntidad.Location = New System.Drawing.Point(124, 8)
        Me.pnlApeyNomEntidad.Name = "pnlApeyNomEntidad"
        Me.pnlApeyNomEntidad.Size = New System.Drawing.Size(591, 28)
        Me.pnlApeyNomEntidad.TabIndex = 17
        '
        'lblApeYNomEntidad
        '
        Me.lblApeYNomEntidad.AutoSize = True
        Me.lblApeYNomEntidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApeYNomEntidad.Location = New System.Drawing.Point(6, 6)
        Me.lblApeYNomEntidad.Name = "lblApeYNomEntidad"
        Me.lblApeYNomEntidad.Size = New System.Drawing.Size(0, 15)
        Me.lblApeYNomEntidad.TabIndex = 7
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(3, 5)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(0, 15)
        Me.Label13.TabIndex = 6
        '
        'btnBuscarEntidad
        '
        Me.btnBuscarEntidad.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarEntidad.Image = CType(resources.GetObject("btnBuscarEntidad.Image"), System.Drawing.Image)
        Me.btnBuscarEntidad.Location = New System.Drawing.Point(15, 22)
        Me.btnBuscarEntidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnBuscarEntidad.Name = "btnBuscarEntidad"
        Me.btnBuscarEntidad.Size = New System.Drawing.Size(41, 39)
        Me.btnBuscarEntidad.TabIndex = 12
        Me.btnBuscarEntidad.Tag = "Buscar Entidad"
        Me.btnBuscarEntidad.UseVisualStyleBackColor = True
        '
        'dgvEntidad
        '
        Me.dgvEntidad.AllowUserToAddRows = False
        Me.dgvEntidad.AllowUserToDeleteRows = False
        Me.dgvEntidad.AllowUserToOrderColumns = True
        Me.dgvEntidad.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvEntidad.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colApeYNom, Me.colDni, Me.colRelacion, Me.colDiasCarencia})
        Me.dgvEntidad.ContextMenuStrip = Me.cmsEntidades
        Me.dgvEntidad.Location = New System.Drawing.Point(13, 82)
        Me.dgvEntidad.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.dgvEntidad.MultiSelect = False
        Me.dgvEntidad.Name = "dgvEntidad"
        Me.dgvEntidad.ReadOnly = True
        Me.dgvEntidad.RowHeadersVisible = False
        Me.dgvEntidad.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvEntidad.Size = New System.Drawing.Size(736, 81)
        Me.dgvEntidad.TabIndex = 11
        '
        'colApeYNom
        '
        Me.colApeYNom.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colApeYNom.DataPropertyName = "vApeyNom"
        Me.colApeYNom.HeaderText = "Apellido y Nombre"
        Me.colApeYNom.Name = "colApeYNom"
        Me.colApeYNom.ReadOnly = True
        Me.colApeYNom.Width = 117
        '
        'colDni
        '
        Me.colDni.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colDni.DataPropertyName = "vNroDocumento"
        Me.colDni.HeaderText = "D.N.I."
        Me.colDni.Name = "colDni"
        Me.colDni.ReadOnly = True
        Me.colDni.Width = 60
        '
        'colRelacion
        '
        Me.colRelacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colRelacion.DataPropertyName = "vRelacionAdic"
        Me.colRelacion.HeaderText = "Relación"
        Me.colRelacion.Name = "colRelacion"
        Me.colRelacion.ReadOnly = True
        Me.colRelacion.Width = 74
        '
        'colDiasCarencia
        '
        Me.colDiasCarencia.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colDiasCarencia.DataPropertyName = "dias_carencia"
        Me.colDiasCarencia.HeaderText = "Días Carencia"
        Me.colDiasCarencia.Name = "colDiasCarencia"
        Me.colDiasCarencia.ReadOnly = True
        '
        'cmsEntidades
        '
        Me.cmsEntidades.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnQuitarEntidad, Me.btnModificarEntidad})
        Me.cmsEntidades.Name = "cmsEntidades"
        Me.cmsEntidades.Size = New System.Drawing.Size(126, 48)
        '
        'btnQuitarEntidad
        '
        Me.btnQuitarEntidad.Name = "btnQuitarEntidad"
        Me.btnQuitarEntidad.Size = New System.Drawing.Size(125, 22)
        Me.btnQuitarEntidad.Text = "Quitar"
        '
        'btnModificarEntidad
        '
        Me.btnModificarEntidad.Name = "btnModificarEntidad"
        Me.btnModificarEntidad.Size = New System.Drawing.Size(125, 22)
        Me.btnModificarEntidad.Text = "Modificar"
        '
        'txtObservacion
        '
        Me.txtObservacion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtObservacion.Location = New System.Drawing.Point(240, 462)
        Me.txtObservacion.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtObservacion.Multiline = True
        Me.txtObservacion.Name = "txtObservacion"
        Me.txtObservacion.Size = New System.Drawing.Size(531, 41)
        Me.txtObservacion.TabIndex = 254
        '
        'lblTotal
        '
        Me.lblTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotal.AutoSize = True
        Me.lblTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTotal.Location = New System.Drawing.Point(19, 511)
        Me.lblTotal.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(45, 18)
        Me.lblTotal.TabIndex = 260
        Me.lblTotal.Text = "Total:"
        '
        'nudDiaCobro
        '
        Me.nudDiaCobro.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.nudDiaCobro.Location = New System.Drawing.Point(490, 427)
        Me.nudDiaCobro.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.nudDiaCobro.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudDiaCobro.Name = "nudDiaCobro"
        Me.nudDiaCobro.Size = New System.Drawing.Size(47, 20)
        Me.nudDiaCobro.TabIndex = 266
        Me.nudDiaCobro.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.Location = New System.Drawing.Point(671, 510)
        Me.btnCancelar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(87, 26)
        Me.btnCancelar.TabIndex = 250
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'dtpFechaFin
        '
        Me.dtpFechaFin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dtpFechaFin.CustomFormat = "HH:ss"
        Me.dtpFechaFin.Enabled = False
        Me.dtpFechaFin.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaFin.Location = New System.Drawing.Point(115, 483)
        Me.dtpFechaFin.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.dtpFechaFin.MinDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dtpFechaFin.Name = "dtpFechaFin"
        Me.dtpFechaFin.Size = New System.Drawing.Size(117, 20)
        Me.dtpFechaFin.TabIndex = 253
        '
        'btnGuardar
        '
        Me.btnGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGuardar.Location = New System.Drawing.Point(568, 510)
        Me.btnGuardar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(87, 26)
        Me.btnGuardar.TabIndex = 249
        Me.btnGuardar.Text = " Guardar"
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(413, 431)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(74, 13)
        Me.Label8.TabIndex = 265
        Me.Label8.Text = "Día de Cobro:"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(151, 460)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 13)
        Me.Label2.TabIndex = 255
        Me.Label2.Text = "Observaciones:"
        '
        'cbxFormaPago
        '
        Me.cbxFormaPago.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbxFormaPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFormaPago.FormattingEnabled = True
        Me.cbxFormaPago.Location = New System.Drawing.Point(115, 427)
        Me.cbxFormaPago.Name = "cbxFormaPago"
        Me.cbxFormaPago.Size = New System.Drawing.Size(292, 21)
        Me.cbxFormaPago.TabIndex = 264
        '
        'chkFechaFin
        '
        Me.chkFechaFin.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkFechaFin.AutoSize = True
        Me.chkFechaFin.ForeColor = System.Drawing.Color.White
        Me.chkFechaFin.Location = New System.Drawing.Point(21, 486)
        Me.chkFechaFin.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkFechaFin.Name = "chkFechaFin"
        Me.chkFechaFin.Size = New System.Drawing.Size(89, 17)
        Me.chkFechaFin.TabIndex = 257
        Me.chkFechaFin.Text = "Válido Hasta:"
        Me.chkFechaFin.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(19, 431)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(82, 13)
        Me.Label7.TabIndex = 263
        Me.Label7.Text = "Forma de Pago:"
        '
        'chkConciliado
        '
        Me.chkConciliado.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkConciliado.AutoSize = True
        Me.chkConciliado.Checked = True
        Me.chkConciliado.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkConciliado.ForeColor = System.Drawing.Color.White
        Me.chkConciliado.Location = New System.Drawing.Point(21, 462)
        Me.chkConciliado.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkConciliado.Name = "chkConciliado"
        Me.chkConciliado.Size = New System.Drawing.Size(75, 17)
        Me.chkConciliado.TabIndex = 262
        Me.chkConciliado.Text = "Conciliado"
        Me.chkConciliado.UseVisualStyleBackColor = True
        '
        'FrmContratoServicio
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.btnModificarFechaInicio)
        Me.Controls.Add(Me.lblFechaInicio)
        Me.Controls.Add(Me.dtpFechaInicio)
        Me.Controls.Add(Me.txtObservacion)
        Me.Controls.Add(Me.nudDiaCobro)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.spcTodo)
        Me.Controls.Add(Me.chkConciliado)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.dtpFechaFin)
        Me.Controls.Add(Me.cbxFormaPago)
        Me.Controls.Add(Me.chkFechaFin)
        Me.Controls.Add(Me.btnGuardar)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "FrmContratoServicio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Contrato de servicio"
        Me.cmsContratoEntrega.ResumeLayout(False)
        Me.cmsServicios.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.Panel1.ResumeLayout(False)
        Me.spcTodo.Panel1.PerformLayout()
        Me.spcTodo.Panel2.ResumeLayout(False)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.ResumeLayout(False)
        Me.pnlNroComprobante.ResumeLayout(False)
        Me.pnlNroComprobante.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.nudDiasCarenciaServ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCant, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvServicios, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbcContrato.ResumeLayout(False)
        Me.tabEntrega.ResumeLayout(False)
        Me.pnlEntrega.ResumeLayout(False)
        Me.pnlEntrega.PerformLayout()
        CType(Me.dgvContratoEntrega, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabProducto.ResumeLayout(False)
        Me.tabProducto.PerformLayout()
        Me.pnlDescripcionProd.ResumeLayout(False)
        Me.pnlDescripcionProd.PerformLayout()
        CType(Me.dgvProductos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsProductos.ResumeLayout(False)
        Me.tabEntidad.ResumeLayout(False)
        Me.tabEntidad.PerformLayout()
        CType(Me.nudDiasCarencia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlApeyNomEntidad.ResumeLayout(False)
        Me.pnlApeyNomEntidad.PerformLayout()
        CType(Me.dgvEntidad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsEntidades.ResumeLayout(False)
        CType(Me.nudDiaCobro, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
