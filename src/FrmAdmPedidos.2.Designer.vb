<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAdmPedidos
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAdmPedidos))
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tbcPestanias = New System.Windows.Forms.TabControl()
        Me.tbpPedidos = New System.Windows.Forms.TabPage()
        Me.spcPedidos = New System.Windows.Forms.SplitContainer()
        Me.gbxPedidos = New System.Windows.Forms.GroupBox()
        Me.dgvPedidos = New System.Windows.Forms.DataGridView()
        Me.cmsPedido = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCargarFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnReimprimir = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminar = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxPedidoLineas = New System.Windows.Forms.GroupBox()
        Me.dgvPedidoLineas = New System.Windows.Forms.DataGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbxRadEstado = New Telerik.WinControls.UI.RadCheckedDropDownList()
        Me.cbxSucursal = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.tsPedidos = New System.Windows.Forms.ToolStrip()
        Me.btnAgregarPedido = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnNuevoPedido = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.colEstado = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colPedidoId = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNroPedido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFechaHoraPedido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colClientePedido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSucursalPedido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVendedorPedido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTotalPedido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colZonaPedido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNroFactura = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colObservacionesPedido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProducto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIVA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPrecio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colBonificacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSubtotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEsCambio = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.tbcPestanias.SuspendLayout()
        Me.tbpPedidos.SuspendLayout()
        CType(Me.spcPedidos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPedidos.Panel1.SuspendLayout()
        Me.spcPedidos.Panel2.SuspendLayout()
        Me.spcPedidos.SuspendLayout()
        Me.gbxPedidos.SuspendLayout()
        CType(Me.dgvPedidos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPedido.SuspendLayout()
        Me.gbxPedidoLineas.SuspendLayout()
        CType(Me.dgvPedidoLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.cbxRadEstado, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsPedidos.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbcPestanias
        '
        Me.tbcPestanias.Controls.Add(Me.tbpPedidos)
        Me.tbcPestanias.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbcPestanias.Location = New System.Drawing.Point(0, 0)
        Me.tbcPestanias.Name = "tbcPestanias"
        Me.tbcPestanias.SelectedIndex = 0
        Me.tbcPestanias.Size = New System.Drawing.Size(882, 462)
        Me.tbcPestanias.TabIndex = 0
        '
        'tbpPedidos
        '
        Me.tbpPedidos.Controls.Add(Me.spcPedidos)
        Me.tbpPedidos.Controls.Add(Me.GroupBox1)
        Me.tbpPedidos.Location = New System.Drawing.Point(4, 22)
        Me.tbpPedidos.Name = "tbpPedidos"
        Me.tbpPedidos.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpPedidos.Size = New System.Drawing.Size(874, 436)
        Me.tbpPedidos.TabIndex = 0
        Me.tbpPedidos.Text = "Pedidos"
        Me.tbpPedidos.UseVisualStyleBackColor = True
        '
        'spcPedidos
        '
        Me.spcPedidos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcPedidos.Location = New System.Drawing.Point(11, 58)
        Me.spcPedidos.Name = "spcPedidos"
        Me.spcPedidos.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPedidos.Panel1
        '
        Me.spcPedidos.Panel1.Controls.Add(Me.gbxPedidos)
        '
        'spcPedidos.Panel2
        '
        Me.spcPedidos.Panel2.Controls.Add(Me.gbxPedidoLineas)
        Me.spcPedidos.Size = New System.Drawing.Size(853, 370)
        Me.spcPedidos.SplitterDistance = 198
        Me.spcPedidos.SplitterWidth = 8
        Me.spcPedidos.TabIndex = 66
        '
        'gbxPedidos
        '
        Me.gbxPedidos.Controls.Add(Me.dgvPedidos)
        Me.gbxPedidos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxPedidos.Location = New System.Drawing.Point(0, 0)
        Me.gbxPedidos.Name = "gbxPedidos"
        Me.gbxPedidos.Size = New System.Drawing.Size(853, 198)
        Me.gbxPedidos.TabIndex = 1
        Me.gbxPedidos.TabStop = False
        Me.gbxPedidos.Text = "Presupuestos"
        '
        'dgvPedidos
        '
        Me.dgvPedidos.AllowUserToAddRows = False
        Me.dgvPedidos.AllowUserToDeleteRows = False
        Me.dgvPedidos.AllowUserToOrderColumns = True
        Me.dgvPedidos.AllowUserToResizeRows = False
        Me.dgvPedidos.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvPedidos.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.CornflowerBlue
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPedidos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvPedidos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPedidos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colEstado, Me.colPedidoId, Me.colNroPedido, Me.colFechaHoraPedido, Me.colClientePedido, Me.colSucursalPedido, Me.colVendedorPedido, Me.colTotalPedido, Me.colZonaPedido, Me.colNroFactura, Me.colObservacionesPedido})
        Me.dgvPedidos.ContextMenuStrip = Me.cmsPedido
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPedidos.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvPedidos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPedidos.EnableHeadersVisualStyles = False
        Me.dgvPedidos.Location = New System.Drawing.Point(3, 16)
        Me.dgvPedidos.Margin = New System.Windows.Forms.Padding(4)
        Me.dgvPedidos.Name = "dgvPedidos"
        Me.dgvPedidos.ReadOnly = True
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPedidos.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgvPedidos.RowHeadersVisible = False
        Me.dgvPedidos.RowHeadersWidth = 51
        Me.dgvPedidos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPedidos.Size = New System.Drawing.Size(847, 179)
        Me.dgvPedidos.TabIndex = 1
        '
        'cmsPedido
        '
        Me.cmsPedido.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificar, Me.ToolStripSeparator1, Me.btnCargarFactura, Me.ToolStripSeparator2, Me.btnReimprimir, Me.btnEliminar})
        Me.cmsPedido.Name = "cmsReimprimirPresup"
        Me.cmsPedido.Size = New System.Drawing.Size(152, 104)
        '
        'btnModificar
        '
        Me.btnModificar.Image = CType(resources.GetObject("btnModificar.Image"), System.Drawing.Image)
        Me.btnModificar.Name = "btnModificar"
        Me.btnModificar.Size = New System.Drawing.Size(151, 22)
        Me.btnModificar.Text = "Modificar"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(148, 6)
        '
        'btnCargarFactura
        '
        Me.btnCargarFactura.Name = "btnCargarFactura"
        Me.btnCargarFactura.Size = New System.Drawing.Size(151, 22)
        Me.btnCargarFactura.Text = "Cargar Factura"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(148, 6)
        '
        'btnReimprimir
        '
        Me.btnReimprimir.Image = CType(resources.GetObject("btnReimprimir.Image"), System.Drawing.Image)
        Me.btnReimprimir.Name = "btnReimprimir"
        Me.btnReimprimir.Size = New System.Drawing.Size(151, 22)
        Me.btnReimprimir.Text = "Reimprimir"
        '
        'btnEliminar
        '
        Me.btnEliminar.Image = My.Resources.Resources.cross
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(151, 22)
        Me.btnEliminar.Text = "Eliminar"
        '
        'gbxPedidoLineas
        '
        Me.gbxPedidoLineas.Controls.Add(Me.dgvPedidoLineas)
        Me.gbxPedidoLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxPedidoLineas.Location = New System.Drawing.Point(0, 0)
        Me.gbxPedidoLineas.Name = "gbxPedidoLineas"
        Me.gbxPedidoLineas.Size = New System.Drawing.Size(853, 164)
        Me.gbxPedidoLineas.TabIndex = 1
        Me.gbxPedidoLineas.TabStop = False
        Me.gbxPedidoLineas.Text = "Detalle del Presupuesto"
        '
        'dgvPedidoLineas
        '
        Me.dgvPedidoLineas.AllowUserToAddRows = False
        Me.dgvPedidoLineas.AllowUserToDeleteRows = False
        Me.dgvPedidoLineas.AllowUserToOrderColumns = True
        Me.dgvPedidoLineas.AllowUserToResizeRows = False
        Me.dgvPedidoLineas.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvPedidoLineas.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.CornflowerBlue
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPedidoLineas.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvPedidoLineas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPedidoLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCantidad, Me.colCod, Me.colProducto, Me.colIVA, Me.colPrecio, Me.colBonificacion, Me.colSubtotal, Me.colEsCambio})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPedidoLineas.DefaultCellStyle = DataGridViewCellStyle5
        Me.dgvPedidoLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPedidoLineas.Location = New System.Drawing.Point(3, 16)
        Me.dgvPedidoLineas.Margin = New System.Windows.Forms.Padding(4)
        Me.dgvPedidoLineas.Name = "dgvPedidoLineas"
        Me.dgvPedidoLineas.ReadOnly = True
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPedidoLineas.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.dgvPedidoLineas.RowHeadersVisible = False
        Me.dgvPedidoLineas.RowHeadersWidth = 51
        Me.dgvPedidoLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPedidoLineas.Size = New System.Drawing.Size(847, 145)
        Me.dgvPedidoLineas.TabIndex = 1
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.cbxRadEstado)
        Me.GroupBox1.Controls.Add(Me.cbxSucursal)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.btnBuscar)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.dtpHasta)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.dtpDesde)
        Me.GroupBox1.Controls.Add(Me.tsPedidos)
        Me.GroupBox1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(11, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(853, 46)
        Me.GroupBox1.TabIndex = 65
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Buscar"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(540, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 13)
        Me.Label4.TabIndex = 180
        Me.Label4.Text = "Estado:"
        '
        'cbxRadEstado
        '
        Me.cbxRadEstado.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cbxRadEstado.DropDownHeight = 250
        Me.cbxRadEstado.Enabled = False
        Me.cbxRadEstado.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxRadEstado.Location = New System.Drawing.Point(595, 17)
        Me.cbxRadEstado.Name = "cbxRadEstado"
        '
        '
        '
        Me.cbxRadEstado.RootElement.ControlBounds = New System.Drawing.Rectangle(595, 17, 125, 20)
        Me.cbxRadEstado.RootElement.Enabled = False
        Me.cbxRadEstado.RootElement.StretchVertically = True
        Me.cbxRadEstado.Size = New System.Drawing.Size(122, 21)
        Me.cbxRadEstado.TabIndex = 179
        '
        'cbxSucursal
        '
        Me.cbxSucursal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSucursal.FormattingEnabled = True
        Me.cbxSucursal.Location = New System.Drawing.Point(356, 17)
        Me.cbxSucursal.Name = "cbxSucursal"
        Me.cbxSucursal.Size = New System.Drawing.Size(179, 21)
        Me.cbxSucursal.TabIndex = 178
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(292, 21)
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
        Me.btnBuscar.Location = New System.Drawing.Point(724, 13)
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
        Me.Label1.Location = New System.Drawing.Point(156, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 172
        Me.Label1.Text = "Hasta:"
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHasta.Location = New System.Drawing.Point(202, 17)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(86, 21)
        Me.dtpHasta.TabIndex = 171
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
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesde.Location = New System.Drawing.Point(67, 17)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(86, 21)
        Me.dtpDesde.TabIndex = 169
        '
        'tsPedidos
        '
        Me.tsPedidos.Dock = System.Windows.Forms.DockStyle.None
        Me.tsPedidos.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAgregarPedido})
        Me.tsPedidos.Location = New System.Drawing.Point(752, 14)
        Me.tsPedidos.Name = "tsPedidos"
        Me.tsPedidos.Size = New System.Drawing.Size(90, 25)
        Me.tsPedidos.TabIndex = 173
        Me.tsPedidos.Text = "ToolStrip1"
        '
        'btnAgregarPedido
        '
        Me.btnAgregarPedido.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevoPedido})
        Me.btnAgregarPedido.Image = CType(resources.GetObject("btnAgregarPedido.Image"), System.Drawing.Image)
        Me.btnAgregarPedido.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAgregarPedido.Name = "btnAgregarPedido"
        Me.btnAgregarPedido.Size = New System.Drawing.Size(78, 22)
        Me.btnAgregarPedido.Text = "Agregar"
        '
        'btnNuevoPedido
        '
        Me.btnNuevoPedido.Name = "btnNuevoPedido"
        Me.btnNuevoPedido.Size = New System.Drawing.Size(180, 22)
        Me.btnNuevoPedido.Text = "Pedido"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'colEstado
        '
        Me.colEstado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colEstado.HeaderText = ""
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        Me.colEstado.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colEstado.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colEstado.Width = 5
        '
        'colPedidoId
        '
        Me.colPedidoId.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPedidoId.DataPropertyName = "id"
        Me.colPedidoId.HeaderText = "PedidoId"
        Me.colPedidoId.MinimumWidth = 6
        Me.colPedidoId.Name = "colPedidoId"
        Me.colPedidoId.ReadOnly = True
        Me.colPedidoId.Visible = False
        Me.colPedidoId.Width = 55
        '
        'colNroPedido
        '
        Me.colNroPedido.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colNroPedido.DataPropertyName = "nro"
        Me.colNroPedido.HeaderText = "Nro."
        Me.colNroPedido.MinimumWidth = 6
        Me.colNroPedido.Name = "colNroPedido"
        Me.colNroPedido.ReadOnly = True
        Me.colNroPedido.Width = 52
        '
        'colFechaHoraPedido
        '
        Me.colFechaHoraPedido.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colFechaHoraPedido.DataPropertyName = "fechahora"
        DataGridViewCellStyle7.Format = "d"
        DataGridViewCellStyle7.NullValue = Nothing
        Me.colFechaHoraPedido.DefaultCellStyle = DataGridViewCellStyle7
        Me.colFechaHoraPedido.HeaderText = "Fecha"
        Me.colFechaHoraPedido.MinimumWidth = 6
        Me.colFechaHoraPedido.Name = "colFechaHoraPedido"
        Me.colFechaHoraPedido.ReadOnly = True
        Me.colFechaHoraPedido.Width = 62
        '
        'colClientePedido
        '
        Me.colClientePedido.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colClientePedido.DataPropertyName = "v_ClienteAyn"
        Me.colClientePedido.HeaderText = "Cliente"
        Me.colClientePedido.MinimumWidth = 6
        Me.colClientePedido.Name = "colClientePedido"
        Me.colClientePedido.ReadOnly = True
        Me.colClientePedido.Width = 64
        '
        'colSucursalPedido
        '
        Me.colSucursalPedido.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colSucursalPedido.DataPropertyName = "v_SucursalNombre"
        Me.colSucursalPedido.HeaderText = "Sucursal"
        Me.colSucursalPedido.MinimumWidth = 6
        Me.colSucursalPedido.Name = "colSucursalPedido"
        Me.colSucursalPedido.ReadOnly = True
        Me.colSucursalPedido.Visible = False
        Me.colSucursalPedido.Width = 73
        '
        'colVendedorPedido
        '
        Me.colVendedorPedido.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colVendedorPedido.DataPropertyName = "v_VendedorAyN"
        Me.colVendedorPedido.HeaderText = "Vendedor"
        Me.colVendedorPedido.MinimumWidth = 6
        Me.colVendedorPedido.Name = "colVendedorPedido"
        Me.colVendedorPedido.ReadOnly = True
        Me.colVendedorPedido.Width = 78
        '
        'colTotalPedido
        '
        Me.colTotalPedido.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colTotalPedido.DataPropertyName = "vTotalPedido"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle8.Format = "C2"
        DataGridViewCellStyle8.NullValue = Nothing
        Me.colTotalPedido.DefaultCellStyle = DataGridViewCellStyle8
        Me.colTotalPedido.HeaderText = "Total"
        Me.colTotalPedido.MinimumWidth = 6
        Me.colTotalPedido.Name = "colTotalPedido"
        Me.colTotalPedido.ReadOnly = True
        Me.colTotalPedido.Width = 56
        '
        'colZonaPedido
        '
        Me.colZonaPedido.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colZonaPedido.DataPropertyName = "v_Zona"
        Me.colZonaPedido.HeaderText = "Zona"
        Me.colZonaPedido.MinimumWidth = 6
        Me.colZonaPedido.Name = "colZonaPedido"
        Me.colZonaPedido.ReadOnly = True
        Me.colZonaPedido.Width = 57
        '
        'colNroFactura
        '
        Me.colNroFactura.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colNroFactura.DataPropertyName = "vNroFactura"
        Me.colNroFactura.HeaderText = "Nro. Factura"
        Me.colNroFactura.Name = "colNroFactura"
        Me.colNroFactura.ReadOnly = True
        Me.colNroFactura.Width = 91
        '
        'colObservacionesPedido
        '
        Me.colObservacionesPedido.DataPropertyName = "observaciones"
        Me.colObservacionesPedido.HeaderText = "Observaciones"
        Me.colObservacionesPedido.MinimumWidth = 6
        Me.colObservacionesPedido.Name = "colObservacionesPedido"
        Me.colObservacionesPedido.ReadOnly = True
        Me.colObservacionesPedido.Width = 125
        '
        'colCantidad
        '
        Me.colCantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCantidad.DataPropertyName = "cantidad"
        Me.colCantidad.HeaderText = "#"
        Me.colCantidad.MinimumWidth = 6
        Me.colCantidad.Name = "colCantidad"
        Me.colCantidad.ReadOnly = True
        Me.colCantidad.Width = 39
        '
        'colCod
        '
        Me.colCod.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCod.DataPropertyName = "v_ProdCodigo"
        Me.colCod.HeaderText = "Cód."
        Me.colCod.MinimumWidth = 6
        Me.colCod.Name = "colCod"
        Me.colCod.ReadOnly = True
        Me.colCod.Width = 54
        '
        'colProducto
        '
        Me.colProducto.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colProducto.DataPropertyName = "descripcion"
        Me.colProducto.HeaderText = "Producto"
        Me.colProducto.MinimumWidth = 6
        Me.colProducto.Name = "colProducto"
        Me.colProducto.ReadOnly = True
        Me.colProducto.Width = 75
        '
        'colIVA
        '
        Me.colIVA.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colIVA.DataPropertyName = "iva"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        Me.colIVA.DefaultCellStyle = DataGridViewCellStyle9
        Me.colIVA.HeaderText = "IVA"
        Me.colIVA.MinimumWidth = 6
        Me.colIVA.Name = "colIVA"
        Me.colIVA.ReadOnly = True
        Me.colIVA.Width = 49
        '
        'colPrecio
        '
        Me.colPrecio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPrecio.DataPropertyName = "precio"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle10.Format = "C2"
        DataGridViewCellStyle10.NullValue = Nothing
        Me.colPrecio.DefaultCellStyle = DataGridViewCellStyle10
        Me.colPrecio.HeaderText = "Precio"
        Me.colPrecio.MinimumWidth = 6
        Me.colPrecio.Name = "colPrecio"
        Me.colPrecio.ReadOnly = True
        Me.colPrecio.Width = 62
        '
        'colBonificacion
        '
        Me.colBonificacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colBonificacion.DataPropertyName = "bonificacion"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle11.Format = "C2"
        DataGridViewCellStyle11.NullValue = Nothing
        Me.colBonificacion.DefaultCellStyle = DataGridViewCellStyle11
        Me.colBonificacion.HeaderText = "Bonif."
        Me.colBonificacion.MinimumWidth = 6
        Me.colBonificacion.Name = "colBonificacion"
        Me.colBonificacion.ReadOnly = True
        Me.colBonificacion.Width = 59
        '
        'colSubtotal
        '
        Me.colSubtotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colSubtotal.DataPropertyName = "v_subTotal"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle12.Format = "C2"
        DataGridViewCellStyle12.NullValue = Nothing
        Me.colSubtotal.DefaultCellStyle = DataGridViewCellStyle12
        Me.colSubtotal.HeaderText = "Sub Total"
        Me.colSubtotal.MinimumWidth = 6
        Me.colSubtotal.Name = "colSubtotal"
        Me.colSubtotal.ReadOnly = True
        Me.colSubtotal.Width = 78
        '
        'colEsCambio
        '
        Me.colEsCambio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colEsCambio.DataPropertyName = "vEsCambio"
        Me.colEsCambio.HeaderText = "Cambio"
        Me.colEsCambio.MinimumWidth = 6
        Me.colEsCambio.Name = "colEsCambio"
        Me.colEsCambio.ReadOnly = True
        Me.colEsCambio.Width = 48
        '
        'FrmAdmPedidos
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.ClientSize = New System.Drawing.Size(882, 462)
        Me.Controls.Add(Me.tbcPestanias)
        Me.KeyPreview = True
        Me.Name = "FrmAdmPedidos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pedidos"
        Me.tbcPestanias.ResumeLayout(False)
        Me.tbpPedidos.ResumeLayout(False)
        Me.spcPedidos.Panel1.ResumeLayout(False)
        Me.spcPedidos.Panel2.ResumeLayout(False)
        CType(Me.spcPedidos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPedidos.ResumeLayout(False)
        Me.gbxPedidos.ResumeLayout(False)
        CType(Me.dgvPedidos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPedido.ResumeLayout(False)
        Me.gbxPedidoLineas.ResumeLayout(False)
        CType(Me.dgvPedidoLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.cbxRadEstado, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsPedidos.ResumeLayout(False)
        Me.tsPedidos.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
