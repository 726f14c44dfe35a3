<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPromocionProntoConsumo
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
        Me.spcTodo = New System.Windows.Forms.SplitContainer()
        Me.gbxBuscar = New System.Windows.Forms.GroupBox()
        Me.btnAgregar = New System.Windows.Forms.Button()
        Me.dtpVigente = New System.Windows.Forms.DateTimePicker()
        Me.chkVigentes = New System.Windows.Forms.CheckBox()
        Me.cbxBusBaja = New System.Windows.Forms.ComboBox()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.lblMostrar = New System.Windows.Forms.Label()
        Me.spcDetalles = New System.Windows.Forms.SplitContainer()
        Me.dgvPromociones = New System.Windows.Forms.DataGridView()
        Me.colPromoDescrip = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromoFechaInicio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromoFechaFin = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromoTipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromoValor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromoFechaBaja = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsPromocion = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificarPromo = New System.Windows.Forms.ToolStripMenuItem()
        Me.GridFinder1 = New modFunciones.GridFinder()
        Me.dgvPromocionLinea = New System.Windows.Forms.DataGridView()
        Me.colPromoDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromoDesde = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromHasta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colValor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTope = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTopeAut = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPara = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAplicable = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAutomatico = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSucursal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPromFechaBaja = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsLineas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificarLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminarLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmrLeyenda = New System.Windows.Forms.Timer(Me.components)
        Me.ttpInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.tcPromociones = New System.Windows.Forms.TabControl()
        Me.tpPromociones = New System.Windows.Forms.TabPage()
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcTodo.Panel1.SuspendLayout()
        Me.spcTodo.Panel2.SuspendLayout()
        Me.spcTodo.SuspendLayout()
        Me.gbxBuscar.SuspendLayout()
        CType(Me.spcDetalles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcDetalles.Panel1.SuspendLayout()
        Me.spcDetalles.Panel2.SuspendLayout()
        Me.spcDetalles.SuspendLayout()
        CType(Me.dgvPromociones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPromocion.SuspendLayout()
        CType(Me.dgvPromocionLinea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLineas.SuspendLayout()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcPromociones.SuspendLayout()
        Me.tpPromociones.SuspendLayout()
        Me.SuspendLayout()
        '
        'spcTodo
        '
        Me.spcTodo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcTodo.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcTodo.IsSplitterFixed = True
        Me.spcTodo.Location = New System.Drawing.Point(3, 3)
        Me.spcTodo.Name = "spcTodo"
        Me.spcTodo.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcTodo.Panel1
        '
        Me.spcTodo.Panel1.Controls.Add(Me.gbxBuscar)
        '
        'spcTodo.Panel2
        '
        Me.spcTodo.Panel2.Controls.Add(Me.spcDetalles)
        Me.spcTodo.Size = New System.Drawing.Size(674, 495)
        Me.spcTodo.SplitterDistance = 46
        Me.spcTodo.SplitterWidth = 8
        Me.spcTodo.TabIndex = 0
        '
        'gbxBuscar
        '
        Me.gbxBuscar.Controls.Add(Me.btnAgregar)
        Me.gbxBuscar.Controls.Add(Me.dtpVigente)
        Me.gbxBuscar.Controls.Add(Me.chkVigentes)
        Me.gbxBuscar.Controls.Add(Me.cbxBusBaja)
        Me.gbxBuscar.Controls.Add(Me.btnBuscar)
        Me.gbxBuscar.Controls.Add(Me.lblMostrar)
        Me.gbxBuscar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxBuscar.Location = New System.Drawing.Point(0, 0)
        Me.gbxBuscar.Name = "gbxBuscar"
        Me.gbxBuscar.Size = New System.Drawing.Size(674, 46)
        Me.gbxBuscar.TabIndex = 0
        Me.gbxBuscar.TabStop = False
        Me.gbxBuscar.Text = "Buscar"
        '
        'btnAgregar
        '
        Me.btnAgregar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregar.Image = My.Resources.Resources.add
        Me.btnAgregar.Location = New System.Drawing.Point(582, 12)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(82, 29)
        Me.btnAgregar.TabIndex = 6
        Me.btnAgregar.Text = "Agregar"
        Me.btnAgregar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAgregar.UseVisualStyleBackColor = True
        '
        'dtpVigente
        '
        Me.dtpVigente.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpVigente.Location = New System.Drawing.Point(94, 16)
        Me.dtpVigente.Margin = New System.Windows.Forms.Padding(2)
        Me.dtpVigente.Name = "dtpVigente"
        Me.dtpVigente.Size = New System.Drawing.Size(109, 20)
        Me.dtpVigente.TabIndex = 3
        '
        'chkVigentes
        '
        Me.chkVigentes.AutoSize = True
        Me.chkVigentes.Checked = True
        Me.chkVigentes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkVigentes.Location = New System.Drawing.Point(10, 18)
        Me.chkVigentes.Margin = New System.Windows.Forms.Padding(2)
        Me.chkVigentes.Name = "chkVigentes"
        Me.chkVigentes.Size = New System.Drawing.Size(81, 17)
        Me.chkVigentes.TabIndex = 2
        Me.chkVigentes.Text = "Vigentes al:"
        Me.chkVigentes.UseVisualStyleBackColor = True
        '
        'cbxBusBaja
        '
        Me.cbxBusBaja.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxBusBaja.FormattingEnabled = True
        Me.cbxBusBaja.Location = New System.Drawing.Point(269, 16)
        Me.cbxBusBaja.Name = "cbxBusBaja"
        Me.cbxBusBaja.Size = New System.Drawing.Size(127, 21)
        Me.cbxBusBaja.TabIndex = 4
        '
        'btnBuscar
        '
        Me.btnBuscar.Location = New System.Drawing.Point(417, 15)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(88, 23)
        Me.btnBuscar.TabIndex = 5
        Me.btnBuscar.Text = "Buscar"
        Me.btnBuscar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'lblMostrar
        '
        Me.lblMostrar.AutoSize = True
        Me.lblMostrar.Location = New System.Drawing.Point(218, 20)
        Me.lblMostrar.Name = "lblMostrar"
        Me.lblMostrar.Size = New System.Drawing.Size(45, 13)
        Me.lblMostrar.TabIndex = 4
        Me.lblMostrar.Text = "Mostrar:"
        '
        'spcDetalles
        '
        Me.spcDetalles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcDetalles.Location = New System.Drawing.Point(0, 0)
        Me.spcDetalles.Name = "spcDetalles"
        Me.spcDetalles.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcDetalles.Panel1
        '
        Me.spcDetalles.Panel1.Controls.Add(Me.dgvPromociones)
        '
        'spcDetalles.Panel2
        '
        Me.spcDetalles.Panel2.Controls.Add(Me.GridFinder1)
        Me.spcDetalles.Panel2.Controls.Add(Me.dgvPromocionLinea)
        Me.spcDetalles.Size = New System.Drawing.Size(674, 441)
        Me.spcDetalles.SplitterDistance = 130
        Me.spcDetalles.SplitterWidth = 8
        Me.spcDetalles.TabIndex = 2
        '
        'dgvPromociones
        '
        Me.dgvPromociones.AllowUserToAddRows = False
        Me.dgvPromociones.AllowUserToDeleteRows = False
        Me.dgvPromociones.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPromociones.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvPromociones.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPromoDescrip, Me.colPromoFechaInicio, Me.colPromoFechaFin, Me.colPromoTipo, Me.colPromoValor, Me.colPromoFechaBaja})
        Me.dgvPromociones.ContextMenuStrip = Me.cmsPromocion
        Me.dgvPromociones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPromociones.Location = New System.Drawing.Point(0, 0)
        Me.dgvPromociones.MultiSelect = False
        Me.dgvPromociones.Name = "dgvPromociones"
        Me.dgvPromociones.ReadOnly = True
        Me.dgvPromociones.RowHeadersVisible = False
        Me.dgvPromociones.RowHeadersWidth = 62
        Me.dgvPromociones.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPromociones.Size = New System.Drawing.Size(674, 130)
        Me.dgvPromociones.TabIndex = 2
        '
        'colPromoDescrip
        '
        Me.colPromoDescrip.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPromoDescrip.DataPropertyName = "descripcion"
        Me.colPromoDescrip.HeaderText = "Descripción"
        Me.colPromoDescrip.MinimumWidth = 8
        Me.colPromoDescrip.Name = "colPromoDescrip"
        Me.colPromoDescrip.ReadOnly = True
        Me.colPromoDescrip.Width = 88
        '
        'colPromoFechaInicio
        '
        Me.colPromoFechaInicio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPromoFechaInicio.DataPropertyName = "fecha_inicio"
        Me.colPromoFechaInicio.HeaderText = "Desde"
        Me.colPromoFechaInicio.MinimumWidth = 8
        Me.colPromoFechaInicio.Name = "colPromoFechaInicio"
        Me.colPromoFechaInicio.ReadOnly = True
        Me.colPromoFechaInicio.Width = 63
        '
        'colPromoFechaFin
        '
        Me.colPromoFechaFin.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPromoFechaFin.DataPropertyName = "finPromo"
        Me.colPromoFechaFin.HeaderText = "Hasta"
        Me.colPromoFechaFin.MinimumWidth = 8
        Me.colPromoFechaFin.Name = "colPromoFechaFin"
        Me.colPromoFechaFin.ReadOnly = True
        Me.colPromoFechaFin.Width = 60
        '
        'colPromoTipo
        '
        Me.colPromoTipo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPromoTipo.DataPropertyName = "tipo"
        Me.colPromoTipo.HeaderText = "Tipo"
        Me.colPromoTipo.Name = "colPromoTipo"
        Me.colPromoTipo.ReadOnly = True
        Me.colPromoTipo.Width = 53
        '
        'colPromoValor
        '
        Me.colPromoValor.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPromoValor.HeaderText = "Valor"
        Me.colPromoValor.Name = "colPromoValor"
        Me.colPromoValor.ReadOnly = True
        Me.colPromoValor.Visible = False
        '
        'colPromoFechaBaja
        '
        Me.colPromoFechaBaja.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPromoFechaBaja.DataPropertyName = "vStrFechaBaja"
        Me.colPromoFechaBaja.HeaderText = "Baja"
        Me.colPromoFechaBaja.MinimumWidth = 8
        Me.colPromoFechaBaja.Name = "colPromoFechaBaja"
        Me.colPromoFechaBaja.ReadOnly = True
        Me.colPromoFechaBaja.Width = 53
        '
        'cmsPromocion
        '
        Me.cmsPromocion.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificarPromo})
        Me.cmsPromocion.Name = "cmsPromocion"
        Me.cmsPromocion.Size = New System.Drawing.Size(126, 26)
        '
        'btnModificarPromo
        '
        Me.btnModificarPromo.Name = "btnModificarPromo"
        Me.btnModificarPromo.Size = New System.Drawing.Size(125, 22)
        Me.btnModificarPromo.Text = "Modificar"
        '
        'GridFinder1
        '
        Me.GridFinder1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridFinder1.Location = New System.Drawing.Point(412, 5)
        Me.GridFinder1.Name = "GridFinder1"
        Me.GridFinder1.Size = New System.Drawing.Size(259, 57)
        Me.GridFinder1.TabIndex = 14
        '
        'dgvPromocionLinea
        '
        Me.dgvPromocionLinea.AllowUserToAddRows = False
        Me.dgvPromocionLinea.AllowUserToDeleteRows = False
        Me.dgvPromocionLinea.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPromocionLinea.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvPromocionLinea.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPromoDescripcion, Me.colPromoDesde, Me.colPromHasta, Me.colTipo, Me.colValor, Me.colTope, Me.colTopeAut, Me.colPara, Me.colAplicable, Me.colAutomatico, Me.colSucursal, Me.colPromFechaBaja})
        Me.dgvPromocionLinea.ContextMenuStrip = Me.cmsLineas
        Me.dgvPromocionLinea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPromocionLinea.Location = New System.Drawing.Point(0, 0)
        Me.dgvPromocionLinea.Name = "dgvPromocionLinea"
        Me.dgvPromocionLinea.ReadOnly = True
        Me.dgvPromocionLinea.RowHeadersVisible = False
        Me.dgvPromocionLinea.RowHeadersWidth = 62
        Me.dgvPromocionLinea.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPromocionLinea.Size = New System.Drawing.Size(674, 303)
        Me.dgvPromocionLinea.TabIndex = 1
        '
        'colPromoDescripcion
        '
        Me.colPromoDescripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPromoDescripcion.DataPropertyName = "vDescripcionLarga"
        Me.colPromoDescripcion.HeaderText = "Descripción"
        Me.colPromoDescripcion.MinimumWidth = 8
        Me.colPromoDescripcion.Name = "colPromoDescripcion"
        Me.colPromoDescripcion.ReadOnly = True
        Me.colPromoDescripcion.Width = 88
        '
        'colPromoDesde
        '
        Me.colPromoDesde.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPromoDesde.DataPropertyName = "inicioPromo"
        Me.colPromoDesde.HeaderText = "Desde"
        Me.colPromoDesde.MinimumWidth = 8
        Me.colPromoDesde.Name = "colPromoDesde"
        Me.colPromoDesde.ReadOnly = True
        Me.colPromoDesde.Width = 63
        '
        'colPromHasta
        '
        Me.colPromHasta.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPromHasta.DataPropertyName = "finPromo"
        Me.colPromHasta.HeaderText = "Hasta"
        Me.colPromHasta.MinimumWidth = 8
        Me.colPromHasta.Name = "colPromHasta"
        Me.colPromHasta.ReadOnly = True
        Me.colPromHasta.Width = 60
        '
        'colTipo
        '
        Me.colTipo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colTipo.DataPropertyName = "tipo"
        Me.colTipo.HeaderText = "Tipo"
        Me.colTipo.Name = "colTipo"
        Me.colTipo.ReadOnly = True
        Me.colTipo.Width = 53
        '
        'colValor
        '
        Me.colValor.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colValor.DataPropertyName = "descuento"
        Me.colValor.HeaderText = "Valor"
        Me.colValor.Name = "colValor"
        Me.colValor.ReadOnly = True
        Me.colValor.Width = 56
        '
        'colTope
        '
        Me.colTope.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colTope.DataPropertyName = "vTope"
        Me.colTope.HeaderText = "Tope"
        Me.colTope.Name = "colTope"
        Me.colTope.ReadOnly = True
        Me.colTope.Width = 57
        '
        'colTopeAut
        '
        Me.colTopeAut.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colTopeAut.DataPropertyName = "vTopeAut"
        Me.colTopeAut.HeaderText = "Tope Autorizado"
        Me.colTopeAut.Name = "colTopeAut"
        Me.colTopeAut.ReadOnly = True
        Me.colTopeAut.Width = 110
        '
        'colPara
        '
        Me.colPara.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPara.DataPropertyName = "vPara"
        Me.colPara.HeaderText = "Para"
        Me.colPara.Name = "colPara"
        Me.colPara.ReadOnly = True
        Me.colPara.Width = 54
        '
        'colAplicable
        '
        Me.colAplicable.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colAplicable.DataPropertyName = "aplicable"
        Me.colAplicable.HeaderText = "Aplicable"
        Me.colAplicable.Name = "colAplicable"
        Me.colAplicable.ReadOnly = True
        Me.colAplicable.Width = 75
        '
        'colAutomatico
        '
        Me.colAutomatico.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colAutomatico.DataPropertyName = "vDetalleAutomatica"
        Me.colAutomatico.HeaderText = "Automático"
        Me.colAutomatico.Name = "colAutomatico"
        Me.colAutomatico.ReadOnly = True
        Me.colAutomatico.Width = 85
        '
        'colSucursal
        '
        Me.colSucursal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colSucursal.DataPropertyName = "vNombreSucursal"
        Me.colSucursal.HeaderText = "Sucursal"
        Me.colSucursal.Name = "colSucursal"
        Me.colSucursal.ReadOnly = True
        Me.colSucursal.Width = 73
        '
        'colPromFechaBaja
        '
        Me.colPromFechaBaja.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPromFechaBaja.DataPropertyName = "vStrFechaBaja"
        Me.colPromFechaBaja.HeaderText = "Baja"
        Me.colPromFechaBaja.MinimumWidth = 8
        Me.colPromFechaBaja.Name = "colPromFechaBaja"
        Me.colPromFechaBaja.ReadOnly = True
        Me.colPromFechaBaja.Width = 53
        '
        'cmsLineas
        '
        Me.cmsLineas.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.cmsLineas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificarLinea, Me.btnEliminarLinea})
        Me.cmsLineas.Name = "ContextMenuStrip1"
        Me.cmsLineas.Size = New System.Drawing.Size(157, 48)
        '
        'btnModificarLinea
        '
        Me.btnModificarLinea.Name = "btnModificarLinea"
        Me.btnModificarLinea.Size = New System.Drawing.Size(156, 22)
        Me.btnModificarLinea.Text = "Modificar Línea"
        '
        'btnEliminarLinea
        '
        Me.btnEliminarLinea.Name = "btnEliminarLinea"
        Me.btnEliminarLinea.Size = New System.Drawing.Size(156, 22)
        Me.btnEliminarLinea.Text = "Eliminar Línea"
        '
        'tmrLeyenda
        '
        Me.tmrLeyenda.Interval = 4000
        '
        'erpError
        '
        Me.erpError.ContainerControl = Me
        '
        'tcPromociones
        '
        Me.tcPromociones.Controls.Add(Me.tpPromociones)
        Me.tcPromociones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcPromociones.Location = New System.Drawing.Point(0, 0)
        Me.tcPromociones.Name = "tcPromociones"
        Me.tcPromociones.SelectedIndex = 0
        Me.tcPromociones.Size = New System.Drawing.Size(688, 527)
        Me.tcPromociones.TabIndex = 1
        '
        'tpPromociones
        '
        Me.tpPromociones.Controls.Add(Me.spcTodo)
        Me.tpPromociones.Location = New System.Drawing.Point(4, 22)
        Me.tpPromociones.Name = "tpPromociones"
        Me.tpPromociones.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPromociones.Size = New System.Drawing.Size(680, 501)
        Me.tpPromociones.TabIndex = 0
        Me.tpPromociones.Text = "Promociones Pronto Consumo"
        Me.tpPromociones.UseVisualStyleBackColor = True
        '
        'FrmPromocionProntoConsumo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(688, 527)
        Me.Controls.Add(Me.tcPromociones)
        Me.KeyPreview = True
        Me.Name = "FrmPromocionProntoConsumo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Promociones de Productos - Pronto Consumo"
        Me.spcTodo.Panel1.ResumeLayout(False)
        Me.spcTodo.Panel2.ResumeLayout(False)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.ResumeLayout(False)
        Me.gbxBuscar.ResumeLayout(False)
        Me.gbxBuscar.PerformLayout()
        Me.spcDetalles.Panel1.ResumeLayout(False)
        Me.spcDetalles.Panel2.ResumeLayout(False)
        CType(Me.spcDetalles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDetalles.ResumeLayout(False)
        CType(Me.dgvPromociones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPromocion.ResumeLayout(False)
        CType(Me.dgvPromocionLinea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLineas.ResumeLayout(False)
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcPromociones.ResumeLayout(False)
        Me.tpPromociones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
