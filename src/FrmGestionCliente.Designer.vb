<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmGestionCliente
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
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmGestionCliente))
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tabGestion = New System.Windows.Forms.TabControl()
        Me.tabRecibos = New System.Windows.Forms.TabPage()
        Me.spcRecibos = New System.Windows.Forms.SplitContainer()
        Me.gbxRecibo = New System.Windows.Forms.GroupBox()
        Me.dgvRecibos = New System.Windows.Forms.DataGridView()
        Me.colImg = New System.Windows.Forms.DataGridViewImageColumn()
        Me.DataGridViewTextBoxColumn17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFechaRegistracionRecibo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn20 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCobrador = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn23 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.anulado = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cmsRecibos = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnAnularRecibo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReImprimirReciboToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEnviarPorMailRecibo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificar = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarCobradorRecibo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarFechaRecibo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarNroRecibo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminarRecibo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnConciliarRecibo = New System.Windows.Forms.ToolStripMenuItem()
        Me.splitReciboDetalle = New System.Windows.Forms.SplitContainer()
        Me.gbxReciboLn = New System.Windows.Forms.GroupBox()
        Me.dgvReciboLinea = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRecLimporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbxReciboPagos = New System.Windows.Forms.GroupBox()
        Me.dgvPagosRecibo = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRecFPimporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRecFPimportePeso = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbxBuscarRecibos = New System.Windows.Forms.GroupBox()
        Me.cbxSucursal = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tsRecibo = New System.Windows.Forms.ToolStrip()
        Me.tsbRecibo = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnNuevoRecibo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRecibo_PruebaV = New System.Windows.Forms.ToolStripMenuItem()
        Me.dtpHastaRecibo = New System.Windows.Forms.DateTimePicker()
        Me.dtpDesdeRecibo = New System.Windows.Forms.DateTimePicker()
        Me.btnBuscarRecibo = New System.Windows.Forms.Button()
        Me.tablaSaldos = New System.Windows.Forms.TableLayoutPanel()
        Me.lblRemitoValor = New System.Windows.Forms.Label()
        Me.lblCtaCte = New System.Windows.Forms.Label()
        Me.lblRemito = New System.Windows.Forms.Label()
        Me.lblSenia = New System.Windows.Forms.Label()
        Me.lblCredFavorValor = New System.Windows.Forms.Label()
        Me.lblSeniaValor = New System.Windows.Forms.Label()
        Me.lblCredFav = New System.Windows.Forms.Label()
        Me.lblCtaCteValor = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnModificarCliente = New System.Windows.Forms.Button()
        Me.tabGestion.SuspendLayout()
        Me.tabRecibos.SuspendLayout()
        CType(Me.spcRecibos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcRecibos.Panel1.SuspendLayout()
        Me.spcRecibos.Panel2.SuspendLayout()
        Me.spcRecibos.SuspendLayout()
        Me.gbxRecibo.SuspendLayout()
        CType(Me.dgvRecibos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsRecibos.SuspendLayout()
        CType(Me.splitReciboDetalle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitReciboDetalle.Panel1.SuspendLayout()
        Me.splitReciboDetalle.Panel2.SuspendLayout()
        Me.splitReciboDetalle.SuspendLayout()
        Me.gbxReciboLn.SuspendLayout()
        CType(Me.dgvReciboLinea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxReciboPagos.SuspendLayout()
        CType(Me.dgvPagosRecibo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxBuscarRecibos.SuspendLayout()
        Me.tsRecibo.SuspendLayout()
        Me.tablaSaldos.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabGestion
        '
        Me.tabGestion.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabGestion.Controls.Add(Me.tabRecibos)
        Me.tabGestion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabGestion.Location = New System.Drawing.Point(4, 38)
        Me.tabGestion.Name = "tabGestion"
        Me.tabGestion.SelectedIndex = 0
        Me.tabGestion.Size = New System.Drawing.Size(775, 512)
        Me.tabGestion.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.tabGestion, "Refrescar Recibos (F5)")
        '
        'tabRecibos
        '
        Me.tabRecibos.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.tabRecibos.Controls.Add(Me.spcRecibos)
        Me.tabRecibos.Controls.Add(Me.gbxBuscarRecibos)
        Me.tabRecibos.Location = New System.Drawing.Point(4, 22)
        Me.tabRecibos.Name = "tabRecibos"
        Me.tabRecibos.Padding = New System.Windows.Forms.Padding(3)
        Me.tabRecibos.Size = New System.Drawing.Size(767, 486)
        Me.tabRecibos.TabIndex = 3
        Me.tabRecibos.Text = "Recibos"
        '
        'spcRecibos
        '
        Me.spcRecibos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcRecibos.Location = New System.Drawing.Point(11, 58)
        Me.spcRecibos.Name = "spcRecibos"
        Me.spcRecibos.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcRecibos.Panel1
        '
        Me.spcRecibos.Panel1.Controls.Add(Me.gbxRecibo)
        '
        'spcRecibos.Panel2
        '
        Me.spcRecibos.Panel2.Controls.Add(Me.splitReciboDetalle)
        Me.spcRecibos.Size = New System.Drawing.Size(745, 429)
        Me.spcRecibos.SplitterDistance = 211
        Me.spcRecibos.TabIndex = 66
        '
        'gbxRecibo
        '
        Me.gbxRecibo.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.gbxRecibo.Controls.Add(Me.dgvRecibos)
        Me.gbxRecibo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxRecibo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxRecibo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.gbxRecibo.Location = New System.Drawing.Point(0, 0)
        Me.gbxRecibo.Name = "gbxRecibo"
        Me.gbxRecibo.Size = New System.Drawing.Size(745, 211)
        Me.gbxRecibo.TabIndex = 62
        Me.gbxRecibo.TabStop = False
        Me.gbxRecibo.Text = "Recibos"
        '
        'dgvRecibos
        '
        Me.dgvRecibos.AllowUserToAddRows = False
        Me.dgvRecibos.AllowUserToDeleteRows = False
        Me.dgvRecibos.AllowUserToOrderColumns = True
        Me.dgvRecibos.AllowUserToResizeRows = False
        Me.dgvRecibos.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvRecibos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvRecibos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colImg, Me.DataGridViewTextBoxColumn17, Me.DataGridViewTextBoxColumn18, Me.colFechaRegistracionRecibo, Me.DataGridViewTextBoxColumn21, Me.DataGridViewTextBoxColumn20, Me.colCobrador, Me.DataGridViewTextBoxColumn19, Me.DataGridViewTextBoxColumn23, Me.anulado})
        Me.dgvRecibos.ContextMenuStrip = Me.cmsRecibos
        Me.dgvRecibos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvRecibos.Location = New System.Drawing.Point(3, 17)
        Me.dgvRecibos.MultiSelect = False
        Me.dgvRecibos.Name = "dgvRecibos"
        Me.dgvRecibos.ReadOnly = True
        Me.dgvRecibos.RowHeadersVisible = False
        Me.dgvRecibos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRecibos.Size = New System.Drawing.Size(739, 191)
        Me.dgvRecibos.TabIndex = 13
        '
        'colImg
        '
        Me.colImg.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImg.HeaderText = ""
        Me.colImg.Name = "colImg"
        Me.colImg.ReadOnly = True
        Me.colImg.Width = 5
        '
        'DataGridViewTextBoxColumn17
        '
        Me.DataGridViewTextBoxColumn17.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DataGridViewTextBoxColumn17.DataPropertyName = "nro_recibo"
        Me.DataGridViewTextBoxColumn17.HeaderText = "Número"
        Me.DataGridViewTextBoxColumn17.Name = "DataGridViewTextBoxColumn17"
        Me.DataGridViewTextBoxColumn17.ReadOnly = True
        Me.DataGridViewTextBoxColumn17.Width = 77
        '
        'DataGridViewTextBoxColumn18
        '
        Me.DataGridViewTextBoxColumn18.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DataGridViewTextBoxColumn18.DataPropertyName = "fechahora"
        DataGridViewCellStyle11.Format = "d"
        Me.DataGridViewTextBoxColumn18.DefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridViewTextBoxColumn18.HeaderText = "Fecha"
        Me.DataGridViewTextBoxColumn18.Name = "DataGridViewTextBoxColumn18"
        Me.DataGridViewTextBoxColumn18.ReadOnly = True
        Me.DataGridViewTextBoxColumn18.Width = 65
        '
        'colFechaRegistracionRecibo
        '
        Me.colFechaRegistracionRecibo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colFechaRegistracionRecibo.DataPropertyName = "vFechaHoraRegistracion"
        DataGridViewCellStyle12.Format = "g"
        Me.colFechaRegistracionRecibo.DefaultCellStyle = DataGridViewCellStyle12
        Me.colFechaRegistracionRecibo.HeaderText = "Registración"
        Me.colFechaRegistracionRecibo.Name = "colFechaRegistracionRecibo"
        Me.colFechaRegistracionRecibo.ReadOnly = True
        Me.colFechaRegistracionRecibo.Width = 102
        '
        'DataGridViewTextBoxColumn21
        '
        Me.DataGridViewTextBoxColumn21.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DataGridViewTextBoxColumn21.DataPropertyName = "v_total"
        Me.DataGridViewTextBoxColumn21.HeaderText = "Total"
        Me.DataGridViewTextBoxColumn21.Name = "DataGridViewTextBoxColumn21"
        Me.DataGridViewTextBoxColumn21.ReadOnly = True
        Me.DataGridViewTextBoxColumn21.Width = 59
        '
        'DataGridViewTextBoxColumn20
        '
        Me.DataGridViewTextBoxColumn20.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DataGridViewTextBoxColumn20.DataPropertyName = "vUsuarioNombre"
        Me.DataGridViewTextBoxColumn20.HeaderText = "Usuario"
        Me.DataGridViewTextBoxColumn20.Name = "DataGridViewTextBoxColumn20"
        Me.DataGridViewTextBoxColumn20.ReadOnly = True
        Me.DataGridViewTextBoxColumn20.Width = 75
        '
        'colCobrador
        '
        Me.colCobrador.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCobrador.DataPropertyName = "vCobrador"
        Me.colCobrador.HeaderText = "Cobrador"
        Me.colCobrador.Name = "colCobrador"
        Me.colCobrador.ReadOnly = True
        Me.colCobrador.Width = 86
        '
        'DataGridViewTextBoxColumn19
        '
        Me.DataGridViewTextBoxColumn19.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DataGridViewTextBoxColumn19.DataPropertyName = "vSucursalNombre"
        Me.DataGridViewTextBoxColumn19.HeaderText = "Sucursal"
        Me.DataGridViewTextBoxColumn19.Name = "DataGridViewTextBoxColumn19"
        Me.DataGridViewTextBoxColumn19.ReadOnly = True
        Me.DataGridViewTextBoxColumn19.Width = 81
        '
        'DataGridViewTextBoxColumn23
        '
        Me.DataGridViewTextBoxColumn23.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn23.DataPropertyName = "observaciones"
        Me.DataGridViewTextBoxColumn23.HeaderText = "Observación"
        Me.DataGridViewTextBoxColumn23.Name = "DataGridViewTextBoxColumn23"
        Me.DataGridViewTextBoxColumn23.ReadOnly = True
        '
        'anulado
        '
        Me.anulado.DataPropertyName = "anulado"
        Me.anulado.HeaderText = "Anulado"
        Me.anulado.Name = "anulado"
        Me.anulado.ReadOnly = True
        '
        'cmsRecibos
        '
        Me.cmsRecibos.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAnularRecibo, Me.ReImprimirReciboToolStripMenuItem, Me.btnEnviarPorMailRecibo, Me.btnModificar, Me.btnEliminarRecibo, Me.btnConciliarRecibo})
        Me.cmsRecibos.Name = "cmsRecibos"
        Me.cmsRecibos.Size = New System.Drawing.Size(176, 136)
        '
        'btnAnularRecibo
        '
        Me.btnAnularRecibo.Image = CType(resources.GetObject("btnAnularRecibo.Image"), System.Drawing.Image)
        Me.btnAnularRecibo.Name = "btnAnularRecibo"
        Me.btnAnularRecibo.Size = New System.Drawing.Size(175, 22)
        Me.btnAnularRecibo.Text = "Anular"
        '
        'ReImprimirReciboToolStripMenuItem
        '
        Me.ReImprimirReciboToolStripMenuItem.Name = "ReImprimirReciboToolStripMenuItem"
        Me.ReImprimirReciboToolStripMenuItem.Size = New System.Drawing.Size(175, 22)
        Me.ReImprimirReciboToolStripMenuItem.Text = "Re Imprimir Recibo"
        '
        'btnEnviarPorMailRecibo
        '
        Me.btnEnviarPorMailRecibo.Name = "btnEnviarPorMailRecibo"
        Me.btnEnviarPorMailRecibo.Size = New System.Drawing.Size(175, 22)
        Me.btnEnviarPorMailRecibo.Text = "Enviar por Mail"
        '
        'btnModificar
        '
        Me.btnModificar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificarCobradorRecibo, Me.btnModificarFechaRecibo, Me.btnModificarNroRecibo})
        Me.btnModificar.Image = CType(resources.GetObject("btnModificar.Image"), System.Drawing.Image)
        Me.btnModificar.Name = "btnModificar"
        Me.btnModificar.Size = New System.Drawing.Size(175, 22)
        Me.btnModificar.Text = "Modificar"
        '
        'btnModificarCobradorRecibo
        '
        Me.btnModificarCobradorRecibo.Image = CType(resources.GetObject("btnModificarCobradorRecibo.Image"), System.Drawing.Image)
        Me.btnModificarCobradorRecibo.Name = "btnModificarCobradorRecibo"
        Me.btnModificarCobradorRecibo.Size = New System.Drawing.Size(124, 22)
        Me.btnModificarCobradorRecibo.Text = "Cobrador"
        '
        'btnModificarFechaRecibo
        '
        Me.btnModificarFechaRecibo.Name = "btnModificarFechaRecibo"
        Me.btnModificarFechaRecibo.Size = New System.Drawing.Size(124, 22)
        Me.btnModificarFechaRecibo.Text = "Fecha"
        '
        'btnModificarNroRecibo
        '
        Me.btnModificarNroRecibo.Name = "btnModificarNroRecibo"
        Me.btnModificarNroRecibo.Size = New System.Drawing.Size(124, 22)
        Me.btnModificarNroRecibo.Text = "Nro"
        '
        'btnEliminarRecibo
        '
        Me.btnEliminarRecibo.Name = "btnEliminarRecibo"
        Me.btnEliminarRecibo.Size = New System.Drawing.Size(175, 22)
        Me.btnEliminarRecibo.Text = "Eliminar"
        '
        'btnConciliarRecibo
        '
        Me.btnConciliarRecibo.Image = CType(resources.GetObject("btnConciliarRecibo.Image"), System.Drawing.Image)
        Me.btnConciliarRecibo.Name = "btnConciliarRecibo"
        Me.btnConciliarRecibo.Size = New System.Drawing.Size(175, 22)
        Me.btnConciliarRecibo.Text = "Conciliar"
        '
        'splitReciboDetalle
        '
        Me.splitReciboDetalle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitReciboDetalle.Location = New System.Drawing.Point(0, 0)
        Me.splitReciboDetalle.Name = "splitReciboDetalle"
        '
        'splitReciboDetalle.Panel1
        '
        Me.splitReciboDetalle.Panel1.Controls.Add(Me.gbxReciboLn)
        '
        'splitReciboDetalle.Panel2
        '
        Me.splitReciboDetalle.Panel2.Controls.Add(Me.gbxReciboPagos)
        Me.splitReciboDetalle.Size = New System.Drawing.Size(745, 214)
        Me.splitReciboDetalle.SplitterDistance = 474
        Me.splitReciboDetalle.TabIndex = 0
        '
        'gbxReciboLn
        '
        Me.gbxReciboLn.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.gbxReciboLn.Controls.Add(Me.dgvReciboLinea)
        Me.gbxReciboLn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxReciboLn.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxReciboLn.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.gbxReciboLn.Location = New System.Drawing.Point(0, 0)
        Me.gbxReciboLn.Name = "gbxReciboLn"
        Me.gbxReciboLn.Size = New System.Drawing.Size(474, 214)
        Me.gbxReciboLn.TabIndex = 63
        Me.gbxReciboLn.TabStop = False
        Me.gbxReciboLn.Text = "Detalle del Recibo Nro:"
        '
        'dgvReciboLinea
        '
        Me.dgvReciboLinea.AllowUserToAddRows = False
        Me.dgvReciboLinea.AllowUserToDeleteRows = False
        Me.dgvReciboLinea.AllowUserToOrderColumns = True
        Me.dgvReciboLinea.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvReciboLinea.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvReciboLinea.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn8, Me.colRecLimporte})
        Me.dgvReciboLinea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvReciboLinea.Location = New System.Drawing.Point(3, 17)
        Me.dgvReciboLinea.Name = "dgvReciboLinea"
        Me.dgvReciboLinea.RowHeadersVisible = False
        Me.dgvReciboLinea.RowTemplate.Height = 24
        Me.dgvReciboLinea.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvReciboLinea.Size = New System.Drawing.Size(468, 194)
        Me.dgvReciboLinea.TabIndex = 43
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn8.DataPropertyName = "descripcion"
        Me.DataGridViewTextBoxColumn8.HeaderText = "Descripcion"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.Width = 98
        '
        'colRecLimporte
        '
        Me.colRecLimporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colRecLimporte.DataPropertyName = "importe"
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle13.Format = "N2"
        DataGridViewCellStyle13.NullValue = Nothing
        Me.colRecLimporte.DefaultCellStyle = DataGridViewCellStyle13
        Me.colRecLimporte.HeaderText = "Importe"
        Me.colRecLimporte.Name = "colRecLimporte"
        Me.colRecLimporte.Width = 78
        '
        'gbxReciboPagos
        '
        Me.gbxReciboPagos.Controls.Add(Me.dgvPagosRecibo)
        Me.gbxReciboPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxReciboPagos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxReciboPagos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.gbxReciboPagos.Location = New System.Drawing.Point(0, 0)
        Me.gbxReciboPagos.Name = "gbxReciboPagos"
        Me.gbxReciboPagos.Size = New System.Drawing.Size(267, 214)
        Me.gbxReciboPagos.TabIndex = 64
        Me.gbxReciboPagos.TabStop = False
        Me.gbxReciboPagos.Text = "Pagos del Recibo Nro:"
        '
        'dgvPagosRecibo
        '
        Me.dgvPagosRecibo.AllowUserToAddRows = False
        Me.dgvPagosRecibo.AllowUserToDeleteRows = False
        Me.dgvPagosRecibo.AllowUserToOrderColumns = True
        Me.dgvPagosRecibo.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvPagosRecibo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPagosRecibo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.colRecFPimporte, Me.colRecFPimportePeso})
        Me.dgvPagosRecibo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPagosRecibo.Location = New System.Drawing.Point(3, 17)
        Me.dgvPagosRecibo.Name = "dgvPagosRecibo"
        Me.dgvPagosRecibo.ReadOnly = True
        Me.dgvPagosRecibo.RowHeadersVisible = False
        Me.dgvPagosRecibo.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPagosRecibo.Size = New System.Drawing.Size(261, 194)
        Me.dgvPagosRecibo.TabIndex = 51
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "vFormaPago"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Forma de Pago"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 118
        '
        'colRecFPimporte
        '
        Me.colRecFPimporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colRecFPimporte.DataPropertyName = "importe"
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle14.Format = "N2"
        DataGridViewCellStyle14.NullValue = Nothing
        Me.colRecFPimporte.DefaultCellStyle = DataGridViewCellStyle14
        Me.colRecFPimporte.HeaderText = "Importe"
        Me.colRecFPimporte.Name = "colRecFPimporte"
        Me.colRecFPimporte.ReadOnly = True
        Me.colRecFPimporte.Visible = False
        '
        'colRecFPimportePeso
        '
        Me.colRecFPimportePeso.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colRecFPimportePeso.DataPropertyName = "ImportePesos"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle8.Format = "C2"
        DataGridViewCellStyle8.NullValue = Nothing
        Me.colRecFPimportePeso.DefaultCellStyle = DataGridViewCellStyle8
        Me.colRecFPimportePeso.HeaderText = "Importe $"
        Me.colRecFPimportePeso.Name = "colRecFPimportePeso"
        Me.colRecFPimportePeso.ReadOnly = True
        Me.colRecFPimportePeso.Width = 89
        '
        'gbxBuscarRecibos
        '
        Me.gbxBuscarRecibos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxBuscarRecibos.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(222, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.gbxBuscarRecibos.Controls.Add(Me.cbxSucursal)
        Me.gbxBuscarRecibos.Controls.Add(Me.Label1)
        Me.gbxBuscarRecibos.Controls.Add(Me.Label5)
        Me.gbxBuscarRecibos.Controls.Add(Me.Label6)
        Me.gbxBuscarRecibos.Controls.Add(Me.tsRecibo)
        Me.gbxBuscarRecibos.Controls.Add(Me.dtpHastaRecibo)
        Me.gbxBuscarRecibos.Controls.Add(Me.dtpDesdeRecibo)
        Me.gbxBuscarRecibos.Controls.Add(Me.btnBuscarRecibo)
        Me.gbxBuscarRecibos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxBuscarRecibos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.gbxBuscarRecibos.Location = New System.Drawing.Point(11, 6)
        Me.gbxBuscarRecibos.Name = "gbxBuscarRecibos"
        Me.gbxBuscarRecibos.Size = New System.Drawing.Size(745, 46)
        Me.gbxBuscarRecibos.TabIndex = 65
        Me.gbxBuscarRecibos.TabStop = False
        Me.gbxBuscarRecibos.Text = "Buscar"
        '
        'cbxSucursal
        '
        Me.cbxSucursal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSucursal.FormattingEnabled = True
        Me.cbxSucursal.Location = New System.Drawing.Point(396, 17)
        Me.cbxSucursal.Name = "cbxSucursal"
        Me.cbxSucursal.Size = New System.Drawing.Size(105, 21)
        Me.cbxSucursal.TabIndex = 180
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(329, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 13)
        Me.Label1.TabIndex = 179
        Me.Label1.Text = "Sucursal:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(174, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 13)
        Me.Label5.TabIndex = 176
        Me.Label5.Text = "Hasta:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(16, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(48, 13)
        Me.Label6.TabIndex = 175
        Me.Label6.Text = "Desde:"
        '
        'tsRecibo
        '
        Me.tsRecibo.Dock = System.Windows.Forms.DockStyle.None
        Me.tsRecibo.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbRecibo})
        Me.tsRecibo.Location = New System.Drawing.Point(548, 14)
        Me.tsRecibo.Name = "tsRecibo"
        Me.tsRecibo.Size = New System.Drawing.Size(90, 25)
        Me.tsRecibo.TabIndex = 174
        Me.tsRecibo.Text = "ToolStrip2"
        '
        'tsbRecibo
        '
        Me.tsbRecibo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevoRecibo, Me.btnRecibo_PruebaV})
        Me.tsbRecibo.Image = CType(resources.GetObject("tsbRecibo.Image"), System.Drawing.Image)
        Me.tsbRecibo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRecibo.Name = "tsbRecibo"
        Me.tsbRecibo.Size = New System.Drawing.Size(78, 22)
        Me.tsbRecibo.Text = "Agregar"
        '
        'btnNuevoRecibo
        '
        Me.btnNuevoRecibo.Name = "btnNuevoRecibo"
        Me.btnNuevoRecibo.Size = New System.Drawing.Size(150, 22)
        Me.btnNuevoRecibo.Text = "Recibo"
        '
        'btnRecibo_PruebaV
        '
        Me.btnRecibo_PruebaV.Name = "btnRecibo_PruebaV"
        Me.btnRecibo_PruebaV.Size = New System.Drawing.Size(150, 22)
        Me.btnRecibo_PruebaV.Text = "Recibo Prueba"
        '
        'dtpHastaRecibo
        '
        Me.dtpHastaRecibo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHastaRecibo.Location = New System.Drawing.Point(224, 17)
        Me.dtpHastaRecibo.Name = "dtpHastaRecibo"
        Me.dtpHastaRecibo.Size = New System.Drawing.Size(98, 21)
        Me.dtpHastaRecibo.TabIndex = 171
        '
        'dtpDesdeRecibo
        '
        Me.dtpDesdeRecibo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesdeRecibo.Location = New System.Drawing.Point(70, 17)
        Me.dtpDesdeRecibo.Name = "dtpDesdeRecibo"
        Me.dtpDesdeRecibo.Size = New System.Drawing.Size(98, 21)
        Me.dtpDesdeRecibo.TabIndex = 169
        '
        'btnBuscarRecibo
        '
        Me.btnBuscarRecibo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarRecibo.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarRecibo.Image = CType(resources.GetObject("btnBuscarRecibo.Image"), System.Drawing.Image)
        Me.btnBuscarRecibo.Location = New System.Drawing.Point(507, 13)
        Me.btnBuscarRecibo.Name = "btnBuscarRecibo"
        Me.btnBuscarRecibo.Size = New System.Drawing.Size(28, 28)
        Me.btnBuscarRecibo.TabIndex = 3
        Me.btnBuscarRecibo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBuscarRecibo.UseVisualStyleBackColor = True
        '
        'tablaSaldos
        '
        Me.tablaSaldos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tablaSaldos.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.tablaSaldos.ColumnCount = 4
        Me.tablaSaldos.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tablaSaldos.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tablaSaldos.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tablaSaldos.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tablaSaldos.Controls.Add(Me.lblRemitoValor, 3, 1)
        Me.tablaSaldos.Controls.Add(Me.lblCtaCte, 0, 0)
        Me.tablaSaldos.Controls.Add(Me.lblRemito, 3, 0)
        Me.tablaSaldos.Controls.Add(Me.lblSenia, 1, 0)
        Me.tablaSaldos.Controls.Add(Me.lblCredFavorValor, 2, 1)
        Me.tablaSaldos.Controls.Add(Me.lblSeniaValor, 1, 1)
        Me.tablaSaldos.Controls.Add(Me.lblCredFav, 2, 0)
        Me.tablaSaldos.Controls.Add(Me.lblCtaCteValor, 0, 1)
        Me.tablaSaldos.Location = New System.Drawing.Point(391, 1)
        Me.tablaSaldos.Name = "tablaSaldos"
        Me.tablaSaldos.RowCount = 2
        Me.tablaSaldos.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 23.72881!))
        Me.tablaSaldos.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 76.27119!))
        Me.tablaSaldos.Size = New System.Drawing.Size(388, 59)
        Me.tablaSaldos.TabIndex = 175
        '
        'lblRemitoValor
        '
        Me.lblRemitoValor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblRemitoValor.AutoEllipsis = True
        Me.lblRemitoValor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblRemitoValor.Location = New System.Drawing.Point(291, 13)
        Me.lblRemitoValor.Margin = New System.Windows.Forms.Padding(0)
        Me.lblRemitoValor.Name = "lblRemitoValor"
        Me.lblRemitoValor.Size = New System.Drawing.Size(97, 46)
        Me.lblRemitoValor.TabIndex = 51
        Me.lblRemitoValor.Text = "CTA.CTE."
        Me.lblRemitoValor.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblCtaCte
        '
        Me.lblCtaCte.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblCtaCte.AutoEllipsis = True
        Me.lblCtaCte.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblCtaCte.Location = New System.Drawing.Point(0, 0)
        Me.lblCtaCte.Margin = New System.Windows.Forms.Padding(0)
        Me.lblCtaCte.Name = "lblCtaCte"
        Me.lblCtaCte.Size = New System.Drawing.Size(97, 13)
        Me.lblCtaCte.TabIndex = 44
        Me.lblCtaCte.Text = "CTA.CTE."
        Me.lblCtaCte.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblRemito
        '
        Me.lblRemito.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblRemito.AutoEllipsis = True
        Me.lblRemito.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblRemito.Location = New System.Drawing.Point(291, 0)
        Me.lblRemito.Margin = New System.Windows.Forms.Padding(0)
        Me.lblRemito.Name = "lblRemito"
        Me.lblRemito.Size = New System.Drawing.Size(97, 13)
        Me.lblRemito.TabIndex = 50
        Me.lblRemito.Text = "REMITO"
        Me.lblRemito.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblSenia
        '
        Me.lblSenia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblSenia.AutoEllipsis = True
        Me.lblSenia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblSenia.Location = New System.Drawing.Point(97, 0)
        Me.lblSenia.Margin = New System.Windows.Forms.Padding(0)
        Me.lblSenia.Name = "lblSenia"
        Me.lblSenia.Size = New System.Drawing.Size(97, 13)
        Me.lblSenia.TabIndex = 45
        Me.lblSenia.Text = "SEÑA"
        Me.lblSenia.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblCredFavorValor
        '
        Me.lblCredFavorValor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblCredFavorValor.AutoEllipsis = True
        Me.lblCredFavorValor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblCredFavorValor.Location = New System.Drawing.Point(194, 13)
        Me.lblCredFavorValor.Margin = New System.Windows.Forms.Padding(0)
        Me.lblCredFavorValor.Name = "lblCredFavorValor"
        Me.lblCredFavorValor.Size = New System.Drawing.Size(97, 46)
        Me.lblCredFavorValor.TabIndex = 47
        Me.lblCredFavorValor.Text = "CTA.CTE."
        Me.lblCredFavorValor.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblSeniaValor
        '
        Me.lblSeniaValor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblSeniaValor.AutoEllipsis = True
        Me.lblSeniaValor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblSeniaValor.Location = New System.Drawing.Point(97, 13)
        Me.lblSeniaValor.Margin = New System.Windows.Forms.Padding(0)
        Me.lblSeniaValor.Name = "lblSeniaValor"
        Me.lblSeniaValor.Size = New System.Drawing.Size(97, 46)
        Me.lblSeniaValor.TabIndex = 48
        Me.lblSeniaValor.Text = "CTA.CTE."
        Me.lblSeniaValor.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblCredFav
        '
        Me.lblCredFav.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblCredFav.AutoEllipsis = True
        Me.lblCredFav.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblCredFav.Location = New System.Drawing.Point(194, 0)
        Me.lblCredFav.Margin = New System.Windows.Forms.Padding(0)
        Me.lblCredFav.Name = "lblCredFav"
        Me.lblCredFav.Size = New System.Drawing.Size(97, 13)
        Me.lblCredFav.TabIndex = 46
        Me.lblCredFav.Text = "CRED.FAVOR"
        Me.lblCredFav.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblCtaCteValor
        '
        Me.lblCtaCteValor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblCtaCteValor.AutoEllipsis = True
        Me.lblCtaCteValor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblCtaCteValor.Location = New System.Drawing.Point(0, 13)
        Me.lblCtaCteValor.Margin = New System.Windows.Forms.Padding(0)
        Me.lblCtaCteValor.Name = "lblCtaCteValor"
        Me.lblCtaCteValor.Size = New System.Drawing.Size(97, 46)
        Me.lblCtaCteValor.TabIndex = 49
        Me.lblCtaCteValor.Text = "CTA.CTE."
        Me.lblCtaCteValor.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'btnModificarCliente
        '
        Me.btnModificarCliente.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnModificarCliente.ForeColor = System.Drawing.Color.Black
        Me.btnModificarCliente.Image = CType(resources.GetObject("btnModificarCliente.Image"), System.Drawing.Image)
        Me.btnModificarCliente.Location = New System.Drawing.Point(4, 5)
        Me.btnModificarCliente.Name = "btnModificarCliente"
        Me.btnModificarCliente.Size = New System.Drawing.Size(78, 31)
        Me.btnModificarCliente.TabIndex = 4
        Me.btnModificarCliente.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnModificarCliente, "Modificar Datos del Cliente")
        Me.btnModificarCliente.UseVisualStyleBackColor = True
        '
        'FrmGestionCliente
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.btnModificarCliente)
        Me.Controls.Add(Me.tablaSaldos)
        Me.Controls.Add(Me.tabGestion)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(800, 599)
        Me.Name = "FrmGestionCliente"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gestion Cliente"
        Me.tabGestion.ResumeLayout(False)
        Me.tabRecibos.ResumeLayout(False)
        Me.spcRecibos.Panel1.ResumeLayout(False)
        Me.spcRecibos.Panel2.ResumeLayout(False)
        CType(Me.spcRecibos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcRecibos.ResumeLayout(False)
        Me.gbxRecibo.ResumeLayout(False)
        CType(Me.dgvRecibos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsRecibos.ResumeLayout(False)
        Me.splitReciboDetalle.Panel1.ResumeLayout(False)
        Me.splitReciboDetalle.Panel2.ResumeLayout(False)
        CType(Me.splitReciboDetalle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitReciboDetalle.ResumeLayout(False)
        Me.gbxReciboLn.ResumeLayout(False)
        CType(Me.dgvReciboLinea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxReciboPagos.ResumeLayout(False)
        CType(Me.dgvPagosRecibo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxBuscarRecibos.ResumeLayout(False)
        Me.gbxBuscarRecibos.PerformLayout()
        Me.tsRecibo.ResumeLayout(False)
        Me.tsRecibo.PerformLayout()
        Me.tablaSaldos.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabGestion As System.Windows.Forms.TabControl
    Friend WithEvents tabRecibos As System.Windows.Forms.TabPage
    Friend WithEvents gbxBuscarRecibos As System.Windows.Forms.GroupBox
    Friend WithEvents dtpHastaRecibo As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpDesdeRecibo As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnBuscarRecibo As System.Windows.Forms.Button
    Friend WithEvents gbxReciboPagos As System.Windows.Forms.GroupBox
    Friend WithEvents dgvPagosRecibo As System.Windows.Forms.DataGridView
    Friend WithEvents gbxReciboLn As System.Windows.Forms.GroupBox
    Friend WithEvents dgvReciboLinea As System.Windows.Forms.DataGridView
    Friend WithEvents gbxRecibo As System.Windows.Forms.GroupBox
    Friend WithEvents dgvRecibos As System.Windows.Forms.DataGridView
    Friend WithEvents cmsRecibos As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnAnularRecibo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReImprimirReciboToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tablaSaldos As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tsRecibo As System.Windows.Forms.ToolStrip
    Friend WithEvents btnNuevoRecibo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbRecibo As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents spcRecibos As System.Windows.Forms.SplitContainer
    Friend WithEvents splitReciboDetalle As System.Windows.Forms.SplitContainer
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents DataGridViewTextBoxColumn8 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRecLimporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRecFPimporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRecFPimportePeso As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnModificarCliente As System.Windows.Forms.Button
    Friend WithEvents cbxSucursal As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnRecibo_PruebaV As ToolStripMenuItem
    Friend WithEvents btnModificar As ToolStripMenuItem
    Friend WithEvents btnModificarNroRecibo As ToolStripMenuItem
    Friend WithEvents btnModificarFechaRecibo As ToolStripMenuItem
    Friend WithEvents btnModificarCobradorRecibo As ToolStripMenuItem
    Friend WithEvents btnEliminarRecibo As ToolStripMenuItem
    Friend WithEvents btnConciliarRecibo As ToolStripMenuItem
    Friend WithEvents btnEnviarPorMailRecibo As ToolStripMenuItem
    Friend WithEvents lblRemitoValor As Label
    Friend WithEvents lblCtaCte As Label
    Friend WithEvents lblRemito As Label
    Friend WithEvents lblSenia As Label
    Friend WithEvents lblCredFavorValor As Label
    Friend WithEvents lblSeniaValor As Label
    Friend WithEvents lblCredFav As Label
    Friend WithEvents lblCtaCteValor As Label
    Friend WithEvents colImg As DataGridViewImageColumn
    Friend WithEvents DataGridViewTextBoxColumn17 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn18 As DataGridViewTextBoxColumn
    Friend WithEvents colFechaRegistracionRecibo As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn21 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn20 As DataGridViewTextBoxColumn
    Friend WithEvents colCobrador As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn19 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn23 As DataGridViewTextBoxColumn
    Friend WithEvents anulado As DataGridViewCheckBoxColumn
End Class
