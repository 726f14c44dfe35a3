<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPromocionNueva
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPromocionNueva))
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.spcTodo = New System.Windows.Forms.SplitContainer()
        Me.gbxPromocion = New System.Windows.Forms.GroupBox()
        Me.btnEliminar = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.chkRecargo = New System.Windows.Forms.CheckBox()
        Me.chkDescuento = New System.Windows.Forms.CheckBox()
        Me.btnBuscarCuentaRecargo = New System.Windows.Forms.Button()
        Me.btnBuscarCuenta = New System.Windows.Forms.Button()
        Me.chkFin = New System.Windows.Forms.CheckBox()
        Me.cbxEmpresa = New System.Windows.Forms.ComboBox()
        Me.cbxTipoPromocion = New System.Windows.Forms.ComboBox()
        Me.cbxCatCliente = New System.Windows.Forms.ComboBox()
        Me.lblCuentaRecargo = New System.Windows.Forms.Label()
        Me.chkCatCliente = New System.Windows.Forms.CheckBox()
        Me.lblCuenta = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblEmpresa = New System.Windows.Forms.Label()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.btnBorrarMarketing = New System.Windows.Forms.Button()
        Me.btnBuscarMarketing = New System.Windows.Forms.Button()
        Me.lblMarketing = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.dtpFechaFin = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpFechaInicio = New System.Windows.Forms.DateTimePicker()
        Me.lblInicio = New System.Windows.Forms.Label()
        Me.gbxPromocionLinea = New System.Windows.Forms.GroupBox()
        Me.dgvPromocionLinea = New System.Windows.Forms.DataGridView()
        Me.colIcono = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colLinOrden = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPLAplicable = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.descuento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTope = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPLTopeAu = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPara = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colQuitarSeniaNC = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colPromLinEditarCombinables = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.colLinCombinaciones = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsPromocionLinea = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnNuevaPromocionLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarPromocionLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminarPromocionLinea = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcTodo.Panel1.SuspendLayout()
        Me.spcTodo.Panel2.SuspendLayout()
        Me.spcTodo.SuspendLayout()
        Me.gbxPromocion.SuspendLayout()
        Me.gbxPromocionLinea.SuspendLayout()
        CType(Me.dgvPromocionLinea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPromocionLinea.SuspendLayout()
        Me.SuspendLayout()
        '
        'spcTodo
        '
        Me.spcTodo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcTodo.Location = New System.Drawing.Point(0, 0)
        Me.spcTodo.Name = "spcTodo"
        Me.spcTodo.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcTodo.Panel1
        '
        Me.spcTodo.Panel1.Controls.Add(Me.gbxPromocion)
        '
        'spcTodo.Panel2
        '
        Me.spcTodo.Panel2.Controls.Add(Me.gbxPromocionLinea)
        Me.spcTodo.Size = New System.Drawing.Size(784, 561)
        Me.spcTodo.SplitterDistance = 152
        Me.spcTodo.SplitterWidth = 8
        Me.spcTodo.TabIndex = 0
        '
        'gbxPromocion
        '
        Me.gbxPromocion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbxPromocion.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxPromocion.Controls.Add(Me.btnEliminar)
        Me.gbxPromocion.Controls.Add(Me.btnGuardar)
        Me.gbxPromocion.Controls.Add(Me.chkRecargo)
        Me.gbxPromocion.Controls.Add(Me.chkDescuento)
        Me.gbxPromocion.Controls.Add(Me.btnBuscarCuentaRecargo)
        Me.gbxPromocion.Controls.Add(Me.btnBuscarCuenta)
        Me.gbxPromocion.Controls.Add(Me.chkFin)
        Me.gbxPromocion.Controls.Add(Me.cbxEmpresa)
        Me.gbxPromocion.Controls.Add(Me.cbxTipoPromocion)
        Me.gbxPromocion.Controls.Add(Me.cbxCatCliente)
        Me.gbxPromocion.Controls.Add(Me.lblCuentaRecargo)
        Me.gbxPromocion.Controls.Add(Me.chkCatCliente)
        Me.gbxPromocion.Controls.Add(Me.lblCuenta)
        Me.gbxPromocion.Controls.Add(Me.Label2)
        Me.gbxPromocion.Controls.Add(Me.lblEmpresa)
        Me.gbxPromocion.Controls.Add(Me.txtDescripcion)
        Me.gbxPromocion.Controls.Add(Me.btnBorrarMarketing)
        Me.gbxPromocion.Controls.Add(Me.btnBuscarMarketing)
        Me.gbxPromocion.Controls.Add(Me.lblMarketing)
        Me.gbxPromocion.Controls.Add(Me.Label7)
        Me.gbxPromocion.Controls.Add(Me.dtpFechaFin)
        Me.gbxPromocion.Controls.Add(Me.Label1)
        Me.gbxPromocion.Controls.Add(Me.dtpFechaInicio)
        Me.gbxPromocion.Controls.Add(Me.lblInicio)
        Me.gbxPromocion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxPromocion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxPromocion.Location = New System.Drawing.Point(3, 3)
        Me.gbxPromocion.Name = "gbxPromocion"
        Me.gbxPromocion.Size = New System.Drawing.Size(778, 146)
        Me.gbxPromocion.TabIndex = 2
        Me.gbxPromocion.TabStop = False
        Me.gbxPromocion.Text = "Promoción"
        '
        'btnEliminar
        '
        Me.btnEliminar.Location = New System.Drawing.Point(607, 106)
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(75, 23)
        Me.btnEliminar.TabIndex = 25
        Me.btnEliminar.Text = "Eliminar"
        Me.btnEliminar.UseVisualStyleBackColor = True
        '
        'btnGuardar
        '
        Me.btnGuardar.Location = New System.Drawing.Point(689, 106)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(75, 23)
        Me.btnGuardar.TabIndex = 24
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'chkRecargo
        '
        Me.chkRecargo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkRecargo.AutoSize = True
        Me.chkRecargo.Location = New System.Drawing.Point(572, 41)
        Me.chkRecargo.Name = "chkRecargo"
        Me.chkRecargo.Size = New System.Drawing.Size(78, 17)
        Me.chkRecargo.TabIndex = 23
        Me.chkRecargo.Text = "Recargo:"
        Me.chkRecargo.UseVisualStyleBackColor = True
        '
        'chkDescuento
        '
        Me.chkDescuento.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDescuento.AutoSize = True
        Me.chkDescuento.Location = New System.Drawing.Point(355, 41)
        Me.chkDescuento.Name = "chkDescuento"
        Me.chkDescuento.Size = New System.Drawing.Size(91, 17)
        Me.chkDescuento.TabIndex = 23
        Me.chkDescuento.Text = "Descuento:"
        Me.chkDescuento.UseVisualStyleBackColor = True
        '
        'btnBuscarCuentaRecargo
        '
        Me.btnBuscarCuentaRecargo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBuscarCuentaRecargo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarCuentaRecargo.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarCuentaRecargo.Image = CType(resources.GetObject("btnBuscarCuentaRecargo.Image"), System.Drawing.Image)
        Me.btnBuscarCuentaRecargo.Location = New System.Drawing.Point(741, 39)
        Me.btnBuscarCuentaRecargo.Name = "btnBuscarCuentaRecargo"
        Me.btnBuscarCuentaRecargo.Size = New System.Drawing.Size(24, 24)
        Me.btnBuscarCuentaRecargo.TabIndex = 12
        Me.btnBuscarCuentaRecargo.UseVisualStyleBackColor = True
        '
        'btnBuscarCuenta
        '
        Me.btnBuscarCuenta.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBuscarCuenta.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarCuenta.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarCuenta.Image = CType(resources.GetObject("btnBuscarCuenta.Image"), System.Drawing.Image)
        Me.btnBuscarCuenta.Location = New System.Drawing.Point(535, 39)
        Me.btnBuscarCuenta.Name = "btnBuscarCuenta"
        Me.btnBuscarCuenta.Size = New System.Drawing.Size(24, 24)
        Me.btnBuscarCuenta.TabIndex = 9
        Me.btnBuscarCuenta.UseVisualStyleBackColor = True
        '
        'chkFin
        '
        Me.chkFin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkFin.AutoSize = True
        Me.chkFin.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFin.ForeColor = System.Drawing.Color.White
        Me.chkFin.Location = New System.Drawing.Point(607, 16)
        Me.chkFin.Name = "chkFin"
        Me.chkFin.Size = New System.Drawing.Size(47, 17)
        Me.chkFin.TabIndex = 3
        Me.chkFin.Text = "Fin:"
        Me.chkFin.UseVisualStyleBackColor = True
        '
        'cbxEmpresa
        '
        Me.cbxEmpresa.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxEmpresa.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxEmpresa.DropDownWidth = 250
        Me.cbxEmpresa.FormattingEnabled = True
        Me.cbxEmpresa.Location = New System.Drawing.Point(642, 69)
        Me.cbxEmpresa.Name = "cbxEmpresa"
        Me.cbxEmpresa.Size = New System.Drawing.Size(122, 21)
        Me.cbxEmpresa.TabIndex = 16
        '
        'cbxTipoPromocion
        '
        Me.cbxTipoPromocion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxTipoPromocion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipoPromocion.DropDownWidth = 220
        Me.cbxTipoPromocion.FormattingEnabled = True
        Me.cbxTipoPromocion.Location = New System.Drawing.Point(92, 39)
        Me.cbxTipoPromocion.Name = "cbxTipoPromocion"
        Me.cbxTipoPromocion.Size = New System.Drawing.Size(257, 21)
        Me.cbxTipoPromocion.TabIndex = 6
        '
        'cbxCatCliente
        '
        Me.cbxCatCliente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxCatCliente.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCatCliente.DropDownWidth = 250
        Me.cbxCatCliente.Enabled = False
        Me.cbxCatCliente.FormattingEnabled = True
        Me.cbxCatCliente.Location = New System.Drawing.Point(448, 69)
        Me.cbxCatCliente.Name = "cbxCatCliente"
        Me.cbxCatCliente.Size = New System.Drawing.Size(104, 21)
        Me.cbxCatCliente.TabIndex = 22
        '
        'lblCuentaRecargo
        '
        Me.lblCuentaRecargo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCuentaRecargo.AutoEllipsis = True
        Me.lblCuentaRecargo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCuentaRecargo.ForeColor = System.Drawing.Color.White
        Me.lblCuentaRecargo.Location = New System.Drawing.Point(649, 42)
        Me.lblCuentaRecargo.Name = "lblCuentaRecargo"
        Me.lblCuentaRecargo.Size = New System.Drawing.Size(86, 13)
        Me.lblCuentaRecargo.TabIndex = 11
        Me.lblCuentaRecargo.Text = "(Seleccione..)"
        '
        'chkCatCliente
        '
        Me.chkCatCliente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCatCliente.AutoSize = True
        Me.chkCatCliente.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCatCliente.Location = New System.Drawing.Point(355, 73)
        Me.chkCatCliente.Name = "chkCatCliente"
        Me.chkCatCliente.Size = New System.Drawing.Size(95, 17)
        Me.chkCatCliente.TabIndex = 21
        Me.chkCatCliente.Text = "Cat Cliente:"
        Me.chkCatCliente.UseVisualStyleBackColor = True
        '
        'lblCuenta
        '
        Me.lblCuenta.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCuenta.AutoEllipsis = True
        Me.lblCuenta.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCuenta.ForeColor = System.Drawing.Color.White
        Me.lblCuenta.Location = New System.Drawing.Point(445, 42)
        Me.lblCuenta.Name = "lblCuenta"
        Me.lblCuenta.Size = New System.Drawing.Size(86, 13)
        Me.lblCuenta.TabIndex = 8
        Me.lblCuenta.Text = "(Seleccione..)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(48, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Tipo:"
        '
        'lblEmpresa
        '
        Me.lblEmpresa.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEmpresa.AutoSize = True
        Me.lblEmpresa.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmpresa.ForeColor = System.Drawing.Color.White
        Me.lblEmpresa.Location = New System.Drawing.Point(569, 75)
        Me.lblEmpresa.Name = "lblEmpresa"
        Me.lblEmpresa.Size = New System.Drawing.Size(62, 13)
        Me.lblEmpresa.TabIndex = 15
        Me.lblEmpresa.Text = "Empresa:"
        '
        'txtDescripcion
        '
        Me.txtDescripcion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescripcion.Location = New System.Drawing.Point(92, 15)
        Me.txtDescripcion.Multiline = True
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(354, 18)
        Me.txtDescripcion.TabIndex = 1
        '
        'btnBorrarMarketing
        '
        Me.btnBorrarMarketing.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBorrarMarketing.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBorrarMarketing.ForeColor = System.Drawing.Color.Black
        Me.btnBorrarMarketing.Image = CType(resources.GetObject("btnBorrarMarketing.Image"), System.Drawing.Image)
        Me.btnBorrarMarketing.Location = New System.Drawing.Point(325, 69)
        Me.btnBorrarMarketing.Name = "btnBorrarMarketing"
        Me.btnBorrarMarketing.Size = New System.Drawing.Size(24, 24)
        Me.btnBorrarMarketing.TabIndex = 20
        Me.btnBorrarMarketing.UseVisualStyleBackColor = True
        '
        'btnBuscarMarketing
        '
        Me.btnBuscarMarketing.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarMarketing.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarMarketing.Image = CType(resources.GetObject("btnBuscarMarketing.Image"), System.Drawing.Image)
        Me.btnBuscarMarketing.Location = New System.Drawing.Point(92, 69)
        Me.btnBuscarMarketing.Name = "btnBuscarMarketing"
        Me.btnBuscarMarketing.Size = New System.Drawing.Size(24, 24)
        Me.btnBuscarMarketing.TabIndex = 18
        Me.btnBuscarMarketing.UseVisualStyleBackColor = True
        '
        'lblMarketing
        '
        Me.lblMarketing.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMarketing.AutoEllipsis = True
        Me.lblMarketing.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMarketing.ForeColor = System.Drawing.Color.White
        Me.lblMarketing.Location = New System.Drawing.Point(122, 75)
        Me.lblMarketing.Name = "lblMarketing"
        Me.lblMarketing.Size = New System.Drawing.Size(198, 13)
        Me.lblMarketing.TabIndex = 19
        Me.lblMarketing.Text = "(Seleccione...)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(23, 74)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(68, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Marketing:"
        '
        'dtpFechaFin
        '
        Me.dtpFechaFin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpFechaFin.CalendarFont = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaFin.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaFin.Enabled = False
        Me.dtpFechaFin.Font = New System.Drawing.Font("Verdana", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaFin.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaFin.Location = New System.Drawing.Point(661, 15)
        Me.dtpFechaFin.Name = "dtpFechaFin"
        Me.dtpFechaFin.Size = New System.Drawing.Size(103, 18)
        Me.dtpFechaFin.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(8, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Descripción:"
        '
        'dtpFechaInicio
        '
        Me.dtpFechaInicio.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpFechaInicio.CalendarFont = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaInicio.CustomFormat = "dd/MM/yyyy"
        Me.dtpFechaInicio.Font = New System.Drawing.Font("Verdana", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaInicio.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaInicio.Location = New System.Drawing.Point(498, 16)
        Me.dtpFechaInicio.Name = "dtpFechaInicio"
        Me.dtpFechaInicio.Size = New System.Drawing.Size(103, 18)
        Me.dtpFechaInicio.TabIndex = 2
        '
        'lblInicio
        '
        Me.lblInicio.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInicio.AutoSize = True
        Me.lblInicio.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInicio.ForeColor = System.Drawing.Color.White
        Me.lblInicio.Location = New System.Drawing.Point(452, 17)
        Me.lblInicio.Name = "lblInicio"
        Me.lblInicio.Size = New System.Drawing.Size(43, 13)
        Me.lblInicio.TabIndex = 1
        Me.lblInicio.Text = "Inicio:"
        '
        'gbxPromocionLinea
        '
        Me.gbxPromocionLinea.Controls.Add(Me.dgvPromocionLinea)
        Me.gbxPromocionLinea.Location = New System.Drawing.Point(3, 3)
        Me.gbxPromocionLinea.Name = "gbxPromocionLinea"
        Me.gbxPromocionLinea.Size = New System.Drawing.Size(778, 395)
        Me.gbxPromocionLinea.TabIndex = 0
        Me.gbxPromocionLinea.TabStop = False
        Me.gbxPromocionLinea.Text = "Productos"
        '
        'dgvPromocionLinea
        '
        Me.dgvPromocionLinea.AllowUserToAddRows = False
        Me.dgvPromocionLinea.AllowUserToDeleteRows = False
        Me.dgvPromocionLinea.AllowUserToResizeRows = False
        DataGridViewCellStyle7.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.dgvPromocionLinea.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle7
        Me.dgvPromocionLinea.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPromocionLinea.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvPromocionLinea.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.dgvPromocionLinea.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPromocionLinea.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colIcono, Me.colLinOrden, Me.descripcion, Me.colPLAplicable, Me.tipo, Me.descuento, Me.colTope, Me.colPLTopeAu, Me.colPara, Me.colQuitarSeniaNC, Me.colPromLinEditarCombinables, Me.colLinCombinaciones})
        Me.dgvPromocionLinea.ContextMenuStrip = Me.cmsPromocionLinea
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPromocionLinea.DefaultCellStyle = DataGridViewCellStyle8
        Me.dgvPromocionLinea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPromocionLinea.Location = New System.Drawing.Point(3, 16)
        Me.dgvPromocionLinea.MultiSelect = False
        Me.dgvPromocionLinea.Name = "dgvPromocionLinea"
        Me.dgvPromocionLinea.ReadOnly = True
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPromocionLinea.RowHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.dgvPromocionLinea.RowHeadersVisible = False
        DataGridViewCellStyle10.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.dgvPromocionLinea.RowsDefaultCellStyle = DataGridViewCellStyle10
        Me.dgvPromocionLinea.RowTemplate.Height = 24
        Me.dgvPromocionLinea.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPromocionLinea.Size = New System.Drawing.Size(772, 376)
        Me.dgvPromocionLinea.TabIndex = 2
        '
        'colIcono
        '
        Me.colIcono.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colIcono.HeaderText = ""
        Me.colIcono.Name = "colIcono"
        Me.colIcono.ReadOnly = True
        Me.colIcono.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colIcono.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colIcono.Width = 19
        '
        'colLinOrden
        '
        Me.colLinOrden.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colLinOrden.DataPropertyName = "orden"
        Me.colLinOrden.HeaderText = ""
        Me.colLinOrden.Name = "colLinOrden"
        Me.colLinOrden.ReadOnly = True
        Me.colLinOrden.ToolTipText = "Orden"
        Me.colLinOrden.Width = 19
        '
        'descripcion
        '
        Me.descripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.descripcion.DataPropertyName = "descripcion"
        Me.descripcion.HeaderText = "Descripción"
        Me.descripcion.Name = "descripcion"
        Me.descripcion.ReadOnly = True
        Me.descripcion.Width = 88
        '
        'colPLAplicable
        '
        Me.colPLAplicable.DataPropertyName = "aplicable"
        Me.colPLAplicable.HeaderText = "Aplicabe"
        Me.colPLAplicable.Name = "colPLAplicable"
        Me.colPLAplicable.ReadOnly = True
        Me.colPLAplicable.Width = 73
        '
        'tipo
        '
        Me.tipo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.tipo.DataPropertyName = "tipo"
        Me.tipo.HeaderText = "Tipo"
        Me.tipo.Name = "tipo"
        Me.tipo.ReadOnly = True
        Me.tipo.Width = 53
        '
        'descuento
        '
        Me.descuento.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.descuento.DataPropertyName = "descuento"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle11.Format = "N2"
        DataGridViewCellStyle11.NullValue = Nothing
        Me.descuento.DefaultCellStyle = DataGridViewCellStyle11
        Me.descuento.HeaderText = "Valor"
        Me.descuento.Name = "descuento"
        Me.descuento.ReadOnly = True
        Me.descuento.Width = 56
        '
        'colTope
        '
        Me.colTope.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colTope.DataPropertyName = "vTope"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle12.Format = "N2"
        DataGridViewCellStyle12.NullValue = Nothing
        Me.colTope.DefaultCellStyle = DataGridViewCellStyle12
        Me.colTope.HeaderText = "Tope"
        Me.colTope.Name = "colTope"
        Me.colTope.ReadOnly = True
        Me.colTope.Width = 57
        '
        'colPLTopeAu
        '
        Me.colPLTopeAu.DataPropertyName = "vTopeAut"
        Me.colPLTopeAu.HeaderText = "Tope Autorizado"
        Me.colPLTopeAu.Name = "colPLTopeAu"
        Me.colPLTopeAu.ReadOnly = True
        Me.colPLTopeAu.Width = 110
        '
        'colPara
        '
        Me.colPara.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colPara.DataPropertyName = "vPara"
        Me.colPara.HeaderText = "Para"
        Me.colPara.Name = "colPara"
        Me.colPara.ReadOnly = True
        Me.colPara.Width = 54
        '
        'colQuitarSeniaNC
        '
        Me.colQuitarSeniaNC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colQuitarSeniaNC.DataPropertyName = "vQuitaSeniaNCAdic"
        Me.colQuitarSeniaNC.HeaderText = "Quitar en NC"
        Me.colQuitarSeniaNC.Name = "colQuitarSeniaNC"
        Me.colQuitarSeniaNC.ReadOnly = True
        Me.colQuitarSeniaNC.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colQuitarSeniaNC.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colQuitarSeniaNC.ToolTipText = "Quitar de la promoción el importe de la Seña, al Devolver con NC"
        Me.colQuitarSeniaNC.Width = 93
        '
        'colPromLinEditarCombinables
        '
        Me.colPromLinEditarCombinables.DataPropertyName = "vEditarCombinacionesStr"
        Me.colPromLinEditarCombinables.HeaderText = ""
        Me.colPromLinEditarCombinables.Name = "colPromLinEditarCombinables"
        Me.colPromLinEditarCombinables.ReadOnly = True
        Me.colPromLinEditarCombinables.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colPromLinEditarCombinables.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.colPromLinEditarCombinables.Text = "Combinaciones"
        Me.colPromLinEditarCombinables.ToolTipText = "Combinaciones"
        Me.colPromLinEditarCombinables.Width = 19
        '
        'colLinCombinaciones
        '
        Me.colLinCombinaciones.DataPropertyName = "vCombinaciones"
        Me.colLinCombinaciones.HeaderText = "Combinaciones"
        Me.colLinCombinaciones.Name = "colLinCombinaciones"
        Me.colLinCombinaciones.ReadOnly = True
        Me.colLinCombinaciones.Width = 104
        '
        'cmsPromocionLinea
        '
        Me.cmsPromocionLinea.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevaPromocionLinea, Me.btnModificarPromocionLinea, Me.btnEliminarPromocionLinea})
        Me.cmsPromocionLinea.Name = "cmsPromocionLinea"
        Me.cmsPromocionLinea.Size = New System.Drawing.Size(126, 70)
        '
        'btnNuevaPromocionLinea
        '
        Me.btnNuevaPromocionLinea.Image = CType(resources.GetObject("btnNuevaPromocionLinea.Image"), System.Drawing.Image)
        Me.btnNuevaPromocionLinea.Name = "btnNuevaPromocionLinea"
        Me.btnNuevaPromocionLinea.Size = New System.Drawing.Size(125, 22)
        Me.btnNuevaPromocionLinea.Text = "Nueva"
        '
        'btnModificarPromocionLinea
        '
        Me.btnModificarPromocionLinea.Image = CType(resources.GetObject("btnModificarPromocionLinea.Image"), System.Drawing.Image)
        Me.btnModificarPromocionLinea.Name = "btnModificarPromocionLinea"
        Me.btnModificarPromocionLinea.Size = New System.Drawing.Size(125, 22)
        Me.btnModificarPromocionLinea.Text = "Modificar"
        '
        'btnEliminarPromocionLinea
        '
        Me.btnEliminarPromocionLinea.Image = CType(resources.GetObject("btnEliminarPromocionLinea.Image"), System.Drawing.Image)
        Me.btnEliminarPromocionLinea.Name = "btnEliminarPromocionLinea"
        Me.btnEliminarPromocionLinea.Size = New System.Drawing.Size(125, 22)
        Me.btnEliminarPromocionLinea.Text = "Eliminar"
        '
        'FrmPromocionNueva
        '
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.spcTodo)
        Me.Name = "FrmPromocionNueva"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Administrar Promocion"
        Me.spcTodo.Panel1.ResumeLayout(False)
        Me.spcTodo.Panel2.ResumeLayout(False)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.ResumeLayout(False)
        Me.gbxPromocion.ResumeLayout(False)
        Me.gbxPromocion.PerformLayout()
        Me.gbxPromocionLinea.ResumeLayout(False)
        CType(Me.dgvPromocionLinea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPromocionLinea.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents spcTodo As SplitContainer
    Friend WithEvents gbxPromocion As GroupBox
    Friend WithEvents chkRecargo As CheckBox
    Friend WithEvents chkDescuento As CheckBox
    Friend WithEvents btnBuscarCuentaRecargo As Button
    Friend WithEvents btnBuscarCuenta As Button
    Friend WithEvents chkFin As CheckBox
    Friend WithEvents cbxEmpresa As ComboBox
    Friend WithEvents cbxTipoPromocion As ComboBox
    Friend WithEvents lblCuentaRecargo As Label
    Friend WithEvents lblCuenta As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents lblEmpresa As Label
    Friend WithEvents txtDescripcion As TextBox
    Friend WithEvents dtpFechaFin As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents dtpFechaInicio As DateTimePicker
    Friend WithEvents lblInicio As Label
    Friend WithEvents gbxPromocionLinea As GroupBox
    Friend WithEvents btnEliminar As Button
    Friend WithEvents btnGuardar As Button
    Friend WithEvents dgvPromocionLinea As DataGridView
    Friend WithEvents colIcono As DataGridViewImageColumn
    Friend WithEvents colLinOrden As DataGridViewTextBoxColumn
    Friend WithEvents descripcion As DataGridViewTextBoxColumn
    Friend WithEvents colPLAplicable As DataGridViewTextBoxColumn
    Friend WithEvents tipo As DataGridViewTextBoxColumn
    Friend WithEvents descuento As DataGridViewTextBoxColumn
    Friend WithEvents colTope As DataGridViewTextBoxColumn
    Friend WithEvents colPLTopeAu As DataGridViewTextBoxColumn
    Friend WithEvents colPara As DataGridViewTextBoxColumn
    Friend WithEvents colQuitarSeniaNC As DataGridViewCheckBoxColumn
    Friend WithEvents colPromLinEditarCombinables As DataGridViewLinkColumn
    Friend WithEvents colLinCombinaciones As DataGridViewTextBoxColumn
    Friend WithEvents cmsPromocionLinea As ContextMenuStrip
    Friend WithEvents btnNuevaPromocionLinea As ToolStripMenuItem
    Friend WithEvents btnModificarPromocionLinea As ToolStripMenuItem
    Friend WithEvents btnEliminarPromocionLinea As ToolStripMenuItem
    Friend WithEvents cbxCatCliente As ComboBox
    Friend WithEvents chkCatCliente As CheckBox
    Friend WithEvents btnBorrarMarketing As Button
    Friend WithEvents btnBuscarMarketing As Button
    Friend WithEvents lblMarketing As Label
    Friend WithEvents Label7 As Label
End Class
