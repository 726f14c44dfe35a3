Partial Class FrmPedido
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPedido))
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gbxDatosPedido = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblTipo = New System.Windows.Forms.Label()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.lblPuntoVenta = New System.Windows.Forms.Label()
        Me.chkNoModificable = New System.Windows.Forms.CheckBox()
        Me.chkCtaCte = New System.Windows.Forms.CheckBox()
        Me.txtObservaciones = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.pnlCliente = New System.Windows.Forms.Panel()
        Me.lblZona = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblSucursalDomicilio = New System.Windows.Forms.Label()
        Me.lblSucursalNombre = New System.Windows.Forms.Label()
        Me.lblCliente = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnHabilitarTodasLasZonas = New System.Windows.Forms.Button()
        Me.cbxZona = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbxVendedor = New System.Windows.Forms.ComboBox()
        Me.btnBuscarPedido = New System.Windows.Forms.Button()
        Me.lblNro = New System.Windows.Forms.Label()
        Me.panelBuscarCliente = New System.Windows.Forms.Panel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtClienteCod = New System.Windows.Forms.TextBox()
        Me.btnBuscarCliente = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtClienteAyN = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.spcGeneral = New System.Windows.Forms.SplitContainer()
        Me.dgvClientesBuscados = New System.Windows.Forms.DataGridView()
        Me.legajo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSucursal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDirSuc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colZona = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spcLineasImpuestos = New System.Windows.Forms.SplitContainer()
        Me.gbxPedidoLinea = New System.Windows.Forms.GroupBox()
        Me.spcLineas = New System.Windows.Forms.SplitContainer()
        Me.btnPromocion = New System.Windows.Forms.Button()
        Me.tablePanel = New System.Windows.Forms.TableLayoutPanel()
        Me.txtCodigoProducto = New System.Windows.Forms.TextBox()
        Me.lblCodigo = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblProducto = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.lblBonif = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lblCantidad = New System.Windows.Forms.Label()
        Me.lblPrecio = New System.Windows.Forms.Label()
        Me.lblIva = New System.Windows.Forms.Label()
        Me.txtBonif = New System.Windows.Forms.TextBox()
        Me.lblCantidadDisponible = New System.Windows.Forms.Label()
        Me.txtCantidadPedido = New System.Windows.Forms.TextBox()
        Me.lblCambio = New System.Windows.Forms.Label()
        Me.chkDevolucion = New System.Windows.Forms.CheckBox()
        Me.lblCantidadDeProductosCargados = New System.Windows.Forms.Label()
        Me.dgvLnPedidos = New System.Windows.Forms.DataGridView()
        Me.colCodigo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProducto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBonificacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrecio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSubTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEsCambio = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.cmsLineaPedido = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificar = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminar = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarImporte = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxImpuestos = New System.Windows.Forms.GroupBox()
        Me.dgvImpuestos = New System.Windows.Forms.DataGridView()
        Me.colImpuestoImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsTipoPromocion = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPromocion = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRecargo = New System.Windows.Forms.ToolStripMenuItem()
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.errPedidoLinea = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.timerParpadeo = New System.Windows.Forms.Timer(Me.components)
        Me.timerAvisoPromocion = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblSubTotalRedondeo = New System.Windows.Forms.Label()
        Me.lblFacturarPedido = New System.Windows.Forms.Label()
        Me.gbxDatosPedido.SuspendLayout()
        Me.pnlCliente.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.panelBuscarCliente.SuspendLayout()
        CType(Me.spcGeneral, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcGeneral.Panel1.SuspendLayout()
        Me.spcGeneral.Panel2.SuspendLayout()
        Me.spcGeneral.SuspendLayout()
        CType(Me.dgvClientesBuscados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcLineasImpuestos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcLineasImpuestos.Panel1.SuspendLayout()
        Me.spcLineasImpuestos.Panel2.SuspendLayout()
        Me.spcLineasImpuestos.SuspendLayout()
        Me.gbxPedidoLinea.SuspendLayout()
        CType(Me.spcLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcLineas.Panel1.SuspendLayout()
        Me.spcLineas.Panel2.SuspendLayout()
        Me.spcLineas.SuspendLayout()
        Me.tablePanel.SuspendLayout()
        CType(Me.dgvLnPedidos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLineaPedido.SuspendLayout()
        Me.gbxImpuestos.SuspendLayout()
        CType(Me.dgvImpuestos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsTipoPromocion.SuspendLayout()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.errPedidoLinea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbxDatosPedido
        '
        resources.ApplyResources(Me.gbxDatosPedido, "gbxDatosPedido")
        Me.gbxDatosPedido.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.gbxDatosPedido.Controls.Add(Me.Label13)
        Me.gbxDatosPedido.Controls.Add(Me.lblTipo)
        Me.gbxDatosPedido.Controls.Add(Me.cbxPtoVta)
        Me.gbxDatosPedido.Controls.Add(Me.lblPuntoVenta)
        Me.gbxDatosPedido.Controls.Add(Me.chkNoModificable)
        Me.gbxDatosPedido.Controls.Add(Me.chkCtaCte)
        Me.gbxDatosPedido.Controls.Add(Me.txtObservaciones)
        Me.gbxDatosPedido.Controls.Add(Me.Label4)
        Me.gbxDatosPedido.Controls.Add(Me.pnlCliente)
        Me.gbxDatosPedido.Controls.Add(Me.Panel1)
        Me.gbxDatosPedido.Controls.Add(Me.btnBuscarPedido)
        Me.gbxDatosPedido.Controls.Add(Me.lblNro)
        Me.gbxDatosPedido.Controls.Add(Me.panelBuscarCliente)
        Me.gbxDatosPedido.ForeColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.gbxDatosPedido.Name = "gbxDatosPedido"
        Me.gbxDatosPedido.TabStop = False
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'lblTipo
        '
        resources.ApplyResources(Me.lblTipo, "lblTipo")
        Me.lblTipo.BackColor = System.Drawing.Color.Transparent
        Me.lblTipo.Name = "lblTipo"
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.FormattingEnabled = True
        resources.ApplyResources(Me.cbxPtoVta, "cbxPtoVta")
        Me.cbxPtoVta.Name = "cbxPtoVta"
        '
        'lblPuntoVenta
        '
        resources.ApplyResources(Me.lblPuntoVenta, "lblPuntoVenta")
        Me.lblPuntoVenta.Name = "lblPuntoVenta"
        '
        'chkNoModificable
        '
        resources.ApplyResources(Me.chkNoModificable, "chkNoModificable")
        Me.chkNoModificable.Name = "chkNoModificable"
        Me.chkNoModificable.UseVisualStyleBackColor = True
        '
        'chkCtaCte
        '
        resources.ApplyResources(Me.chkCtaCte, "chkCtaCte")
        Me.chkCtaCte.Name = "chkCtaCte"
        Me.chkCtaCte.UseVisualStyleBackColor = True
        '
        'txtObservaciones
        '
        resources.ApplyResources(Me.txtObservaciones, "txtObservaciones")
        Me.txtObservaciones.Name = "txtObservaciones"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Name = "Label4"
        '
        'pnlCliente
        '
        Me.pnlCliente.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnlCliente.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCliente.Controls.Add(Me.lblZona)
        Me.pnlCliente.Controls.Add(Me.Label11)
        Me.pnlCliente.Controls.Add(Me.Label10)
        Me.pnlCliente.Controls.Add(Me.Label9)
        Me.pnlCliente.Controls.Add(Me.lblSucursalDomicilio)
        Me.pnlCliente.Controls.Add(Me.lblSucursalNombre)
        Me.pnlCliente.Controls.Add(Me.lblCliente)
        resources.ApplyResources(Me.pnlCliente, "pnlCliente")
        Me.pnlCliente.Name = "pnlCliente"
        '
        'lblZona
        '
        Me.lblZona.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblZona, "lblZona")
        Me.lblZona.Name = "lblZona"
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'lblSucursalDomicilio
        '
        Me.lblSucursalDomicilio.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblSucursalDomicilio, "lblSucursalDomicilio")
        Me.lblSucursalDomicilio.Name = "lblSucursalDomicilio"
        '
        'lblSucursalNombre
        '
        Me.lblSucursalNombre.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblSucursalNombre, "lblSucursalNombre")
        Me.lblSucursalNombre.Name = "lblSucursalNombre"
        '
        'lblCliente
        '
        Me.lblCliente.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblCliente, "lblCliente")
        Me.lblCliente.Name = "lblCliente"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnHabilitarTodasLasZonas)
        Me.Panel1.Controls.Add(Me.cbxZona)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.dtpFecha)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.cbxVendedor)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'btnHabilitarTodasLasZonas
        '
        resources.ApplyResources(Me.btnHabilitarTodasLasZonas, "btnHabilitarTodasLasZonas")
        Me.btnHabilitarTodasLasZonas.Name = "btnHabilitarTodasLasZonas"
        Me.btnHabilitarTodasLasZonas.UseVisualStyleBackColor = True
        '
        'cbxZona
        '
        resources.ApplyResources(Me.cbxZona, "cbxZona")
        Me.cbxZona.ForeColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.cbxZona.FormattingEnabled = True
        Me.cbxZona.Name = "cbxZona"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'dtpFecha
        '
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        resources.ApplyResources(Me.dtpFecha, "dtpFecha")
        Me.dtpFecha.Name = "dtpFecha"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'cbxVendedor
        '
        resources.ApplyResources(Me.cbxVendedor, "cbxVendedor")
        Me.cbxVendedor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.cbxVendedor.FormattingEnabled = True
        Me.cbxVendedor.Name = "cbxVendedor"
        '
        'btnBuscarPedido
        '
        Me.btnBuscarPedido.BackColor = System.Drawing.Color.Silver
        Me.btnBuscarPedido.FlatAppearance.BorderSize = 0
        Me.btnBuscarPedido.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.btnBuscarPedido.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        resources.ApplyResources(Me.btnBuscarPedido, "btnBuscarPedido")
        Me.btnBuscarPedido.Name = "btnBuscarPedido"
        Me.btnBuscarPedido.UseVisualStyleBackColor = False
        '
        'lblNro
        '
        resources.ApplyResources(Me.lblNro, "lblNro")
        Me.lblNro.BackColor = System.Drawing.Color.Transparent
        Me.lblNro.Name = "lblNro"
        '
        'panelBuscarCliente
        '
        Me.panelBuscarCliente.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.panelBuscarCliente.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelBuscarCliente.Controls.Add(Me.Label8)
        Me.panelBuscarCliente.Controls.Add(Me.txtClienteCod)
        Me.panelBuscarCliente.Controls.Add(Me.btnBuscarCliente)
        Me.panelBuscarCliente.Controls.Add(Me.Label7)
        Me.panelBuscarCliente.Controls.Add(Me.txtClienteAyN)
        resources.ApplyResources(Me.panelBuscarCliente, "panelBuscarCliente")
        Me.panelBuscarCliente.Name = "panelBuscarCliente"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'txtClienteCod
        '
        resources.ApplyResources(Me.txtClienteCod, "txtClienteCod")
        Me.txtClienteCod.Name = "txtClienteCod"
        '
        'btnBuscarCliente
        '
        Me.btnBuscarCliente.BackColor = System.Drawing.Color.Silver
        Me.btnBuscarCliente.FlatAppearance.BorderSize = 0
        Me.btnBuscarCliente.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.btnBuscarCliente.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        resources.ApplyResources(Me.btnBuscarCliente, "btnBuscarCliente")
        Me.btnBuscarCliente.Name = "btnBuscarCliente"
        Me.btnBuscarCliente.UseVisualStyleBackColor = False
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'txtClienteAyN
        '
        resources.ApplyResources(Me.txtClienteAyN, "txtClienteAyN")
        Me.txtClienteAyN.Name = "txtClienteAyN"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'spcGeneral
        '
        resources.ApplyResources(Me.spcGeneral, "spcGeneral")
        Me.spcGeneral.Name = "spcGeneral"
        '
        'spcGeneral.Panel1
        '
        Me.spcGeneral.Panel1.Controls.Add(Me.dgvClientesBuscados)
        '
        'spcGeneral.Panel2
        '
        Me.spcGeneral.Panel2.Controls.Add(Me.spcLineasImpuestos)
        '
        'dgvClientesBuscados
        '
        Me.dgvClientesBuscados.AllowUserToAddRows = False
        Me.dgvClientesBuscados.AllowUserToDeleteRows = False
        Me.dgvClientesBuscados.AllowUserToResizeRows = False
        Me.dgvClientesBuscados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvClientesBuscados.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvClientesBuscados.ColumnHeadersVisible = False
        Me.dgvClientesBuscados.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.legajo, Me.colCliente, Me.colSucursal, Me.colDirSuc, Me.colZona})
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle16.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle16.Font = New System.Drawing.Font("Verdana", 8.25!)
        DataGridViewCellStyle16.ForeColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        DataGridViewCellStyle16.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        DataGridViewCellStyle16.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvClientesBuscados.DefaultCellStyle = DataGridViewCellStyle16
        resources.ApplyResources(Me.dgvClientesBuscados, "dgvClientesBuscados")
        Me.dgvClientesBuscados.Name = "dgvClientesBuscados"
        Me.dgvClientesBuscados.ReadOnly = True
        Me.dgvClientesBuscados.RowHeadersVisible = False
        Me.dgvClientesBuscados.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'legajo
        '
        Me.legajo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.legajo.DataPropertyName = "vClienteCodigo"
        resources.ApplyResources(Me.legajo, "legajo")
        Me.legajo.Name = "legajo"
        Me.legajo.ReadOnly = True
        '
        'colCliente
        '
        Me.colCliente.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCliente.DataPropertyName = "vClienteAyN"
        resources.ApplyResources(Me.colCliente, "colCliente")
        Me.colCliente.Name = "colCliente"
        Me.colCliente.ReadOnly = True
        '
        'colSucursal
        '
        Me.colSucursal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colSucursal.DataPropertyName = "nombre"
        resources.ApplyResources(Me.colSucursal, "colSucursal")
        Me.colSucursal.Name = "colSucursal"
        Me.colSucursal.ReadOnly = True
        '
        'colDirSuc
        '
        Me.colDirSuc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colDirSuc.DataPropertyName = "direccion"
        resources.ApplyResources(Me.colDirSuc, "colDirSuc")
        Me.colDirSuc.Name = "colDirSuc"
        Me.colDirSuc.ReadOnly = True
        '
        'colZona
        '
        Me.colZona.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colZona.DataPropertyName = "vZonaNombre"
        resources.ApplyResources(Me.colZona, "colZona")
        Me.colZona.Name = "colZona"
        Me.colZona.ReadOnly = True
        '
        'spcLineasImpuestos
        '
        resources.ApplyResources(Me.spcLineasImpuestos, "spcLineasImpuestos")
        Me.spcLineasImpuestos.Name = "spcLineasImpuestos"
        '
        'spcLineasImpuestos.Panel1
        '
        Me.spcLineasImpuestos.Panel1.Controls.Add(Me.gbxPedidoLinea)
        '
        'spcLineasImpuestos.Panel2
        '
        Me.spcLineasImpuestos.Panel2.Controls.Add(Me.gbxImpuestos)
        '
        'gbxPedidoLinea
        '
        Me.gbxPedidoLinea.Controls.Add(Me.spcLineas)
        resources.ApplyResources(Me.gbxPedidoLinea, "gbxPedidoLinea")
        Me.gbxPedidoLinea.Name = "gbxPedidoLinea"
        Me.gbxPedidoLinea.TabStop = False
        '
        'spcLineas
        '
        resources.ApplyResources(Me.spcLineas, "spcLineas")
        Me.spcLineas.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcLineas.Name = "spcLineas"
        '
        'spcLineas.Panel1
        '
        Me.spcLineas.Panel1.Controls.Add(Me.btnPromocion)
        Me.spcLineas.Panel1.Controls.Add(Me.tablePanel)
        '
        'spcLineas.Panel2
        '
        Me.spcLineas.Panel2.Controls.Add(Me.lblCantidadDeProductosCargados)
        Me.spcLineas.Panel2.Controls.Add(Me.dgvLnPedidos)
        '
        'btnPromocion
        '
        resources.ApplyResources(Me.btnPromocion, "btnPromocion")
        Me.btnPromocion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnPromocion.Name = "btnPromocion"
        Me.ToolTip1.SetToolTip(Me.btnPromocion, resources.GetString("btnPromocion.ToolTip"))
        Me.btnPromocion.UseVisualStyleBackColor = True
        '
        'tablePanel
        '
        resources.ApplyResources(Me.tablePanel, "tablePanel")
        Me.tablePanel.Controls.Add(Me.txtCodigoProducto, 0, 1)
        Me.tablePanel.Controls.Add(Me.lblCodigo, 0, 0)
        Me.tablePanel.Controls.Add(Me.Label16, 1, 0)
        Me.tablePanel.Controls.Add(Me.lblProducto, 1, 1)
        Me.tablePanel.Controls.Add(Me.Label21, 6, 0)
        Me.tablePanel.Controls.Add(Me.Label20, 5, 0)
        Me.tablePanel.Controls.Add(Me.lblBonif, 4, 0)
        Me.tablePanel.Controls.Add(Me.Label18, 3, 0)
        Me.tablePanel.Controls.Add(Me.lblCantidad, 2, 0)
        Me.tablePanel.Controls.Add(Me.lblPrecio, 6, 1)
        Me.tablePanel.Controls.Add(Me.lblIva, 5, 1)
        Me.tablePanel.Controls.Add(Me.txtBonif, 4, 1)
        Me.tablePanel.Controls.Add(Me.lblCantidadDisponible, 3, 1)
        Me.tablePanel.Controls.Add(Me.txtCantidadPedido, 2, 1)
        Me.tablePanel.Controls.Add(Me.lblCambio, 7, 0)
        Me.tablePanel.Controls.Add(Me.chkDevolucion, 7, 1)
        Me.tablePanel.Name = "tablePanel"
        '
        'txtCodigoProducto
        '
        resources.ApplyResources(Me.txtCodigoProducto, "txtCodigoProducto")
        Me.txtCodigoProducto.Name = "txtCodigoProducto"
        '
        'lblCodigo
        '
        resources.ApplyResources(Me.lblCodigo, "lblCodigo")
        Me.lblCodigo.Name = "lblCodigo"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'lblProducto
        '
        resources.ApplyResources(Me.lblProducto, "lblProducto")
        Me.lblProducto.Name = "lblProducto"
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Name = "Label20"
        '
        'lblBonif
        '
        resources.ApplyResources(Me.lblBonif, "lblBonif")
        Me.lblBonif.Name = "lblBonif"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'lblCantidad
        '
        resources.ApplyResources(Me.lblCantidad, "lblCantidad")
        Me.lblCantidad.Name = "lblCantidad"
        '
        'lblPrecio
        '
        resources.ApplyResources(Me.lblPrecio, "lblPrecio")
        Me.lblPrecio.Name = "lblPrecio"
        '
        'lblIva
        '
        resources.ApplyResources(Me.lblIva, "lblIva")
        Me.lblIva.Name = "lblIva"
        '
        'txtBonif
        '
        resources.ApplyResources(Me.txtBonif, "txtBonif")
        Me.txtBonif.Name = "txtBonif"
        '
        'lblCantidadDisponible
        '
        resources.ApplyResources(Me.lblCantidadDisponible, "lblCantidadDisponible")
        Me.lblCantidadDisponible.Name = "lblCantidadDisponible"
        '
        'txtCantidadPedido
        '
        resources.ApplyResources(Me.txtCantidadPedido, "txtCantidadPedido")
        Me.txtCantidadPedido.Name = "txtCantidadPedido"
        '
        'lblCambio
        '
        resources.ApplyResources(Me.lblCambio, "lblCambio")
        Me.lblCambio.Name = "lblCambio"
        '
        'chkDevolucion
        '
        resources.ApplyResources(Me.chkDevolucion, "chkDevolucion")
        Me.chkDevolucion.Name = "chkDevolucion"
        Me.chkDevolucion.UseVisualStyleBackColor = True
        '
        'lblCantidadDeProductosCargados
        '
        resources.ApplyResources(Me.lblCantidadDeProductosCargados, "lblCantidadDeProductosCargados")
        Me.lblCantidadDeProductosCargados.Name = "lblCantidadDeProductosCargados"
        '
        'dgvLnPedidos
        '
        Me.dgvLnPedidos.AllowUserToAddRows = False
        Me.dgvLnPedidos.AllowUserToDeleteRows = False
        resources.ApplyResources(Me.dgvLnPedidos, "dgvLnPedidos")
        Me.dgvLnPedidos.BackgroundColor = System.Drawing.Color.Silver
        Me.dgvLnPedidos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvLnPedidos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLnPedidos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCodigo, Me.colProducto, Me.colCantidad, Me.colBonificacion, Me.colIva, Me.colPrecio, Me.colSubTotal, Me.colEsCambio})
        Me.dgvLnPedidos.ContextMenuStrip = Me.cmsLineaPedido
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle17.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Verdana", 8.25!)
        DataGridViewCellStyle17.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle17.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        DataGridViewCellStyle17.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle17.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvLnPedidos.DefaultCellStyle = DataGridViewCellStyle17
        Me.dgvLnPedidos.Name = "dgvLnPedidos"
        Me.dgvLnPedidos.ReadOnly = True
        Me.dgvLnPedidos.RowHeadersVisible = False
        Me.dgvLnPedidos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        '
        'colCodigo
        '
        Me.colCodigo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCodigo.DataPropertyName = "v_ProdCodigo"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        Me.colCodigo.DefaultCellStyle = DataGridViewCellStyle1
        resources.ApplyResources(Me.colCodigo, "colCodigo")
        Me.colCodigo.Name = "colCodigo"
        Me.colCodigo.ReadOnly = True
        '
        'colProducto
        '
        Me.colProducto.DataPropertyName = "descripcion"
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
        Me.colProducto.DefaultCellStyle = DataGridViewCellStyle19
        resources.ApplyResources(Me.colProducto, "colProducto")
        Me.colProducto.Name = "colProducto"
        Me.colProducto.ReadOnly = True
        '
        'colCantidad
        '
        Me.colCantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCantidad.DataPropertyName = "cantidad"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle8.Format = "N0"
        DataGridViewCellStyle8.NullValue = Nothing
        Me.colCantidad.DefaultCellStyle = DataGridViewCellStyle8
        resources.ApplyResources(Me.colCantidad, "colCantidad")
        Me.colCantidad.Name = "colCantidad"
        Me.colCantidad.ReadOnly = True
        '
        'colBonificacion
        '
        Me.colBonificacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colBonificacion.DataPropertyName = "bonificacion"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle9.Format = "N2"
        DataGridViewCellStyle9.NullValue = "0"
        Me.colBonificacion.DefaultCellStyle = DataGridViewCellStyle9
        resources.ApplyResources(Me.colBonificacion, "colBonificacion")
        Me.colBonificacion.Name = "colBonificacion"
        Me.colBonificacion.ReadOnly = True
        '
        'colIva
        '
        Me.colIva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colIva.DataPropertyName = "iva"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle10.Format = "N2"
        DataGridViewCellStyle10.NullValue = "0"
        Me.colIva.DefaultCellStyle = DataGridViewCellStyle10
        resources.ApplyResources(Me.colIva, "colIva")
        Me.colIva.Name = "colIva"
        Me.colIva.ReadOnly = True
        '
        'colPrecio
        '
        Me.colPrecio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPrecio.DataPropertyName = "precio"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle11.Format = "C2"
        DataGridViewCellStyle11.NullValue = "0"
        Me.colPrecio.DefaultCellStyle = DataGridViewCellStyle11
        resources.ApplyResources(Me.colPrecio, "colPrecio")
        Me.colPrecio.Name = "colPrecio"
        Me.colPrecio.ReadOnly = True
        '
        'colSubTotal
        '
        Me.colSubTotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colSubTotal.DataPropertyName = "v_subTotal"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle12.Format = "C2"
        DataGridViewCellStyle12.NullValue = "0"
        Me.colSubTotal.DefaultCellStyle = DataGridViewCellStyle12
        resources.ApplyResources(Me.colSubTotal, "colSubTotal")
        Me.colSubTotal.Name = "colSubTotal"
        Me.colSubTotal.ReadOnly = True
        '
        'colEsCambio
        '
        Me.colEsCambio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colEsCambio.DataPropertyName = "vEsCambio"
        resources.ApplyResources(Me.colEsCambio, "colEsCambio")
        Me.colEsCambio.Name = "colEsCambio"
        Me.colEsCambio.ReadOnly = True
        '
        'cmsLineaPedido
        '
        Me.cmsLineaPedido.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsLineaPedido.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificar, Me.btnEliminar, Me.btnModificarImporte})
        Me.cmsLineaPedido.Name = "cmsCliente"
        resources.ApplyResources(Me.cmsLineaPedido, "cmsLineaPedido")
        '
        'btnModificar
        '
        Me.btnModificar.Name = "btnModificar"
        resources.ApplyResources(Me.btnModificar, "btnModificar")
        '
        'btnEliminar
        '
        Me.btnEliminar.Name = "btnEliminar"
        resources.ApplyResources(Me.btnEliminar, "btnEliminar")
        '
        'btnModificarImporte
        '
        resources.ApplyResources(Me.btnModificarImporte, "btnModificarImporte")
        Me.btnModificarImporte.Name = "btnModificarImporte"
        '
        'gbxImpuestos
        '
        Me.gbxImpuestos.Controls.Add(Me.dgvImpuestos)
        resources.ApplyResources(Me.gbxImpuestos, "gbxImpuestos")
        Me.gbxImpuestos.Name = "gbxImpuestos"
        Me.gbxImpuestos.TabStop = False
        '
        'dgvImpuestos
        '
        Me.dgvImpuestos.AllowUserToAddRows = False
        Me.dgvImpuestos.AllowUserToDeleteRows = False
        Me.dgvImpuestos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvImpuestos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvImpuestos.ColumnHeadersVisible = False
        Me.dgvImpuestos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colImpuestoImporte})
        resources.ApplyResources(Me.dgvImpuestos, "dgvImpuestos")
        Me.dgvImpuestos.Name = "dgvImpuestos"
        Me.dgvImpuestos.ReadOnly = True
        Me.dgvImpuestos.RowHeadersVisible = False
        '
        'colImpuestoImporte
        '
        Me.colImpuestoImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colImpuestoImporte.DataPropertyName = "v_ImpuestoImporte"
        resources.ApplyResources(Me.colImpuestoImporte, "colImpuestoImporte")
        Me.colImpuestoImporte.Name = "colImpuestoImporte"
        Me.colImpuestoImporte.ReadOnly = True
        '
        'cmsTipoPromocion
        '
        Me.cmsTipoPromocion.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsTipoPromocion.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPromocion, Me.mnuRecargo})
        Me.cmsTipoPromocion.Name = "cmsTipoPromocion"
        resources.ApplyResources(Me.cmsTipoPromocion, "cmsTipoPromocion")
        '
        'mnuPromocion
        '
        Me.mnuPromocion.Name = "mnuPromocion"
        resources.ApplyResources(Me.mnuPromocion, "mnuPromocion")
        '
        'mnuRecargo
        '
        Me.mnuRecargo.Name = "mnuRecargo"
        resources.ApplyResources(Me.mnuRecargo, "mnuRecargo")
        '
        'erpError
        '
        Me.erpError.ContainerControl = Me
        '
        'errPedidoLinea
        '
        Me.errPedidoLinea.ContainerControl = Me
        '
        'timerParpadeo
        '
        Me.timerParpadeo.Interval = 350
        '
        'lblSubTotalRedondeo
        '
        resources.ApplyResources(Me.lblSubTotalRedondeo, "lblSubTotalRedondeo")
        Me.lblSubTotalRedondeo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblSubTotalRedondeo.Name = "lblSubTotalRedondeo"
        '
        'lblFacturarPedido
        '
        resources.ApplyResources(Me.lblFacturarPedido, "lblFacturarPedido")
        Me.lblFacturarPedido.Name = "lblFacturarPedido"
        '
        'FrmPedido
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblFacturarPedido)
        Me.Controls.Add(Me.lblSubTotalRedondeo)
        Me.Controls.Add(Me.spcGeneral)
        Me.Controls.Add(Me.gbxDatosPedido)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Name = "FrmPedido"
        Me.gbxDatosPedido.ResumeLayout(False)
        Me.gbxDatosPedido.PerformLayout()
        Me.pnlCliente.ResumeLayout(False)
        Me.pnlCliente.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.panelBuscarCliente.ResumeLayout(False)
        Me.panelBuscarCliente.PerformLayout()
        Me.spcGeneral.Panel1.ResumeLayout(False)
        Me.spcGeneral.Panel2.ResumeLayout(False)
        CType(Me.spcGeneral, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcGeneral.ResumeLayout(False)
        CType(Me.dgvClientesBuscados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcLineasImpuestos.Panel1.ResumeLayout(False)
        Me.spcLineasImpuestos.Panel2.ResumeLayout(False)
        CType(Me.spcLineasImpuestos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcLineasImpuestos.ResumeLayout(False)
        Me.gbxPedidoLinea.ResumeLayout(False)
        Me.spcLineas.Panel1.ResumeLayout(False)
        Me.spcLineas.Panel2.ResumeLayout(False)
        CType(Me.spcLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcLineas.ResumeLayout(False)
        Me.tablePanel.ResumeLayout(False)
        Me.tablePanel.PerformLayout()
        CType(Me.dgvLnPedidos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLineaPedido.ResumeLayout(False)
        Me.gbxImpuestos.ResumeLayout(False)
        CType(Me.dgvImpuestos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsTipoPromocion.ResumeLayout(False)
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.errPedidoLinea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
