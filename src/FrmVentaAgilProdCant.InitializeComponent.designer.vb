Partial Class FrmVentaAgilProdCant
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmVentaAgilProdCant))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.spcTodo = New System.Windows.Forms.SplitContainer()
        Me.spcArriba = New System.Windows.Forms.SplitContainer()
        Me.btnModificarCliente = New System.Windows.Forms.Button()
        Me.txtCliente = New System.Windows.Forms.TextBox()
        Me.btnBuscarCliente = New System.Windows.Forms.Button()
        Me.pbxCliente = New System.Windows.Forms.PictureBox()
        Me.lblTelefono = New System.Windows.Forms.Label()
        Me.lblCliente = New System.Windows.Forms.Label()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnGuardarVenta = New System.Windows.Forms.Button()
        Me.tsAcciones = New System.Windows.Forms.ToolStrip()
        Me.tsMenu = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnVerFacturas = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnReimprimirComanda = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImprimirUltFac = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnNCUltFac = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAnularUltFac = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsSeparador1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnConfigurarImpresoraComanda = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnReintentarArca = New System.Windows.Forms.Button()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.txtNro = New System.Windows.Forms.TextBox()
        Me.cbxTipo = New System.Windows.Forms.ComboBox()
        Me.lblUsuario = New System.Windows.Forms.Label()
        Me.spcCuerpo = New System.Windows.Forms.SplitContainer()
        Me.spcIzq = New System.Windows.Forms.SplitContainer()
        Me.lblPrecio = New System.Windows.Forms.Label()
        Me.lblFacturaLineaDesc = New System.Windows.Forms.Label()
        Me.pbxProducto = New System.Windows.Forms.PictureBox()
        Me.spcIzqAb = New System.Windows.Forms.SplitContainer()
        Me.flpSubtotales = New System.Windows.Forms.FlowLayoutPanel()
        Me.lblListaPrecios = New System.Windows.Forms.Label()
        Me.lblCambio = New System.Windows.Forms.Label()
        Me.lblTitCambio = New System.Windows.Forms.Label()
        Me.lblPagos = New System.Windows.Forms.Label()
        Me.lblTitPagos = New System.Windows.Forms.Label()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.lblTitTotal = New System.Windows.Forms.Label()
        Me.spcIzqComanda = New System.Windows.Forms.SplitContainer()
        Me.lblInfoCotizacion = New System.Windows.Forms.Label()
        Me.btnEnvio = New System.Windows.Forms.Button()
        Me.btnLocal = New System.Windows.Forms.Button()
        Me.btnReserva = New System.Windows.Forms.Button()
        Me.spcDcha = New System.Windows.Forms.SplitContainer()
        Me.spcAccesoRapido = New System.Windows.Forms.SplitContainer()
        Me.lblDeposito = New System.Windows.Forms.Label()
        Me.btnDeposito = New System.Windows.Forms.Button()
        Me.btnProdVolver = New System.Windows.Forms.PictureBox()
        Me.btnProdIzq = New System.Windows.Forms.PictureBox()
        Me.flpProductos = New System.Windows.Forms.FlowLayoutPanel()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.lblObs = New System.Windows.Forms.Label()
        Me.chkObservaciones = New System.Windows.Forms.CheckBox()
        Me.txtObservaciones = New System.Windows.Forms.TextBox()
        Me.pbxMostrarAccRap = New System.Windows.Forms.PictureBox()
        Me.btnAgregarPromocion = New System.Windows.Forms.Button()
        Me.lblCant = New System.Windows.Forms.Label()
        Me.btnCantidad = New System.Windows.Forms.Button()
        Me.dgvLineas = New System.Windows.Forms.DataGridView()
        Me.colCant = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCodigo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDetalle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromocion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSubtotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsLinea = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnQuitarLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModifCantLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarImporte = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnQuitarBonificacion = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAgregarProducto = New System.Windows.Forms.Button()
        Me.txtCodigo = New System.Windows.Forms.TextBox()
        Me.btnAgregarConcepto = New System.Windows.Forms.Button()
        Me.ttp = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrDep = New System.Windows.Forms.Timer(Me.components)
        Me.tmrMje = New System.Windows.Forms.Timer(Me.components)
        Me.erpWarning = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ttpReintentar = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcTodo.Panel1.SuspendLayout()
        Me.spcTodo.Panel2.SuspendLayout()
        Me.spcTodo.SuspendLayout()
        CType(Me.spcArriba, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcArriba.Panel1.SuspendLayout()
        Me.spcArriba.Panel2.SuspendLayout()
        Me.spcArriba.SuspendLayout()
        CType(Me.pbxCliente, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsAcciones.SuspendLayout()
        CType(Me.spcCuerpo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcCuerpo.Panel1.SuspendLayout()
        Me.spcCuerpo.Panel2.SuspendLayout()
        Me.spcCuerpo.SuspendLayout()
        CType(Me.spcIzq, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcIzq.Panel1.SuspendLayout()
        Me.spcIzq.Panel2.SuspendLayout()
        Me.spcIzq.SuspendLayout()
        CType(Me.pbxProducto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcIzqAb, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcIzqAb.Panel1.SuspendLayout()
        Me.spcIzqAb.Panel2.SuspendLayout()
        Me.spcIzqAb.SuspendLayout()
        Me.flpSubtotales.SuspendLayout()
        CType(Me.spcIzqComanda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcIzqComanda.Panel1.SuspendLayout()
        Me.spcIzqComanda.Panel2.SuspendLayout()
        Me.spcIzqComanda.SuspendLayout()
        CType(Me.spcDcha, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcDcha.Panel1.SuspendLayout()
        Me.spcDcha.Panel2.SuspendLayout()
        Me.spcDcha.SuspendLayout()
        CType(Me.spcAccesoRapido, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcAccesoRapido.Panel1.SuspendLayout()
        Me.spcAccesoRapido.Panel2.SuspendLayout()
        Me.spcAccesoRapido.SuspendLayout()
        CType(Me.btnProdVolver, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnProdIzq, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.flpProductos.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxMostrarAccRap, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLinea.SuspendLayout()
        CType(Me.erpWarning, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.spcTodo.Panel1.Controls.Add(Me.spcArriba)
        '
        'spcTodo.Panel2
        '
        Me.spcTodo.Panel2.Controls.Add(Me.spcCuerpo)
        Me.spcTodo.Size = New System.Drawing.Size(764, 521)
        Me.spcTodo.SplitterDistance = 65
        Me.spcTodo.TabIndex = 0
        '
        'spcArriba
        '
        Me.spcArriba.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcArriba.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcArriba.Location = New System.Drawing.Point(0, 0)
        Me.spcArriba.Name = "spcArriba"
        '
        'spcArriba.Panel1
        '
        Me.spcArriba.Panel1.Controls.Add(Me.btnModificarCliente)
        Me.spcArriba.Panel1.Controls.Add(Me.txtCliente)
        Me.spcArriba.Panel1.Controls.Add(Me.btnBuscarCliente)
        Me.spcArriba.Panel1.Controls.Add(Me.pbxCliente)
        Me.spcArriba.Panel1.Controls.Add(Me.lblTelefono)
        Me.spcArriba.Panel1.Controls.Add(Me.lblCliente)
        Me.spcArriba.Panel1.Controls.Add(Me.btnCancelar)
        Me.spcArriba.Panel1.Controls.Add(Me.btnGuardarVenta)
        '
        'spcArriba.Panel2
        '
        Me.spcArriba.Panel2.Controls.Add(Me.tsAcciones)
        Me.spcArriba.Panel2.Controls.Add(Me.btnReintentarArca)
        Me.spcArriba.Panel2.Controls.Add(Me.cbxPtoVta)
        Me.spcArriba.Panel2.Controls.Add(Me.txtNro)
        Me.spcArriba.Panel2.Controls.Add(Me.cbxTipo)
        Me.spcArriba.Panel2.Controls.Add(Me.lblUsuario)
        Me.spcArriba.Size = New System.Drawing.Size(764, 65)
        Me.spcArriba.SplitterDistance = 399
        Me.spcArriba.SplitterWidth = 8
        Me.spcArriba.TabIndex = 5
        '
        'btnModificarCliente
        '
        Me.btnModificarCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnModificarCliente.Image = My.Resources.Resources.modif
        Me.btnModificarCliente.Location = New System.Drawing.Point(372, 3)
        Me.btnModificarCliente.Name = "btnModificarCliente"
        Me.btnModificarCliente.Size = New System.Drawing.Size(30, 30)
        Me.btnModificarCliente.TabIndex = 10
        Me.btnModificarCliente.UseVisualStyleBackColor = True
        '
        'txtCliente
        '
        Me.txtCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCliente.Location = New System.Drawing.Point(254, 5)
        Me.txtCliente.Name = "txtCliente"
        Me.txtCliente.Size = New System.Drawing.Size(83, 24)
        Me.txtCliente.TabIndex = 9
        Me.ttp.SetToolTip(Me.txtCliente, "Busca por: Teléfono, Apellido, Nombre o DNI")
        '
        'btnBuscarCliente
        '
        Me.btnBuscarCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarCliente.Image = My.Resources.Resources.buscar
        Me.btnBuscarCliente.Location = New System.Drawing.Point(340, 3)
        Me.btnBuscarCliente.Name = "btnBuscarCliente"
        Me.btnBuscarCliente.Size = New System.Drawing.Size(30, 30)
        Me.btnBuscarCliente.TabIndex = 8
        Me.btnBuscarCliente.UseVisualStyleBackColor = True
        '
        'pbxCliente
        '
        Me.pbxCliente.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.pbxCliente.Image = My.Resources.Resources.client
        Me.pbxCliente.Location = New System.Drawing.Point(198, 6)
        Me.pbxCliente.Name = "pbxCliente"
        Me.pbxCliente.Size = New System.Drawing.Size(50, 50)
        Me.pbxCliente.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbxCliente.TabIndex = 6
        Me.pbxCliente.TabStop = False
        '
        'lblTelefono
        '
        Me.lblTelefono.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTelefono.AutoEllipsis = True
        Me.lblTelefono.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTelefono.Location = New System.Drawing.Point(405, 6)
        Me.lblTelefono.Name = "lblTelefono"
        Me.lblTelefono.Size = New System.Drawing.Size(0, 23)
        Me.lblTelefono.TabIndex = 7
        Me.lblTelefono.Text = "000-0000000"
        Me.lblTelefono.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCliente
        '
        Me.lblCliente.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCliente.AutoEllipsis = True
        Me.lblCliente.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCliente.Location = New System.Drawing.Point(254, 34)
        Me.lblCliente.Name = "lblCliente"
        Me.lblCliente.Size = New System.Drawing.Size(120, 23)
        Me.lblCliente.TabIndex = 7
        Me.lblCliente.Text = "CONSUMIDOR FINAL"
        Me.lblCliente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnCancelar
        '
        Me.btnCancelar.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Location = New System.Drawing.Point(91, 2)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(83, 59)
        Me.btnCancelar.TabIndex = 4
        Me.btnCancelar.Text = "Descartar"
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnGuardarVenta
        '
        Me.btnGuardarVenta.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGuardarVenta.Location = New System.Drawing.Point(2, 2)
        Me.btnGuardarVenta.Name = "btnGuardarVenta"
        Me.btnGuardarVenta.Size = New System.Drawing.Size(83, 59)
        Me.btnGuardarVenta.TabIndex = 5
        Me.btnGuardarVenta.Text = "Guardar"
        Me.btnGuardarVenta.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnGuardarVenta.UseVisualStyleBackColor = True
        '
        'tsAcciones
        '
        Me.tsAcciones.Dock = System.Windows.Forms.DockStyle.None
        Me.tsAcciones.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsAcciones.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsMenu})
        Me.tsAcciones.Location = New System.Drawing.Point(247, 3)
        Me.tsAcciones.Name = "tsAcciones"
        Me.tsAcciones.Size = New System.Drawing.Size(32, 25)
        Me.tsAcciones.TabIndex = 9
        Me.tsAcciones.Text = "ToolStrip1"
        '
        'tsMenu
        '
        Me.tsMenu.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnVerFacturas, Me.ToolStripSeparator1, Me.btnReimprimirComanda, Me.btnImprimirUltFac, Me.btnNCUltFac, Me.btnAnularUltFac, Me.tsSeparador1, Me.btnConfigurarImpresoraComanda})
        Me.tsMenu.Image = CType(resources.GetObject("tsMenu.Image"), System.Drawing.Image)
        Me.tsMenu.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsMenu.Name = "tsMenu"
        Me.tsMenu.Size = New System.Drawing.Size(29, 22)
        Me.tsMenu.Text = "Otras Funciones"
        '
        'btnVerFacturas
        '
        Me.btnVerFacturas.Name = "btnVerFacturas"
        Me.btnVerFacturas.Size = New System.Drawing.Size(273, 22)
        Me.btnVerFacturas.Text = "Ver Facturas"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(270, 6)
        '
        'btnReimprimirComanda
        '
        Me.btnReimprimirComanda.Name = "btnReimprimirComanda"
        Me.btnReimprimirComanda.Size = New System.Drawing.Size(273, 22)
        Me.btnReimprimirComanda.Text = "Reimprimir Última Comanda"
        '
        'btnImprimirUltFac
        '
        Me.btnImprimirUltFac.Name = "btnImprimirUltFac"
        Me.btnImprimirUltFac.Size = New System.Drawing.Size(273, 22)
        Me.btnImprimirUltFac.Text = "Conciliar Último Comprobante"
        '
        'btnNCUltFac
        '
        Me.btnNCUltFac.Name = "btnNCUltFac"
        Me.btnNCUltFac.Size = New System.Drawing.Size(273, 22)
        Me.btnNCUltFac.Text = "Devolver Última Factura"
        '
        'btnAnularUltFac
        '
        Me.btnAnularUltFac.Name = "btnAnularUltFac"
        Me.btnAnularUltFac.Size = New System.Drawing.Size(273, 22)
        Me.btnAnularUltFac.Text = "Anular Último Comprobante"
        '
        'tsSeparador1
        '
        Me.tsSeparador1.Name = "tsSeparador1"
        Me.tsSeparador1.Size = New System.Drawing.Size(270, 6)
        '
        'btnConfigurarImpresoraComanda
        '
        Me.btnConfigurarImpresoraComanda.Name = "btnConfigurarImpresoraComanda"
        Me.btnConfigurarImpresoraComanda.Size = New System.Drawing.Size(273, 22)
        Me.btnConfigurarImpresoraComanda.Text = "Configurar Impresora para Comandas"
        '
        'btnReintentarArca
        '
        Me.btnReintentarArca.Font = New System.Drawing.Font("Segoe UI Symbol", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReintentarArca.Image = My.Resources.Resources.actualizar
        Me.btnReintentarArca.Location = New System.Drawing.Point(279, 29)
        Me.btnReintentarArca.Name = "btnReintentarArca"
        Me.btnReintentarArca.Size = New System.Drawing.Size(28, 30)
        Me.btnReintentarArca.TabIndex = 11
        Me.btnReintentarArca.UseVisualStyleBackColor = True
        Me.btnReintentarArca.Visible = False
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(80, 29)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(88, 32)
        Me.cbxPtoVta.TabIndex = 7
        '
        'txtNro
        '
        Me.txtNro.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNro.Location = New System.Drawing.Point(174, 29)
        Me.txtNro.Name = "txtNro"
        Me.txtNro.Size = New System.Drawing.Size(101, 29)
        Me.txtNro.TabIndex = 6
        Me.txtNro.Text = "00000001"
        '
        'cbxTipo
        '
        Me.cbxTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxTipo.FormattingEnabled = True
        Me.cbxTipo.Location = New System.Drawing.Point(8, 29)
        Me.cbxTipo.Name = "cbxTipo"
        Me.cbxTipo.Size = New System.Drawing.Size(66, 32)
        Me.cbxTipo.TabIndex = 8
        '
        'lblUsuario
        '
        Me.lblUsuario.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUsuario.AutoEllipsis = True
        Me.lblUsuario.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUsuario.Location = New System.Drawing.Point(8, 2)
        Me.lblUsuario.Name = "lblUsuario"
        Me.lblUsuario.Size = New System.Drawing.Size(231, 23)
        Me.lblUsuario.TabIndex = 5
        Me.lblUsuario.Text = "USUARIO"
        Me.lblUsuario.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'spcCuerpo
        '
        Me.spcCuerpo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcCuerpo.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcCuerpo.IsSplitterFixed = True
        Me.spcCuerpo.Location = New System.Drawing.Point(0, 0)
        Me.spcCuerpo.Name = "spcCuerpo"
        '
        'spcCuerpo.Panel1
        '
        Me.spcCuerpo.Panel1.Controls.Add(Me.spcIzq)
        '
        'spcCuerpo.Panel2
        '
        Me.spcCuerpo.Panel2.Controls.Add(Me.spcDcha)
        Me.spcCuerpo.Size = New System.Drawing.Size(764, 452)
        Me.spcCuerpo.SplitterDistance = 302
        Me.spcCuerpo.TabIndex = 0
        '
        'spcIzq
        '
        Me.spcIzq.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcIzq.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcIzq.Location = New System.Drawing.Point(0, 0)
        Me.spcIzq.Name = "spcIzq"
        Me.spcIzq.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcIzq.Panel1
        '
        Me.spcIzq.Panel1.Controls.Add(Me.lblPrecio)
        Me.spcIzq.Panel1.Controls.Add(Me.lblFacturaLineaDesc)
        Me.spcIzq.Panel1.Controls.Add(Me.pbxProducto)
        '
        'spcIzq.Panel2
        '
        Me.spcIzq.Panel2.Controls.Add(Me.spcIzqAb)
        Me.spcIzq.Size = New System.Drawing.Size(302, 452)
        Me.spcIzq.SplitterDistance = 143
        Me.spcIzq.TabIndex = 0
        '
        'lblPrecio
        '
        Me.lblPrecio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPrecio.AutoEllipsis = True
        Me.lblPrecio.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrecio.Location = New System.Drawing.Point(12, 54)
        Me.lblPrecio.Name = "lblPrecio"
        Me.lblPrecio.Size = New System.Drawing.Size(287, 39)
        Me.lblPrecio.TabIndex = 1
        Me.lblPrecio.Text = "$140,00"
        Me.lblPrecio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFacturaLineaDesc
        '
        Me.lblFacturaLineaDesc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFacturaLineaDesc.AutoEllipsis = True
        Me.lblFacturaLineaDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFacturaLineaDesc.Location = New System.Drawing.Point(12, 6)
        Me.lblFacturaLineaDesc.Name = "lblFacturaLineaDesc"
        Me.lblFacturaLineaDesc.Size = New System.Drawing.Size(287, 48)
        Me.lblFacturaLineaDesc.TabIndex = 1
        Me.lblFacturaLineaDesc.Text = "MILANESA DE POLLO NAPOLITANA CON PAPAS FRITAS"
        Me.lblFacturaLineaDesc.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'pbxProducto
        '
        Me.pbxProducto.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.pbxProducto.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.pbxProducto.Image = My.Resources.Resources.garantia_prov
        Me.pbxProducto.Location = New System.Drawing.Point(81, 96)
        Me.pbxProducto.Name = "pbxProducto"
        Me.pbxProducto.Size = New System.Drawing.Size(140, 140)
        Me.pbxProducto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbxProducto.TabIndex = 0
        Me.pbxProducto.TabStop = False
        '
        'spcIzqAb
        '
        Me.spcIzqAb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcIzqAb.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcIzqAb.IsSplitterFixed = True
        Me.spcIzqAb.Location = New System.Drawing.Point(0, 0)
        Me.spcIzqAb.Name = "spcIzqAb"
        Me.spcIzqAb.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcIzqAb.Panel1
        '
        Me.spcIzqAb.Panel1.Controls.Add(Me.flpSubtotales)
        '
        'spcIzqAb.Panel2
        '
        Me.spcIzqAb.Panel2.Controls.Add(Me.spcIzqComanda)
        Me.spcIzqAb.Size = New System.Drawing.Size(302, 305)
        Me.spcIzqAb.SplitterDistance = 192
        Me.spcIzqAb.SplitterWidth = 8
        Me.spcIzqAb.TabIndex = 2
        '
        'flpSubtotales
        '
        Me.flpSubtotales.Controls.Add(Me.lblListaPrecios)
        Me.flpSubtotales.Controls.Add(Me.lblCambio)
        Me.flpSubtotales.Controls.Add(Me.lblTitCambio)
        Me.flpSubtotales.Controls.Add(Me.lblPagos)
        Me.flpSubtotales.Controls.Add(Me.lblTitPagos)
        Me.flpSubtotales.Controls.Add(Me.lblTotal)
        Me.flpSubtotales.Controls.Add(Me.lblTitTotal)
        Me.flpSubtotales.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flpSubtotales.FlowDirection = System.Windows.Forms.FlowDirection.BottomUp
        Me.flpSubtotales.Location = New System.Drawing.Point(0, 0)
        Me.flpSubtotales.Name = "flpSubtotales"
        Me.flpSubtotales.Padding = New System.Windows.Forms.Padding(6, 0, 0, 20)
        Me.flpSubtotales.Size = New System.Drawing.Size(302, 192)
        Me.flpSubtotales.TabIndex = 1
        '
        'lblListaPrecios
        '
        Me.lblListaPrecios.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblListaPrecios.AutoEllipsis = True
        Me.lblListaPrecios.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblListaPrecios.Location = New System.Drawing.Point(9, 149)
        Me.lblListaPrecios.Name = "lblListaPrecios"
        Me.lblListaPrecios.Size = New System.Drawing.Size(287, 23)
        Me.lblListaPrecios.TabIndex = 5
        Me.lblListaPrecios.Text = "(LISTA DE PRECIOS)"
        Me.lblListaPrecios.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCambio
        '
        Me.lblCambio.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCambio.AutoEllipsis = True
        Me.lblCambio.Font = New System.Drawing.Font("Microsoft Sans Serif", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCambio.ForeColor = System.Drawing.Color.Blue
        Me.lblCambio.Location = New System.Drawing.Point(9, 106)
        Me.lblCambio.Name = "lblCambio"
        Me.lblCambio.Size = New System.Drawing.Size(287, 43)
        Me.lblCambio.TabIndex = 6
        Me.lblCambio.Text = "$60,00"
        Me.lblCambio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitCambio
        '
        Me.lblTitCambio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitCambio.AutoSize = True
        Me.lblTitCambio.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitCambio.Location = New System.Drawing.Point(9, 90)
        Me.lblTitCambio.Name = "lblTitCambio"
        Me.lblTitCambio.Size = New System.Drawing.Size(287, 16)
        Me.lblTitCambio.TabIndex = 8
        Me.lblTitCambio.Text = "Su cambio es:"
        Me.lblTitCambio.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblPagos
        '
        Me.lblPagos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPagos.AutoEllipsis = True
        Me.lblPagos.Font = New System.Drawing.Font("Microsoft Sans Serif", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPagos.ForeColor = System.Drawing.Color.DarkOrange
        Me.lblPagos.Location = New System.Drawing.Point(9, 47)
        Me.lblPagos.Name = "lblPagos"
        Me.lblPagos.Size = New System.Drawing.Size(287, 43)
        Me.lblPagos.TabIndex = 10
        Me.lblPagos.Text = "$200,00"
        Me.lblPagos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitPagos
        '
        Me.lblTitPagos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitPagos.AutoSize = True
        Me.lblTitPagos.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitPagos.Location = New System.Drawing.Point(9, 31)
        Me.lblTitPagos.Name = "lblTitPagos"
        Me.lblTitPagos.Size = New System.Drawing.Size(287, 16)
        Me.lblTitPagos.TabIndex = 9
        Me.lblTitPagos.Text = "Sus pagos son;"
        Me.lblTitPagos.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblTotal
        '
        Me.lblTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotal.AutoEllipsis = True
        Me.lblTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotal.ForeColor = System.Drawing.Color.ForestGreen
        Me.lblTotal.Location = New System.Drawing.Point(302, 129)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(287, 43)
        Me.lblTotal.TabIndex = 5
        Me.lblTotal.Text = "$140,00"
        Me.lblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitTotal
        '
        Me.lblTitTotal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitTotal.AutoSize = True
        Me.lblTitTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitTotal.Location = New System.Drawing.Point(302, 113)
        Me.lblTitTotal.Name = "lblTitTotal"
        Me.lblTitTotal.Size = New System.Drawing.Size(287, 16)
        Me.lblTitTotal.TabIndex = 7
        Me.lblTitTotal.Text = "Subtotal;"
        Me.lblTitTotal.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'spcIzqComanda
        '
        Me.spcIzqComanda.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcIzqComanda.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcIzqComanda.IsSplitterFixed = True
        Me.spcIzqComanda.Location = New System.Drawing.Point(0, 0)
        Me.spcIzqComanda.Name = "spcIzqComanda"
        Me.spcIzqComanda.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcIzqComanda.Panel1
        '
        Me.spcIzqComanda.Panel1.Controls.Add(Me.lblInfoCotizacion)
        '
        'spcIzqComanda.Panel2
        '
        Me.spcIzqComanda.Panel2.Controls.Add(Me.btnEnvio)
        Me.spcIzqComanda.Panel2.Controls.Add(Me.btnLocal)
        Me.spcIzqComanda.Panel2.Controls.Add(Me.btnReserva)
        Me.spcIzqComanda.Size = New System.Drawing.Size(302, 105)
        Me.spcIzqComanda.SplitterDistance = 35
        Me.spcIzqComanda.TabIndex = 1
        '
        'lblInfoCotizacion
        '
        Me.lblInfoCotizacion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblInfoCotizacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfoCotizacion.Location = New System.Drawing.Point(0, 0)
        Me.lblInfoCotizacion.Name = "lblInfoCotizacion"
        Me.lblInfoCotizacion.Size = New System.Drawing.Size(302, 35)
        Me.lblInfoCotizacion.TabIndex = 10
        Me.lblInfoCotizacion.Text = "Info. Cotización"
        '
        'btnEnvio
        '
        Me.btnEnvio.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEnvio.Location = New System.Drawing.Point(204, 4)
        Me.btnEnvio.Name = "btnEnvio"
        Me.btnEnvio.Size = New System.Drawing.Size(84, 42)
        Me.btnEnvio.TabIndex = 0
        Me.btnEnvio.Tag = "ENVIO"
        Me.btnEnvio.Text = "ENVIO"
        Me.btnEnvio.UseVisualStyleBackColor = True
        '
        'btnLocal
        '
        Me.btnLocal.BackColor = System.Drawing.Color.SeaGreen
        Me.btnLocal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLocal.Location = New System.Drawing.Point(12, 4)
        Me.btnLocal.Name = "btnLocal"
        Me.btnLocal.Size = New System.Drawing.Size(84, 42)
        Me.btnLocal.TabIndex = 0
        Me.btnLocal.Tag = "LOCAL"
        Me.btnLocal.Text = "LOCAL"
        Me.btnLocal.UseVisualStyleBackColor = False
        '
        'btnReserva
        '
        Me.btnReserva.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReserva.Location = New System.Drawing.Point(107, 4)
        Me.btnReserva.Name = "btnReserva"
        Me.btnReserva.Size = New System.Drawing.Size(84, 42)
        Me.btnReserva.TabIndex = 0
        Me.btnReserva.Tag = "RESERVA"
        Me.btnReserva.Text = "RESERVA"
        Me.btnReserva.UseVisualStyleBackColor = True
        '
        'spcDcha
        '
        Me.spcDcha.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcDcha.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcDcha.Location = New System.Drawing.Point(0, 0)
        Me.spcDcha.Name = "spcDcha"
        Me.spcDcha.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcDcha.Panel1
        '
        Me.spcDcha.Panel1.Controls.Add(Me.spcAccesoRapido)
        '
        'spcDcha.Panel2
        '
        Me.spcDcha.Panel2.Controls.Add(Me.lblObs)
        Me.spcDcha.Panel2.Controls.Add(Me.chkObservaciones)
        Me.spcDcha.Panel2.Controls.Add(Me.txtObservaciones)
        Me.spcDcha.Panel2.Controls.Add(Me.pbxMostrarAccRap)
        Me.spcDcha.Panel2.Controls.Add(Me.btnAgregarPromocion)
        Me.spcDcha.Panel2.Controls.Add(Me.lblCant)
        Me.spcDcha.Panel2.Controls.Add(Me.btnCantidad)
        Me.spcDcha.Panel2.Controls.Add(Me.dgvLineas)
        Me.spcDcha.Panel2.Controls.Add(Me.btnAgregarProducto)
        Me.spcDcha.Panel2.Controls.Add(Me.txtCodigo)
        Me.spcDcha.Panel2.Controls.Add(Me.btnAgregarConcepto)
        Me.spcDcha.Size = New System.Drawing.Size(458, 452)
        Me.spcDcha.SplitterDistance = 95
        Me.spcDcha.TabIndex = 4
        '
        'spcAccesoRapido
        '
        Me.spcAccesoRapido.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcAccesoRapido.IsSplitterFixed = True
        Me.spcAccesoRapido.Location = New System.Drawing.Point(0, 0)
        Me.spcAccesoRapido.Name = "spcAccesoRapido"
        '
        'spcAccesoRapido.Panel1
        '
        Me.spcAccesoRapido.Panel1.Controls.Add(Me.lblDeposito)
        Me.spcAccesoRapido.Panel1.Controls.Add(Me.btnDeposito)
        '
        'spcAccesoRapido.Panel2
        '
        Me.spcAccesoRapido.Panel2.Controls.Add(Me.btnProdVolver)
        Me.spcAccesoRapido.Panel2.Controls.Add(Me.btnProdIzq)
        Me.spcAccesoRapido.Panel2.Controls.Add(Me.flpProductos)
        Me.spcAccesoRapido.Size = New System.Drawing.Size(458, 95)
        Me.spcAccesoRapido.SplitterDistance = 120
        Me.spcAccesoRapido.TabIndex = 6
        '
        'lblDeposito
        '
        Me.lblDeposito.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDeposito.AutoEllipsis = True
        Me.lblDeposito.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeposito.Location = New System.Drawing.Point(40, 2)
        Me.lblDeposito.Name = "lblDeposito"
        Me.lblDeposito.Size = New System.Drawing.Size(77, 92)
        Me.lblDeposito.TabIndex = 5
        Me.lblDeposito.Text = "DEPOSITO"
        Me.lblDeposito.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnDeposito
        '
        Me.btnDeposito.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnDeposito.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeposito.Location = New System.Drawing.Point(0, 28)
        Me.btnDeposito.Name = "btnDeposito"
        Me.btnDeposito.Size = New System.Drawing.Size(31, 38)
        Me.btnDeposito.TabIndex = 3
        Me.btnDeposito.UseVisualStyleBackColor = True
        '
        'btnProdVolver
        '
        Me.btnProdVolver.Location = New System.Drawing.Point(51, 3)
        Me.btnProdVolver.Name = "btnProdVolver"
        Me.btnProdVolver.Size = New System.Drawing.Size(23, 23)
        Me.btnProdVolver.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.btnProdVolver.TabIndex = 6
        Me.btnProdVolver.TabStop = False
        Me.ttp.SetToolTip(Me.btnProdVolver, "Volver atrás")
        '
        'btnProdIzq
        '
        Me.btnProdIzq.Location = New System.Drawing.Point(3, 3)
        Me.btnProdIzq.Name = "btnProdIzq"
        Me.btnProdIzq.Size = New System.Drawing.Size(23, 23)
        Me.btnProdIzq.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.btnProdIzq.TabIndex = 6
        Me.btnProdIzq.TabStop = False
        Me.ttp.SetToolTip(Me.btnProdIzq, "Mostrar Depósito")
        '
        'flpProductos
        '
        Me.flpProductos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpProductos.AutoScroll = True
        Me.flpProductos.Controls.Add(Me.PictureBox5)
        Me.flpProductos.Controls.Add(Me.PictureBox1)
        Me.flpProductos.Controls.Add(Me.PictureBox2)
        Me.flpProductos.Controls.Add(Me.PictureBox3)
        Me.flpProductos.Location = New System.Drawing.Point(3, 28)
        Me.flpProductos.Name = "flpProductos"
        Me.flpProductos.Size = New System.Drawing.Size(324, 62)
        Me.flpProductos.TabIndex = 5
        '
        'PictureBox5
        '
        Me.PictureBox5.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(3, 3)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(70, 70)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox5.TabIndex = 2
        Me.PictureBox5.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(79, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(70, 70)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(155, 3)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(70, 70)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox2.TabIndex = 1
        Me.PictureBox2.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(231, 3)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(70, 70)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox3.TabIndex = 4
        Me.PictureBox3.TabStop = False
        '
        'lblObs
        '
        Me.lblObs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblObs.AutoSize = True
        Me.lblObs.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblObs.ForeColor = System.Drawing.Color.Black
        Me.lblObs.Location = New System.Drawing.Point(3, 288)
        Me.lblObs.Name = "lblObs"
        Me.lblObs.Size = New System.Drawing.Size(78, 13)
        Me.lblObs.TabIndex = 196
        Me.lblObs.Text = "Observación"
        '
        'chkObservaciones
        '
        Me.chkObservaciones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkObservaciones.AutoSize = True
        Me.chkObservaciones.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkObservaciones.Location = New System.Drawing.Point(89, 287)
        Me.chkObservaciones.Name = "chkObservaciones"
        Me.chkObservaciones.Size = New System.Drawing.Size(76, 17)
        Me.chkObservaciones.TabIndex = 197
        Me.chkObservaciones.Text = "Imprimir"
        Me.chkObservaciones.UseVisualStyleBackColor = True
        '
        'txtObservaciones
        '
        Me.txtObservaciones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtObservaciones.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObservaciones.Location = New System.Drawing.Point(3, 305)
        Me.txtObservaciones.Multiline = True
        Me.txtObservaciones.Name = "txtObservaciones"
        Me.txtObservaciones.Size = New System.Drawing.Size(322, 45)
        Me.txtObservaciones.TabIndex = 6
        '
        'pbxMostrarAccRap
        '
        Me.pbxMostrarAccRap.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxMostrarAccRap.Location = New System.Drawing.Point(427, 3)
        Me.pbxMostrarAccRap.Name = "pbxMostrarAccRap"
        Me.pbxMostrarAccRap.Size = New System.Drawing.Size(23, 23)
        Me.pbxMostrarAccRap.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxMostrarAccRap.TabIndex = 4
        Me.pbxMostrarAccRap.TabStop = False
        Me.ttp.SetToolTip(Me.pbxMostrarAccRap, "Mostrar Depósito / Productos Favoritos")
        '
        'btnAgregarPromocion
        '
        Me.btnAgregarPromocion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarPromocion.Image = My.Resources.Resources.buscar
        Me.btnAgregarPromocion.Location = New System.Drawing.Point(327, 2)
        Me.btnAgregarPromocion.Name = "btnAgregarPromocion"
        Me.btnAgregarPromocion.Size = New System.Drawing.Size(68, 38)
        Me.btnAgregarPromocion.TabIndex = 1
        Me.btnAgregarPromocion.Text = "Promoción"
        Me.btnAgregarPromocion.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnAgregarPromocion.UseVisualStyleBackColor = True
        '
        'lblCant
        '
        Me.lblCant.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCant.AutoEllipsis = True
        Me.lblCant.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCant.Location = New System.Drawing.Point(331, 305)
        Me.lblCant.Name = "lblCant"
        Me.lblCant.Size = New System.Drawing.Size(119, 26)
        Me.lblCant.TabIndex = 1
        Me.lblCant.Text = "# 20"
        Me.lblCant.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnCantidad
        '
        Me.btnCantidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCantidad.Location = New System.Drawing.Point(0, 2)
        Me.btnCantidad.Name = "btnCantidad"
        Me.btnCantidad.Size = New System.Drawing.Size(31, 38)
        Me.btnCantidad.TabIndex = 3
        Me.btnCantidad.Text = "#"
        Me.btnCantidad.UseVisualStyleBackColor = True
        '
        'dgvLineas
        '
        Me.dgvLineas.AllowUserToAddRows = False
        Me.dgvLineas.AllowUserToDeleteRows = False
        Me.dgvLineas.AllowUserToResizeRows = False
        Me.dgvLineas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvLineas.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvLineas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCant, Me.colCodigo, Me.colDetalle, Me.colImporte, Me.colIva, Me.colPromocion, Me.colSubtotal})
        Me.dgvLineas.ContextMenuStrip = Me.cmsLinea
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvLineas.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvLineas.Location = New System.Drawing.Point(3, 47)
        Me.dgvLineas.MultiSelect = False
        Me.dgvLineas.Name = "dgvLineas"
        Me.dgvLineas.ReadOnly = True
        Me.dgvLineas.RowHeadersVisible = False
        Me.dgvLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLineas.Size = New System.Drawing.Size(447, 234)
        Me.dgvLineas.TabIndex = 0
        '
        'colCant
        '
        Me.colCant.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCant.DataPropertyName = "cant"
        DataGridViewCellStyle2.Format = "N3"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.colCant.DefaultCellStyle = DataGridViewCellStyle2
        Me.colCant.HeaderText = "#"
        Me.colCant.Name = "colCant"
        Me.colCant.ReadOnly = True
        Me.colCant.Width = 39
        '
        'colCodigo
        '
        Me.colCodigo.DataPropertyName = "cod_bar"
        Me.colCodigo.HeaderText = "Cod"
        Me.colCodigo.Name = "colCodigo"
        Me.colCodigo.ReadOnly = True
        '
        'colDetalle
        '
        Me.colDetalle.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colDetalle.DataPropertyName = "descrip"
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colDetalle.DefaultCellStyle = DataGridViewCellStyle3
        Me.colDetalle.HeaderText = "Detalle"
        Me.colDetalle.MinimumWidth = 20
        Me.colDetalle.Name = "colDetalle"
        Me.colDetalle.ReadOnly = True
        '
        'colImporte
        '
        Me.colImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colImporte.DataPropertyName = "precio"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.Format = "N2"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.colImporte.DefaultCellStyle = DataGridViewCellStyle4
        Me.colImporte.HeaderText = "P/U"
        Me.colImporte.Name = "colImporte"
        Me.colImporte.ReadOnly = True
        Me.colImporte.Width = 52
        '
        'colIva
        '
        Me.colIva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colIva.DataPropertyName = "vImporteIva"
        Me.colIva.HeaderText = "Iva"
        Me.colIva.Name = "colIva"
        Me.colIva.ReadOnly = True
        Me.colIva.Width = 47
        '
        'colPromocion
        '
        Me.colPromocion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colPromocion.DataPropertyName = "vBonificacionUnitaria"
        DataGridViewCellStyle5.Format = "N2"
        DataGridViewCellStyle5.NullValue = Nothing
        Me.colPromocion.DefaultCellStyle = DataGridViewCellStyle5
        Me.colPromocion.HeaderText = "Bonif."
        Me.colPromocion.Name = "colPromocion"
        Me.colPromocion.ReadOnly = True
        Me.colPromocion.Width = 59
        '
        'colSubtotal
        '
        Me.colSubtotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colSubtotal.DataPropertyName = "v_Subtotal"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.Format = "N2"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.colSubtotal.DefaultCellStyle = DataGridViewCellStyle6
        Me.colSubtotal.HeaderText = "Subtotal"
        Me.colSubtotal.Name = "colSubtotal"
        Me.colSubtotal.ReadOnly = True
        Me.colSubtotal.Width = 71
        '
        'cmsLinea
        '
        Me.cmsLinea.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnQuitarLinea, Me.btnModifCantLinea, Me.btnModificarImporte, Me.btnQuitarBonificacion})
        Me.cmsLinea.Name = "cmsLinea"
        Me.cmsLinea.Size = New System.Drawing.Size(177, 92)
        '
        'btnQuitarLinea
        '
        Me.btnQuitarLinea.Name = "btnQuitarLinea"
        Me.btnQuitarLinea.Size = New System.Drawing.Size(176, 22)
        Me.btnQuitarLinea.Text = "Quitar"
        '
        'btnModifCantLinea
        '
        Me.btnModifCantLinea.Name = "btnModifCantLinea"
        Me.btnModifCantLinea.Size = New System.Drawing.Size(176, 22)
        Me.btnModifCantLinea.Text = "Modificar Cantidad"
        '
        'btnModificarImporte
        '
        Me.btnModificarImporte.Image = CType(resources.GetObject("btnModificarImporte.Image"), System.Drawing.Image)
        Me.btnModificarImporte.Name = "btnModificarImporte"
        Me.btnModificarImporte.Size = New System.Drawing.Size(176, 22)
        Me.btnModificarImporte.Text = "Modificar Importe"
        '
        'btnQuitarBonificacion
        '
        Me.btnQuitarBonificacion.Name = "btnQuitarBonificacion"
        Me.btnQuitarBonificacion.Size = New System.Drawing.Size(176, 22)
        Me.btnQuitarBonificacion.Text = "Quitar Promocion"
        '
        'btnAgregarProducto
        '
        Me.btnAgregarProducto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarProducto.Image = CType(resources.GetObject("btnAgregarProducto.Image"), System.Drawing.Image)
        Me.btnAgregarProducto.Location = New System.Drawing.Point(184, 3)
        Me.btnAgregarProducto.Name = "btnAgregarProducto"
        Me.btnAgregarProducto.Size = New System.Drawing.Size(68, 38)
        Me.btnAgregarProducto.TabIndex = 1
        Me.btnAgregarProducto.Text = "Producto"
        Me.btnAgregarProducto.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnAgregarProducto.UseVisualStyleBackColor = True
        '
        'txtCodigo
        '
        Me.txtCodigo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCodigo.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCodigo.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCodigo.Location = New System.Drawing.Point(37, 2)
        Me.txtCodigo.Name = "txtCodigo"
        Me.txtCodigo.Size = New System.Drawing.Size(141, 38)
        Me.txtCodigo.TabIndex = 2
        Me.txtCodigo.Text = "000000"
        '
        'btnAgregarConcepto
        '
        Me.btnAgregarConcepto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarConcepto.Image = CType(resources.GetObject("btnAgregarConcepto.Image"), System.Drawing.Image)
        Me.btnAgregarConcepto.Location = New System.Drawing.Point(256, 3)
        Me.btnAgregarConcepto.Name = "btnAgregarConcepto"
        Me.btnAgregarConcepto.Size = New System.Drawing.Size(68, 38)
        Me.btnAgregarConcepto.TabIndex = 1
        Me.btnAgregarConcepto.Text = "Concepto"
        Me.btnAgregarConcepto.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnAgregarConcepto.UseVisualStyleBackColor = True
        '
        'tmrDep
        '
        Me.tmrDep.Interval = 1000
        '
        'tmrMje
        '
        Me.tmrMje.Interval = 1500
        '
        'erpWarning
        '
        Me.erpWarning.ContainerControl = Me
        Me.erpWarning.Icon = CType(resources.GetObject("erpWarning.Icon"), System.Drawing.Icon)
        '
        'erpError
        '
        Me.erpError.ContainerControl = Me
        '
        'ttpReintentar
        '
        Me.ttpReintentar.AutomaticDelay = 1
        Me.ttpReintentar.AutoPopDelay = 1
        Me.ttpReintentar.InitialDelay = 1
        Me.ttpReintentar.IsBalloon = True
        Me.ttpReintentar.ReshowDelay = 1
        Me.ttpReintentar.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ttpReintentar.ToolTipTitle = "INTENTE NUEVAMENTE"
        '
        'FrmVentaAgilProdCant
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(764, 521)
        Me.Controls.Add(Me.spcTodo)
        Me.Name = "FrmVentaAgilProdCant"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Venta"
        Me.spcTodo.Panel1.ResumeLayout(False)
        Me.spcTodo.Panel2.ResumeLayout(False)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.ResumeLayout(False)
        Me.spcArriba.Panel1.ResumeLayout(False)
        Me.spcArriba.Panel1.PerformLayout()
        Me.spcArriba.Panel2.ResumeLayout(False)
        Me.spcArriba.Panel2.PerformLayout()
        CType(Me.spcArriba, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcArriba.ResumeLayout(False)
        CType(Me.pbxCliente, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsAcciones.ResumeLayout(False)
        Me.tsAcciones.PerformLayout()
        Me.spcCuerpo.Panel1.ResumeLayout(False)
        Me.spcCuerpo.Panel2.ResumeLayout(False)
        CType(Me.spcCuerpo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcCuerpo.ResumeLayout(False)
        Me.spcIzq.Panel1.ResumeLayout(False)
        Me.spcIzq.Panel2.ResumeLayout(False)
        CType(Me.spcIzq, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcIzq.ResumeLayout(False)
        CType(Me.pbxProducto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcIzqAb.Panel1.ResumeLayout(False)
        Me.spcIzqAb.Panel2.ResumeLayout(False)
        CType(Me.spcIzqAb, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcIzqAb.ResumeLayout(False)
        Me.flpSubtotales.ResumeLayout(False)
        Me.flpSubtotales.PerformLayout()
        Me.spcIzqComanda.Panel1.ResumeLayout(False)
        Me.spcIzqComanda.Panel2.ResumeLayout(False)
        CType(Me.spcIzqComanda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcIzqComanda.ResumeLayout(False)
        Me.spcDcha.Panel1.ResumeLayout(False)
        Me.spcDcha.Panel2.ResumeLayout(False)
        Me.spcDcha.Panel2.PerformLayout()
        CType(Me.spcDcha, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDcha.ResumeLayout(False)
        Me.spcAccesoRapido.Panel1.ResumeLayout(False)
        Me.spcAccesoRapido.Panel2.ResumeLayout(False)
        CType(Me.spcAccesoRapido, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcAccesoRapido.ResumeLayout(False)
        CType(Me.btnProdVolver, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnProdIzq, System.ComponentModel.ISupportInitialize).EndInit()
        Me.flpProductos.ResumeLayout(False)
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxMostrarAccRap, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLinea.ResumeLayout(False)
        CType(Me.erpWarning, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
