<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmComisionesRubros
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
        Me.spcTodo = New System.Windows.Forms.SplitContainer()
        Me.spcIzq = New System.Windows.Forms.SplitContainer()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblRubCant = New System.Windows.Forms.Label()
        Me.tvRubros = New System.Windows.Forms.TreeView()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbxFilRubAsig = New System.Windows.Forms.ComboBox()
        Me.btnAgregarRubro = New System.Windows.Forms.Button()
        Me.lblServCant = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbxFilServAsig = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.btnAgregarServicio = New System.Windows.Forms.Button()
        Me.dgvServicios = New System.Windows.Forms.DataGridView()
        Me.colServDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spcDerecha = New System.Windows.Forms.SplitContainer()
        Me.cbxSucursal = New System.Windows.Forms.ComboBox()
        Me.cbxFilUsuAsig = New System.Windows.Forms.ComboBox()
        Me.txtFiltrarUsuario = New System.Windows.Forms.TextBox()
        Me.cbxRol = New System.Windows.Forms.ComboBox()
        Me.lblUsuCant = New System.Windows.Forms.Label()
        Me.lklUsuTodos = New System.Windows.Forms.LinkLabel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnAgregarUsuario = New System.Windows.Forms.Button()
        Me.lklUsuNinguno = New System.Windows.Forms.LinkLabel()
        Me.lblTitUsuarios = New System.Windows.Forms.Label()
        Me.dgvUsuarios = New System.Windows.Forms.DataGridView()
        Me.colUsuNombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsuRol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblAgregarUsuarios = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblCopiados = New System.Windows.Forms.Label()
        Me.tbcComisiones = New System.Windows.Forms.TabControl()
        Me.tbpComisiones = New System.Windows.Forms.TabPage()
        Me.spcComisiones = New System.Windows.Forms.SplitContainer()
        Me.btnComNueva = New System.Windows.Forms.Button()
        Me.cbxFilComAsig = New System.Windows.Forms.ComboBox()
        Me.dgvComisiones = New System.Windows.Forms.DataGridView()
        Me.colComNombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComValor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtFiltrarPermiso = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.spcComisionDetalle = New System.Windows.Forms.SplitContainer()
        Me.lblComRubCant = New System.Windows.Forms.Label()
        Me.dgvComRubros = New System.Windows.Forms.DataGridView()
        Me.colComRubRubro = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spcComisionDcha = New System.Windows.Forms.SplitContainer()
        Me.lblComUsuCant = New System.Windows.Forms.Label()
        Me.dgvComUsuarios = New System.Windows.Forms.DataGridView()
        Me.colComUsuUsuario = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblComSucCant = New System.Windows.Forms.Label()
        Me.dgvComSucursales = New System.Windows.Forms.DataGridView()
        Me.colSucNombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblComDetalle = New System.Windows.Forms.Label()
        Me.lblCantPermDep = New System.Windows.Forms.Label()
        Me.tbpUsuarios = New System.Windows.Forms.TabPage()
        Me.lblCantPermUsu = New System.Windows.Forms.Label()
        Me.lklPermUsuNinguno = New System.Windows.Forms.LinkLabel()
        Me.lklPermUsuTodos = New System.Windows.Forms.LinkLabel()
        Me.dgvComisionesUsuario = New System.Windows.Forms.DataGridView()
        Me.colComUsuRubro = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComUsuComisiones = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblUsuariosPorDep = New System.Windows.Forms.Label()
        Me.tbpRubros = New System.Windows.Forms.TabPage()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.dgvComisionesRubro = New System.Windows.Forms.DataGridView()
        Me.colComRubComisiones = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComRubUsuarios = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblTitPermisos = New System.Windows.Forms.Label()
        Me.cmsRubros = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsUsuarios = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsComRubros = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsServicios = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsComUsuarios = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsComSucursales = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsComisiones = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ttp = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcTodo.Panel1.SuspendLayout()
        Me.spcTodo.Panel2.SuspendLayout()
        Me.spcTodo.SuspendLayout()
        CType(Me.spcIzq, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcIzq.Panel1.SuspendLayout()
        Me.spcIzq.Panel2.SuspendLayout()
        Me.spcIzq.SuspendLayout()
        CType(Me.dgvServicios, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcDerecha, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcDerecha.Panel1.SuspendLayout()
        Me.spcDerecha.Panel2.SuspendLayout()
        Me.spcDerecha.SuspendLayout()
        CType(Me.dgvUsuarios, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbcComisiones.SuspendLayout()
        Me.tbpComisiones.SuspendLayout()
        CType(Me.spcComisiones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcComisiones.Panel1.SuspendLayout()
        Me.spcComisiones.Panel2.SuspendLayout()
        Me.spcComisiones.SuspendLayout()
        CType(Me.dgvComisiones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcComisionDetalle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcComisionDetalle.Panel1.SuspendLayout()
        Me.spcComisionDetalle.Panel2.SuspendLayout()
        Me.spcComisionDetalle.SuspendLayout()
        CType(Me.dgvComRubros, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcComisionDcha, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcComisionDcha.Panel1.SuspendLayout()
        Me.spcComisionDcha.Panel2.SuspendLayout()
        Me.spcComisionDcha.SuspendLayout()
        CType(Me.dgvComUsuarios, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvComSucursales, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpUsuarios.SuspendLayout()
        CType(Me.dgvComisionesUsuario, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbpRubros.SuspendLayout()
        CType(Me.dgvComisionesRubro, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'spcTodo
        '
        Me.spcTodo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcTodo.Location = New System.Drawing.Point(0, 0)
        Me.spcTodo.Name = "spcTodo"
        '
        'spcTodo.Panel1
        '
        Me.spcTodo.Panel1.Controls.Add(Me.spcIzq)
        '
        'spcTodo.Panel2
        '
        Me.spcTodo.Panel2.Controls.Add(Me.spcDerecha)
        Me.spcTodo.Size = New System.Drawing.Size(734, 531)
        Me.spcTodo.SplitterDistance = 282
        Me.spcTodo.SplitterWidth = 8
        Me.spcTodo.TabIndex = 0
        '
        'spcIzq
        '
        Me.spcIzq.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcIzq.Location = New System.Drawing.Point(0, 0)
        Me.spcIzq.Name = "spcIzq"
        Me.spcIzq.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcIzq.Panel1
        '
        Me.spcIzq.Panel1.Controls.Add(Me.Label14)
        Me.spcIzq.Panel1.Controls.Add(Me.lblRubCant)
        Me.spcIzq.Panel1.Controls.Add(Me.tvRubros)
        Me.spcIzq.Panel1.Controls.Add(Me.Label5)
        Me.spcIzq.Panel1.Controls.Add(Me.cbxFilRubAsig)
        Me.spcIzq.Panel1.Controls.Add(Me.btnAgregarRubro)
        '
        'spcIzq.Panel2
        '
        Me.spcIzq.Panel2.Controls.Add(Me.lblServCant)
        Me.spcIzq.Panel2.Controls.Add(Me.Label6)
        Me.spcIzq.Panel2.Controls.Add(Me.cbxFilServAsig)
        Me.spcIzq.Panel2.Controls.Add(Me.Label9)
        Me.spcIzq.Panel2.Controls.Add(Me.btnAgregarServicio)
        Me.spcIzq.Panel2.Controls.Add(Me.dgvServicios)
        Me.spcIzq.Size = New System.Drawing.Size(282, 531)
        Me.spcIzq.SplitterDistance = 401
        Me.spcIzq.SplitterWidth = 8
        Me.spcIzq.TabIndex = 14
        '
        'Label14
        '
        Me.Label14.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label14.AutoEllipsis = True
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(4, 373)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(60, 12)
        Me.Label14.TabIndex = 22
        Me.Label14.Text = "Cant: 0000"
        '
        'lblRubCant
        '
        Me.lblRubCant.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRubCant.AutoEllipsis = True
        Me.lblRubCant.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRubCant.Location = New System.Drawing.Point(5, 372)
        Me.lblRubCant.Name = "lblRubCant"
        Me.lblRubCant.Size = New System.Drawing.Size(215, 26)
        Me.lblRubCant.TabIndex = 21
        Me.lblRubCant.Text = "Asignar Roles"
        Me.lblRubCant.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tvRubros
        '
        Me.tvRubros.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvRubros.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.tvRubros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvRubros.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvRubros.ForeColor = System.Drawing.Color.White
        Me.tvRubros.LineColor = System.Drawing.Color.White
        Me.tvRubros.Location = New System.Drawing.Point(6, 28)
        Me.tvRubros.Name = "tvRubros"
        Me.tvRubros.ShowNodeToolTips = True
        Me.tvRubros.Size = New System.Drawing.Size(273, 341)
        Me.tvRubros.TabIndex = 15
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(3, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(47, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Rubros"
        '
        'cbxFilRubAsig
        '
        Me.cbxFilRubAsig.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxFilRubAsig.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFilRubAsig.FormattingEnabled = True
        Me.cbxFilRubAsig.Location = New System.Drawing.Point(134, 5)
        Me.cbxFilRubAsig.Name = "cbxFilRubAsig"
        Me.cbxFilRubAsig.Size = New System.Drawing.Size(145, 21)
        Me.cbxFilRubAsig.TabIndex = 20
        '
        'btnAgregarRubro
        '
        Me.btnAgregarRubro.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarRubro.Location = New System.Drawing.Point(226, 375)
        Me.btnAgregarRubro.Name = "btnAgregarRubro"
        Me.btnAgregarRubro.Size = New System.Drawing.Size(53, 23)
        Me.btnAgregarRubro.TabIndex = 14
        Me.btnAgregarRubro.Tag = ""
        Me.btnAgregarRubro.UseVisualStyleBackColor = True
        '
        'lblServCant
        '
        Me.lblServCant.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblServCant.AutoEllipsis = True
        Me.lblServCant.AutoSize = True
        Me.lblServCant.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServCant.Location = New System.Drawing.Point(6, 77)
        Me.lblServCant.Name = "lblServCant"
        Me.lblServCant.Size = New System.Drawing.Size(60, 12)
        Me.lblServCant.TabIndex = 22
        Me.lblServCant.Text = "Cant: 0000"
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoEllipsis = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(5, 77)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(215, 26)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "Asignar Servicios"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbxFilServAsig
        '
        Me.cbxFilServAsig.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxFilServAsig.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFilServAsig.FormattingEnabled = True
        Me.cbxFilServAsig.Location = New System.Drawing.Point(134, 4)
        Me.cbxFilServAsig.Name = "cbxFilServAsig"
        Me.cbxFilServAsig.Size = New System.Drawing.Size(145, 21)
        Me.cbxFilServAsig.TabIndex = 21
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(3, 12)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(59, 13)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Servicios"
        '
        'btnAgregarServicio
        '
        Me.btnAgregarServicio.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarServicio.Location = New System.Drawing.Point(226, 80)
        Me.btnAgregarServicio.Name = "btnAgregarServicio"
        Me.btnAgregarServicio.Size = New System.Drawing.Size(53, 23)
        Me.btnAgregarServicio.TabIndex = 10
        Me.btnAgregarServicio.Tag = ""
        Me.btnAgregarServicio.UseVisualStyleBackColor = True
        '
        'dgvServicios
        '
        Me.dgvServicios.AllowUserToAddRows = False
        Me.dgvServicios.AllowUserToDeleteRows = False
        Me.dgvServicios.AllowUserToOrderColumns = True
        Me.dgvServicios.AllowUserToResizeRows = False
        Me.dgvServicios.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvServicios.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvServicios.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvServicios.ColumnHeadersVisible = False
        Me.dgvServicios.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colServDescripcion})
        Me.dgvServicios.Location = New System.Drawing.Point(6, 31)
        Me.dgvServicios.Name = "dgvServicios"
        Me.dgvServicios.ReadOnly = True
        Me.dgvServicios.RowHeadersVisible = False
        Me.dgvServicios.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvServicios.Size = New System.Drawing.Size(273, 43)
        Me.dgvServicios.TabIndex = 4
        '
        'colServDescripcion
        '
        Me.colServDescripcion.DataPropertyName = "descripcion"
        Me.colServDescripcion.HeaderText = "Servicios"
        Me.colServDescripcion.Name = "colServDescripcion"
        Me.colServDescripcion.ReadOnly = True
        Me.colServDescripcion.Width = 5
        '
        'spcDerecha
        '
        Me.spcDerecha.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcDerecha.Location = New System.Drawing.Point(0, 0)
        Me.spcDerecha.Name = "spcDerecha"
        Me.spcDerecha.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcDerecha.Panel1
        '
        Me.spcDerecha.Panel1.Controls.Add(Me.cbxSucursal)
        Me.spcDerecha.Panel1.Controls.Add(Me.cbxFilUsuAsig)
        Me.spcDerecha.Panel1.Controls.Add(Me.txtFiltrarUsuario)
        Me.spcDerecha.Panel1.Controls.Add(Me.cbxRol)
        Me.spcDerecha.Panel1.Controls.Add(Me.lblUsuCant)
        Me.spcDerecha.Panel1.Controls.Add(Me.lklUsuTodos)
        Me.spcDerecha.Panel1.Controls.Add(Me.Label8)
        Me.spcDerecha.Panel1.Controls.Add(Me.btnAgregarUsuario)
        Me.spcDerecha.Panel1.Controls.Add(Me.lklUsuNinguno)
        Me.spcDerecha.Panel1.Controls.Add(Me.lblTitUsuarios)
        Me.spcDerecha.Panel1.Controls.Add(Me.dgvUsuarios)
        Me.spcDerecha.Panel1.Controls.Add(Me.lblAgregarUsuarios)
        Me.spcDerecha.Panel1.Controls.Add(Me.Label1)
        '
        'spcDerecha.Panel2
        '
        Me.spcDerecha.Panel2.Controls.Add(Me.lblCopiados)
        Me.spcDerecha.Panel2.Controls.Add(Me.tbcComisiones)
        Me.spcDerecha.Panel2.Controls.Add(Me.lblTitPermisos)
        Me.spcDerecha.Size = New System.Drawing.Size(444, 531)
        Me.spcDerecha.SplitterDistance = 158
        Me.spcDerecha.SplitterWidth = 8
        Me.spcDerecha.TabIndex = 0
        '
        'cbxSucursal
        '
        Me.cbxSucursal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxSucursal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSucursal.FormattingEnabled = True
        Me.cbxSucursal.Location = New System.Drawing.Point(141, 5)
        Me.cbxSucursal.Name = "cbxSucursal"
        Me.cbxSucursal.Size = New System.Drawing.Size(149, 21)
        Me.cbxSucursal.TabIndex = 22
        '
        'cbxFilUsuAsig
        '
        Me.cbxFilUsuAsig.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxFilUsuAsig.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFilUsuAsig.FormattingEnabled = True
        Me.cbxFilUsuAsig.Location = New System.Drawing.Point(296, 5)
        Me.cbxFilUsuAsig.Name = "cbxFilUsuAsig"
        Me.cbxFilUsuAsig.Size = New System.Drawing.Size(145, 21)
        Me.cbxFilUsuAsig.TabIndex = 20
        '
        'txtFiltrarUsuario
        '
        Me.txtFiltrarUsuario.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFiltrarUsuario.Location = New System.Drawing.Point(214, 32)
        Me.txtFiltrarUsuario.Name = "txtFiltrarUsuario"
        Me.txtFiltrarUsuario.Size = New System.Drawing.Size(226, 20)
        Me.txtFiltrarUsuario.TabIndex = 17
        '
        'cbxRol
        '
        Me.cbxRol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxRol.FormattingEnabled = True
        Me.cbxRol.Location = New System.Drawing.Point(35, 32)
        Me.cbxRol.Name = "cbxRol"
        Me.cbxRol.Size = New System.Drawing.Size(133, 21)
        Me.cbxRol.TabIndex = 11
        '
        'lblUsuCant
        '
        Me.lblUsuCant.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblUsuCant.AutoEllipsis = True
        Me.lblUsuCant.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUsuCant.Location = New System.Drawing.Point(7, 132)
        Me.lblUsuCant.Name = "lblUsuCant"
        Me.lblUsuCant.Size = New System.Drawing.Size(63, 26)
        Me.lblUsuCant.TabIndex = 21
        Me.lblUsuCant.Text = "Cant: 0000"
        '
        'lklUsuTodos
        '
        Me.lklUsuTodos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lklUsuTodos.AutoSize = True
        Me.lklUsuTodos.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lklUsuTodos.Location = New System.Drawing.Point(362, 51)
        Me.lklUsuTodos.Name = "lklUsuTodos"
        Me.lklUsuTodos.Size = New System.Drawing.Size(30, 12)
        Me.lklUsuTodos.TabIndex = 18
        Me.lklUsuTodos.TabStop = True
        Me.lklUsuTodos.Text = "Todos"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(174, 35)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(35, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Filtrar:"
        '
        'btnAgregarUsuario
        '
        Me.btnAgregarUsuario.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarUsuario.Location = New System.Drawing.Point(387, 132)
        Me.btnAgregarUsuario.Name = "btnAgregarUsuario"
        Me.btnAgregarUsuario.Size = New System.Drawing.Size(53, 23)
        Me.btnAgregarUsuario.TabIndex = 10
        Me.btnAgregarUsuario.Tag = ""
        Me.btnAgregarUsuario.UseVisualStyleBackColor = True
        '
        'lklUsuNinguno
        '
        Me.lklUsuNinguno.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lklUsuNinguno.AutoSize = True
        Me.lklUsuNinguno.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lklUsuNinguno.Location = New System.Drawing.Point(401, 51)
        Me.lklUsuNinguno.Name = "lklUsuNinguno"
        Me.lklUsuNinguno.Size = New System.Drawing.Size(39, 12)
        Me.lklUsuNinguno.TabIndex = 16
        Me.lklUsuNinguno.TabStop = True
        Me.lklUsuNinguno.Text = "Ninguno"
        '
        'lblTitUsuarios
        '
        Me.lblTitUsuarios.AutoSize = True
        Me.lblTitUsuarios.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitUsuarios.Location = New System.Drawing.Point(2, 5)
        Me.lblTitUsuarios.Name = "lblTitUsuarios"
        Me.lblTitUsuarios.Size = New System.Drawing.Size(60, 13)
        Me.lblTitUsuarios.TabIndex = 13
        Me.lblTitUsuarios.Text = "Usuarios:"
        '
        'dgvUsuarios
        '
        Me.dgvUsuarios.AllowUserToAddRows = False
        Me.dgvUsuarios.AllowUserToDeleteRows = False
        Me.dgvUsuarios.AllowUserToOrderColumns = True
        Me.dgvUsuarios.AllowUserToResizeRows = False
        Me.dgvUsuarios.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvUsuarios.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvUsuarios.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvUsuarios.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colUsuNombre, Me.colUsuRol})
        Me.dgvUsuarios.Location = New System.Drawing.Point(6, 66)
        Me.dgvUsuarios.Name = "dgvUsuarios"
        Me.dgvUsuarios.ReadOnly = True
        Me.dgvUsuarios.RowHeadersVisible = False
        Me.dgvUsuarios.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvUsuarios.Size = New System.Drawing.Size(434, 60)
        Me.dgvUsuarios.TabIndex = 19
        '
        'colUsuNombre
        '
        Me.colUsuNombre.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colUsuNombre.DataPropertyName = "usuario"
        Me.colUsuNombre.HeaderText = "Usuario"
        Me.colUsuNombre.Name = "colUsuNombre"
        Me.colUsuNombre.ReadOnly = True
        Me.colUsuNombre.Width = 68
        '
        'colUsuRol
        '
        Me.colUsuRol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colUsuRol.DataPropertyName = "vRoles"
        Me.colUsuRol.HeaderText = "Rol"
        Me.colUsuRol.Name = "colUsuRol"
        Me.colUsuRol.ReadOnly = True
        Me.colUsuRol.Width = 48
        '
        'lblAgregarUsuarios
        '
        Me.lblAgregarUsuarios.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAgregarUsuarios.AutoEllipsis = True
        Me.lblAgregarUsuarios.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAgregarUsuarios.Location = New System.Drawing.Point(96, 132)
        Me.lblAgregarUsuarios.Name = "lblAgregarUsuarios"
        Me.lblAgregarUsuarios.Size = New System.Drawing.Size(285, 26)
        Me.lblAgregarUsuarios.TabIndex = 12
        Me.lblAgregarUsuarios.Text = "Asignar Usuarios"
        Me.lblAgregarUsuarios.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(26, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Rol:"
        '
        'lblCopiados
        '
        Me.lblCopiados.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCopiados.AutoEllipsis = True
        Me.lblCopiados.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopiados.Location = New System.Drawing.Point(3, 0)
        Me.lblCopiados.Name = "lblCopiados"
        Me.lblCopiados.Size = New System.Drawing.Size(429, 13)
        Me.lblCopiados.TabIndex = 13
        Me.lblCopiados.Text = "Se copiaron los permisos del usuario Demo."
        '
        'tbcComisiones
        '
        Me.tbcComisiones.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbcComisiones.Controls.Add(Me.tbpComisiones)
        Me.tbcComisiones.Controls.Add(Me.tbpUsuarios)
        Me.tbcComisiones.Controls.Add(Me.tbpRubros)
        Me.tbcComisiones.Location = New System.Drawing.Point(2, 32)
        Me.tbcComisiones.Name = "tbcComisiones"
        Me.tbcComisiones.SelectedIndex = 0
        Me.tbcComisiones.Size = New System.Drawing.Size(438, 314)
        Me.tbcComisiones.TabIndex = 12
        '
        'tbpComisiones
        '
        Me.tbpComisiones.Controls.Add(Me.spcComisiones)
        Me.tbpComisiones.Controls.Add(Me.lblCantPermDep)
        Me.tbpComisiones.Location = New System.Drawing.Point(4, 22)
        Me.tbpComisiones.Name = "tbpComisiones"
        Me.tbpComisiones.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpComisiones.Size = New System.Drawing.Size(430, 288)
        Me.tbpComisiones.TabIndex = 0
        Me.tbpComisiones.Text = "Comisiones"
        Me.tbpComisiones.UseVisualStyleBackColor = True
        '
        'spcComisiones
        '
        Me.spcComisiones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcComisiones.Location = New System.Drawing.Point(3, 3)
        Me.spcComisiones.Name = "spcComisiones"
        Me.spcComisiones.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcComisiones.Panel1
        '
        Me.spcComisiones.Panel1.Controls.Add(Me.btnComNueva)
        Me.spcComisiones.Panel1.Controls.Add(Me.cbxFilComAsig)
        Me.spcComisiones.Panel1.Controls.Add(Me.dgvComisiones)
        Me.spcComisiones.Panel1.Controls.Add(Me.txtFiltrarPermiso)
        Me.spcComisiones.Panel1.Controls.Add(Me.Label7)
        '
        'spcComisiones.Panel2
        '
        Me.spcComisiones.Panel2.Controls.Add(Me.spcComisionDetalle)
        Me.spcComisiones.Panel2.Controls.Add(Me.lblComDetalle)
        Me.spcComisiones.Size = New System.Drawing.Size(424, 282)
        Me.spcComisiones.SplitterDistance = 125
        Me.spcComisiones.SplitterWidth = 8
        Me.spcComisiones.TabIndex = 9
        '
        'btnComNueva
        '
        Me.btnComNueva.Location = New System.Drawing.Point(3, 3)
        Me.btnComNueva.Name = "btnComNueva"
        Me.btnComNueva.Size = New System.Drawing.Size(24, 23)
        Me.btnComNueva.TabIndex = 26
        Me.btnComNueva.Tag = ""
        Me.ttp.SetToolTip(Me.btnComNueva, "Nueva Comisión")
        Me.btnComNueva.UseVisualStyleBackColor = True
        '
        'cbxFilComAsig
        '
        Me.cbxFilComAsig.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxFilComAsig.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFilComAsig.FormattingEnabled = True
        Me.cbxFilComAsig.Location = New System.Drawing.Point(286, 5)
        Me.cbxFilComAsig.Name = "cbxFilComAsig"
        Me.cbxFilComAsig.Size = New System.Drawing.Size(135, 21)
        Me.cbxFilComAsig.TabIndex = 21
        '
        'dgvComisiones
        '
        Me.dgvComisiones.AllowUserToAddRows = False
        Me.dgvComisiones.AllowUserToDeleteRows = False
        Me.dgvComisiones.AllowUserToOrderColumns = True
        Me.dgvComisiones.AllowUserToResizeRows = False
        Me.dgvComisiones.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvComisiones.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvComisiones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvComisiones.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colComNombre, Me.colComValor})
        Me.dgvComisiones.Location = New System.Drawing.Point(2, 32)
        Me.dgvComisiones.Name = "dgvComisiones"
        Me.dgvComisiones.ReadOnly = True
        Me.dgvComisiones.RowHeadersVisible = False
        Me.dgvComisiones.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvComisiones.Size = New System.Drawing.Size(419, 90)
        Me.dgvComisiones.TabIndex = 8
        '
        'colComNombre
        '
        Me.colComNombre.DataPropertyName = "nombre"
        Me.colComNombre.HeaderText = "Comisión"
        Me.colComNombre.Name = "colComNombre"
        Me.colComNombre.ReadOnly = True
        Me.colComNombre.Width = 74
        '
        'colComValor
        '
        Me.colComValor.DataPropertyName = "v_TipoValor"
        Me.colComValor.HeaderText = "Valor"
        Me.colComValor.Name = "colComValor"
        Me.colComValor.ReadOnly = True
        Me.colComValor.Width = 56
        '
        'txtFiltrarPermiso
        '
        Me.txtFiltrarPermiso.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFiltrarPermiso.Location = New System.Drawing.Point(84, 6)
        Me.txtFiltrarPermiso.Name = "txtFiltrarPermiso"
        Me.txtFiltrarPermiso.Size = New System.Drawing.Size(196, 20)
        Me.txtFiltrarPermiso.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(43, 9)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(35, 13)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "Filtrar:"
        '
        'spcComisionDetalle
        '
        Me.spcComisionDetalle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcComisionDetalle.Location = New System.Drawing.Point(0, 33)
        Me.spcComisionDetalle.Name = "spcComisionDetalle"
        '
        'spcComisionDetalle.Panel1
        '
        Me.spcComisionDetalle.Panel1.Controls.Add(Me.lblComRubCant)
        Me.spcComisionDetalle.Panel1.Controls.Add(Me.dgvComRubros)
        '
        'spcComisionDetalle.Panel2
        '
        Me.spcComisionDetalle.Panel2.Controls.Add(Me.spcComisionDcha)
        Me.spcComisionDetalle.Size = New System.Drawing.Size(421, 101)
        Me.spcComisionDetalle.SplitterDistance = 163
        Me.spcComisionDetalle.SplitterWidth = 8
        Me.spcComisionDetalle.TabIndex = 10
        '
        'lblComRubCant
        '
        Me.lblComRubCant.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblComRubCant.AutoEllipsis = True
        Me.lblComRubCant.AutoSize = True
        Me.lblComRubCant.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComRubCant.Location = New System.Drawing.Point(7, 85)
        Me.lblComRubCant.Name = "lblComRubCant"
        Me.lblComRubCant.Size = New System.Drawing.Size(60, 12)
        Me.lblComRubCant.TabIndex = 22
        Me.lblComRubCant.Text = "Cant: 0000"
        '
        'dgvComRubros
        '
        Me.dgvComRubros.AllowUserToAddRows = False
        Me.dgvComRubros.AllowUserToDeleteRows = False
        Me.dgvComRubros.AllowUserToOrderColumns = True
        Me.dgvComRubros.AllowUserToResizeRows = False
        Me.dgvComRubros.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvComRubros.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvComRubros.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvComRubros.ColumnHeadersVisible = False
        Me.dgvComRubros.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colComRubRubro})
        Me.dgvComRubros.Location = New System.Drawing.Point(6, 3)
        Me.dgvComRubros.Name = "dgvComRubros"
        Me.dgvComRubros.ReadOnly = True
        Me.dgvComRubros.RowHeadersVisible = False
        Me.dgvComRubros.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvComRubros.Size = New System.Drawing.Size(153, 79)
        Me.dgvComRubros.TabIndex = 8
        '
        'colComRubRubro
        '
        Me.colComRubRubro.DataPropertyName = "vRubro"
        Me.colComRubRubro.HeaderText = "Rubros"
        Me.colComRubRubro.Name = "colComRubRubro"
        Me.colComRubRubro.ReadOnly = True
        Me.colComRubRubro.Width = 5
        '
        'spcComisionDcha
        '
        Me.spcComisionDcha.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcComisionDcha.Location = New System.Drawing.Point(0, 0)
        Me.spcComisionDcha.Name = "spcComisionDcha"
        '
        'spcComisionDcha.Panel1
        '
        Me.spcComisionDcha.Panel1.Controls.Add(Me.lblComUsuCant)
        Me.spcComisionDcha.Panel1.Controls.Add(Me.dgvComUsuarios)
        '
        'spcComisionDcha.Panel2
        '
        Me.spcComisionDcha.Panel2.Controls.Add(Me.lblComSucCant)
        Me.spcComisionDcha.Panel2.Controls.Add(Me.dgvComSucursales)
        Me.spcComisionDcha.Size = New System.Drawing.Size(250, 101)
        Me.spcComisionDcha.SplitterDistance = 132
        Me.spcComisionDcha.SplitterWidth = 8
        Me.spcComisionDcha.TabIndex = 0
        '
        'lblComUsuCant
        '
        Me.lblComUsuCant.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblComUsuCant.AutoEllipsis = True
        Me.lblComUsuCant.AutoSize = True
        Me.lblComUsuCant.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComUsuCant.Location = New System.Drawing.Point(3, 85)
        Me.lblComUsuCant.Name = "lblComUsuCant"
        Me.lblComUsuCant.Size = New System.Drawing.Size(60, 12)
        Me.lblComUsuCant.TabIndex = 22
        Me.lblComUsuCant.Text = "Cant: 0000"
        '
        'dgvComUsuarios
        '
        Me.dgvComUsuarios.AllowUserToAddRows = False
        Me.dgvComUsuarios.AllowUserToDeleteRows = False
        Me.dgvComUsuarios.AllowUserToOrderColumns = True
        Me.dgvComUsuarios.AllowUserToResizeRows = False
        Me.dgvComUsuarios.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvComUsuarios.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvComUsuarios.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvComUsuarios.ColumnHeadersVisible = False
        Me.dgvComUsuarios.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colComUsuUsuario})
        Me.dgvComUsuarios.Location = New System.Drawing.Point(0, 3)
        Me.dgvComUsuarios.Name = "dgvComUsuarios"
        Me.dgvComUsuarios.ReadOnly = True
        Me.dgvComUsuarios.RowHeadersVisible = False
        Me.dgvComUsuarios.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvComUsuarios.Size = New System.Drawing.Size(129, 78)
        Me.dgvComUsuarios.TabIndex = 5
        '
        'colComUsuUsuario
        '
        Me.colComUsuUsuario.DataPropertyName = "vUsuario"
        Me.colComUsuUsuario.HeaderText = "Usuarios"
        Me.colComUsuUsuario.Name = "colComUsuUsuario"
        Me.colComUsuUsuario.ReadOnly = True
        Me.colComUsuUsuario.Width = 5
        '
        'lblComSucCant
        '
        Me.lblComSucCant.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblComSucCant.AutoEllipsis = True
        Me.lblComSucCant.AutoSize = True
        Me.lblComSucCant.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComSucCant.Location = New System.Drawing.Point(1, 85)
        Me.lblComSucCant.Name = "lblComSucCant"
        Me.lblComSucCant.Size = New System.Drawing.Size(60, 12)
        Me.lblComSucCant.TabIndex = 22
        Me.lblComSucCant.Text = "Cant: 0000"
        '
        'dgvComSucursales
        '
        Me.dgvComSucursales.AllowUserToAddRows = False
        Me.dgvComSucursales.AllowUserToDeleteRows = False
        Me.dgvComSucursales.AllowUserToOrderColumns = True
        Me.dgvComSucursales.AllowUserToResizeRows = False
        Me.dgvComSucursales.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvComSucursales.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvComSucursales.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvComSucursales.ColumnHeadersVisible = False
        Me.dgvComSucursales.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSucNombre})
        Me.dgvComSucursales.Location = New System.Drawing.Point(3, 3)
        Me.dgvComSucursales.Name = "dgvComSucursales"
        Me.dgvComSucursales.ReadOnly = True
        Me.dgvComSucursales.RowHeadersVisible = False
        Me.dgvComSucursales.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvComSucursales.Size = New System.Drawing.Size(104, 78)
        Me.dgvComSucursales.TabIndex = 7
        '
        'colSucNombre
        '
        Me.colSucNombre.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colSucNombre.DataPropertyName = "nombre"
        Me.colSucNombre.HeaderText = "Sucursales"
        Me.colSucNombre.Name = "colSucNombre"
        Me.colSucNombre.ReadOnly = True
        Me.colSucNombre.Width = 5
        '
        'lblComDetalle
        '
        Me.lblComDetalle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblComDetalle.AutoEllipsis = True
        Me.lblComDetalle.Location = New System.Drawing.Point(3, 1)
        Me.lblComDetalle.Name = "lblComDetalle"
        Me.lblComDetalle.Size = New System.Drawing.Size(214, 31)
        Me.lblComDetalle.TabIndex = 9
        Me.lblComDetalle.Text = "Depósitos de:"
        Me.lblComDetalle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCantPermDep
        '
        Me.lblCantPermDep.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCantPermDep.AutoSize = True
        Me.lblCantPermDep.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCantPermDep.Location = New System.Drawing.Point(3, 310)
        Me.lblCantPermDep.Name = "lblCantPermDep"
        Me.lblCantPermDep.Size = New System.Drawing.Size(33, 12)
        Me.lblCantPermDep.TabIndex = 2
        Me.lblCantPermDep.Text = "Cant:"
        '
        'tbpUsuarios
        '
        Me.tbpUsuarios.Controls.Add(Me.lblCantPermUsu)
        Me.tbpUsuarios.Controls.Add(Me.lklPermUsuNinguno)
        Me.tbpUsuarios.Controls.Add(Me.lklPermUsuTodos)
        Me.tbpUsuarios.Controls.Add(Me.dgvComisionesUsuario)
        Me.tbpUsuarios.Controls.Add(Me.lblUsuariosPorDep)
        Me.tbpUsuarios.Location = New System.Drawing.Point(4, 22)
        Me.tbpUsuarios.Name = "tbpUsuarios"
        Me.tbpUsuarios.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpUsuarios.Size = New System.Drawing.Size(430, 288)
        Me.tbpUsuarios.TabIndex = 1
        Me.tbpUsuarios.Text = "Comisiones del Usuario"
        Me.tbpUsuarios.UseVisualStyleBackColor = True
        '
        'lblCantPermUsu
        '
        Me.lblCantPermUsu.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCantPermUsu.AutoSize = True
        Me.lblCantPermUsu.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCantPermUsu.Location = New System.Drawing.Point(6, 287)
        Me.lblCantPermUsu.Name = "lblCantPermUsu"
        Me.lblCantPermUsu.Size = New System.Drawing.Size(33, 12)
        Me.lblCantPermUsu.TabIndex = 9
        Me.lblCantPermUsu.Text = "Cant:"
        '
        'lklPermUsuNinguno
        '
        Me.lklPermUsuNinguno.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lklPermUsuNinguno.AutoSize = True
        Me.lklPermUsuNinguno.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lklPermUsuNinguno.Location = New System.Drawing.Point(385, 20)
        Me.lklPermUsuNinguno.Name = "lklPermUsuNinguno"
        Me.lklPermUsuNinguno.Size = New System.Drawing.Size(39, 12)
        Me.lklPermUsuNinguno.TabIndex = 7
        Me.lklPermUsuNinguno.TabStop = True
        Me.lklPermUsuNinguno.Text = "Ninguno"
        '
        'lklPermUsuTodos
        '
        Me.lklPermUsuTodos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lklPermUsuTodos.AutoSize = True
        Me.lklPermUsuTodos.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lklPermUsuTodos.Location = New System.Drawing.Point(346, 20)
        Me.lklPermUsuTodos.Name = "lklPermUsuTodos"
        Me.lklPermUsuTodos.Size = New System.Drawing.Size(30, 12)
        Me.lklPermUsuTodos.TabIndex = 8
        Me.lklPermUsuTodos.TabStop = True
        Me.lklPermUsuTodos.Text = "Todos"
        '
        'dgvComisionesUsuario
        '
        Me.dgvComisionesUsuario.AllowUserToAddRows = False
        Me.dgvComisionesUsuario.AllowUserToDeleteRows = False
        Me.dgvComisionesUsuario.AllowUserToOrderColumns = True
        Me.dgvComisionesUsuario.AllowUserToResizeRows = False
        Me.dgvComisionesUsuario.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvComisionesUsuario.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvComisionesUsuario.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvComisionesUsuario.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colComUsuRubro, Me.colComUsuComisiones})
        Me.dgvComisionesUsuario.Location = New System.Drawing.Point(5, 35)
        Me.dgvComisionesUsuario.Name = "dgvComisionesUsuario"
        Me.dgvComisionesUsuario.ReadOnly = True
        Me.dgvComisionesUsuario.RowHeadersVisible = False
        Me.dgvComisionesUsuario.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvComisionesUsuario.Size = New System.Drawing.Size(422, 249)
        Me.dgvComisionesUsuario.TabIndex = 6
        '
        'colComUsuRubro
        '
        Me.colComUsuRubro.DataPropertyName = "vRubro"
        Me.colComUsuRubro.HeaderText = "Rubro"
        Me.colComUsuRubro.Name = "colComUsuRubro"
        Me.colComUsuRubro.ReadOnly = True
        Me.colComUsuRubro.Width = 61
        '
        'colComUsuComisiones
        '
        Me.colComUsuComisiones.DataPropertyName = "vComisiones"
        Me.colComUsuComisiones.HeaderText = "Comisiones"
        Me.colComUsuComisiones.Name = "colComUsuComisiones"
        Me.colComUsuComisiones.ReadOnly = True
        Me.colComUsuComisiones.Width = 85
        '
        'lblUsuariosPorDep
        '
        Me.lblUsuariosPorDep.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUsuariosPorDep.AutoEllipsis = True
        Me.lblUsuariosPorDep.Location = New System.Drawing.Point(5, 3)
        Me.lblUsuariosPorDep.Name = "lblUsuariosPorDep"
        Me.lblUsuariosPorDep.Size = New System.Drawing.Size(229, 31)
        Me.lblUsuariosPorDep.TabIndex = 3
        Me.lblUsuariosPorDep.Text = "Comisiones del Usuario:"
        Me.lblUsuariosPorDep.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbpRubros
        '
        Me.tbpRubros.Controls.Add(Me.Label2)
        Me.tbpRubros.Controls.Add(Me.LinkLabel1)
        Me.tbpRubros.Controls.Add(Me.LinkLabel2)
        Me.tbpRubros.Controls.Add(Me.dgvComisionesRubro)
        Me.tbpRubros.Controls.Add(Me.Label3)
        Me.tbpRubros.Location = New System.Drawing.Point(4, 22)
        Me.tbpRubros.Name = "tbpRubros"
        Me.tbpRubros.Size = New System.Drawing.Size(430, 288)
        Me.tbpRubros.TabIndex = 2
        Me.tbpRubros.Text = "Comisiones del Rubro"
        Me.tbpRubros.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(4, 287)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 12)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Cant:"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(387, 20)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(39, 12)
        Me.LinkLabel1.TabIndex = 12
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Ninguno"
        '
        'LinkLabel2
        '
        Me.LinkLabel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel2.Location = New System.Drawing.Point(348, 20)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(30, 12)
        Me.LinkLabel2.TabIndex = 13
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "Todos"
        '
        'dgvComisionesRubro
        '
        Me.dgvComisionesRubro.AllowUserToAddRows = False
        Me.dgvComisionesRubro.AllowUserToDeleteRows = False
        Me.dgvComisionesRubro.AllowUserToOrderColumns = True
        Me.dgvComisionesRubro.AllowUserToResizeRows = False
        Me.dgvComisionesRubro.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvComisionesRubro.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvComisionesRubro.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvComisionesRubro.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colComRubComisiones, Me.colComRubUsuarios})
        Me.dgvComisionesRubro.Location = New System.Drawing.Point(5, 35)
        Me.dgvComisionesRubro.Name = "dgvComisionesRubro"
        Me.dgvComisionesRubro.ReadOnly = True
        Me.dgvComisionesRubro.RowHeadersVisible = False
        Me.dgvComisionesRubro.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvComisionesRubro.Size = New System.Drawing.Size(421, 249)
        Me.dgvComisionesRubro.TabIndex = 11
        '
        'colComRubComisiones
        '
        Me.colComRubComisiones.DataPropertyName = "vComision"
        Me.colComRubComisiones.HeaderText = "Comisión"
        Me.colComRubComisiones.Name = "colComRubComisiones"
        Me.colComRubComisiones.ReadOnly = True
        Me.colComRubComisiones.Width = 74
        '
        'colComRubUsuarios
        '
        Me.colComRubUsuarios.DataPropertyName = "vUsuarios"
        Me.colComRubUsuarios.HeaderText = "Usuarios"
        Me.colComRubUsuarios.Name = "colComRubUsuarios"
        Me.colComRubUsuarios.ReadOnly = True
        Me.colComRubUsuarios.Width = 73
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoEllipsis = True
        Me.Label3.Location = New System.Drawing.Point(5, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(310, 31)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Comisiones del Rubro:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTitPermisos
        '
        Me.lblTitPermisos.AutoSize = True
        Me.lblTitPermisos.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitPermisos.Location = New System.Drawing.Point(2, 16)
        Me.lblTitPermisos.Name = "lblTitPermisos"
        Me.lblTitPermisos.Size = New System.Drawing.Size(74, 13)
        Me.lblTitPermisos.TabIndex = 8
        Me.lblTitPermisos.Text = "Comisiones:"
        '
        'cmsRubros
        '
        Me.cmsRubros.Name = "cmsRubros"
        Me.cmsRubros.Size = New System.Drawing.Size(61, 4)
        '
        'cmsUsuarios
        '
        Me.cmsUsuarios.Name = "ContextMenuStrip1"
        Me.cmsUsuarios.Size = New System.Drawing.Size(61, 4)
        '
        'cmsComRubros
        '
        Me.cmsComRubros.Name = "ContextMenuStrip1"
        Me.cmsComRubros.Size = New System.Drawing.Size(61, 4)
        '
        'cmsServicios
        '
        Me.cmsServicios.Name = "ContextMenuStrip1"
        Me.cmsServicios.Size = New System.Drawing.Size(61, 4)
        '
        'cmsComUsuarios
        '
        Me.cmsComUsuarios.Name = "ContextMenuStrip1"
        Me.cmsComUsuarios.Size = New System.Drawing.Size(61, 4)
        '
        'cmsComSucursales
        '
        Me.cmsComSucursales.Name = "ContextMenuStrip1"
        Me.cmsComSucursales.Size = New System.Drawing.Size(61, 4)
        '
        'cmsComisiones
        '
        Me.cmsComisiones.Name = "cmsComisiones"
        Me.cmsComisiones.Size = New System.Drawing.Size(61, 4)
        '
        'FrmComisionesRubros
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(734, 531)
        Me.Controls.Add(Me.spcTodo)
        Me.Name = "FrmComisionesRubros"
        Me.Text = "Configuración de Comisiones"
        Me.spcTodo.Panel1.ResumeLayout(False)
        Me.spcTodo.Panel2.ResumeLayout(False)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.ResumeLayout(False)
        Me.spcIzq.Panel1.ResumeLayout(False)
        Me.spcIzq.Panel1.PerformLayout()
        Me.spcIzq.Panel2.ResumeLayout(False)
        Me.spcIzq.Panel2.PerformLayout()
        CType(Me.spcIzq, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcIzq.ResumeLayout(False)
        CType(Me.dgvServicios, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDerecha.Panel1.ResumeLayout(False)
        Me.spcDerecha.Panel1.PerformLayout()
        Me.spcDerecha.Panel2.ResumeLayout(False)
        Me.spcDerecha.Panel2.PerformLayout()
        CType(Me.spcDerecha, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDerecha.ResumeLayout(False)
        CType(Me.dgvUsuarios, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbcComisiones.ResumeLayout(False)
        Me.tbpComisiones.ResumeLayout(False)
        Me.tbpComisiones.PerformLayout()
        Me.spcComisiones.Panel1.ResumeLayout(False)
        Me.spcComisiones.Panel1.PerformLayout()
        Me.spcComisiones.Panel2.ResumeLayout(False)
        CType(Me.spcComisiones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcComisiones.ResumeLayout(False)
        CType(Me.dgvComisiones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcComisionDetalle.Panel1.ResumeLayout(False)
        Me.spcComisionDetalle.Panel1.PerformLayout()
        Me.spcComisionDetalle.Panel2.ResumeLayout(False)
        CType(Me.spcComisionDetalle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcComisionDetalle.ResumeLayout(False)
        CType(Me.dgvComRubros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcComisionDcha.Panel1.ResumeLayout(False)
        Me.spcComisionDcha.Panel1.PerformLayout()
        Me.spcComisionDcha.Panel2.ResumeLayout(False)
        Me.spcComisionDcha.Panel2.PerformLayout()
        CType(Me.spcComisionDcha, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcComisionDcha.ResumeLayout(False)
        CType(Me.dgvComUsuarios, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvComSucursales, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpUsuarios.ResumeLayout(False)
        Me.tbpUsuarios.PerformLayout()
        CType(Me.dgvComisionesUsuario, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbpRubros.ResumeLayout(False)
        Me.tbpRubros.PerformLayout()
        CType(Me.dgvComisionesRubro, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents spcTodo As System.Windows.Forms.SplitContainer
    Friend WithEvents spcDerecha As System.Windows.Forms.SplitContainer
    Friend WithEvents lblUsuCant As System.Windows.Forms.Label
    Friend WithEvents cbxFilUsuAsig As System.Windows.Forms.ComboBox
    Friend WithEvents btnAgregarUsuario As System.Windows.Forms.Button
    Friend WithEvents lklUsuNinguno As System.Windows.Forms.LinkLabel
    Friend WithEvents txtFiltrarUsuario As System.Windows.Forms.TextBox
    Friend WithEvents lklUsuTodos As System.Windows.Forms.LinkLabel
    Friend WithEvents lblAgregarUsuarios As System.Windows.Forms.Label
    Friend WithEvents lblTitUsuarios As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbxRol As System.Windows.Forms.ComboBox
    Friend WithEvents dgvUsuarios As System.Windows.Forms.DataGridView
    Friend WithEvents colUsuNombre As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUsuRol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblCopiados As System.Windows.Forms.Label
    Friend WithEvents tbcComisiones As System.Windows.Forms.TabControl
    Friend WithEvents tbpComisiones As System.Windows.Forms.TabPage
    Friend WithEvents lblCantPermDep As System.Windows.Forms.Label
    Friend WithEvents tbpUsuarios As System.Windows.Forms.TabPage
    Friend WithEvents lblCantPermUsu As System.Windows.Forms.Label
    Friend WithEvents lklPermUsuNinguno As System.Windows.Forms.LinkLabel
    Friend WithEvents lklPermUsuTodos As System.Windows.Forms.LinkLabel
    Friend WithEvents dgvComisionesUsuario As System.Windows.Forms.DataGridView
    Friend WithEvents lblUsuariosPorDep As System.Windows.Forms.Label
    Friend WithEvents lblTitPermisos As System.Windows.Forms.Label
    Friend WithEvents txtFiltrarPermiso As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents colComUsuRubro As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComUsuComisiones As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tbpRubros As System.Windows.Forms.TabPage
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents dgvComisionesRubro As System.Windows.Forms.DataGridView
    Friend WithEvents colComRubComisiones As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComRubUsuarios As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents dgvServicios As System.Windows.Forms.DataGridView
    Friend WithEvents cbxSucursal As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnAgregarServicio As System.Windows.Forms.Button
    Friend WithEvents spcComisiones As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvComisiones As System.Windows.Forms.DataGridView
    Friend WithEvents spcComisionDetalle As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvComRubros As System.Windows.Forms.DataGridView
    Friend WithEvents colComRubRubro As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents spcComisionDcha As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvComUsuarios As System.Windows.Forms.DataGridView
    Friend WithEvents colComUsuUsuario As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvComSucursales As System.Windows.Forms.DataGridView
    Friend WithEvents colSucNombre As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblComDetalle As System.Windows.Forms.Label
    Friend WithEvents cmsRubros As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsUsuarios As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsComRubros As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsServicios As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsComUsuarios As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsComSucursales As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents spcIzq As System.Windows.Forms.SplitContainer
    Friend WithEvents tvRubros As System.Windows.Forms.TreeView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnAgregarRubro As System.Windows.Forms.Button
    Friend WithEvents cmsComisiones As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cbxFilComAsig As System.Windows.Forms.ComboBox
    Friend WithEvents lblRubCant As System.Windows.Forms.Label
    Friend WithEvents cbxFilRubAsig As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cbxFilServAsig As System.Windows.Forms.ComboBox
    Friend WithEvents ttp As System.Windows.Forms.ToolTip
    Friend WithEvents btnComNueva As Button
    Friend WithEvents colComNombre As DataGridViewTextBoxColumn
    Friend WithEvents colComValor As DataGridViewTextBoxColumn
    Friend WithEvents lblComRubCant As Label
    Friend WithEvents lblComUsuCant As Label
    Friend WithEvents lblComSucCant As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents lblServCant As Label
    Friend WithEvents colServDescripcion As DataGridViewTextBoxColumn
End Class
