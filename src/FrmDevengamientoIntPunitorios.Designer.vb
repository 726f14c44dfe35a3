<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDevengamientoIntPunitorios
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.spcGeneral = New System.Windows.Forms.SplitContainer()
        Me.gbxDevengamiento = New System.Windows.Forms.GroupBox()
        Me.pbxInfoDevengamiento = New System.Windows.Forms.PictureBox()
        Me.dtpPeriodo = New System.Windows.Forms.DateTimePicker()
        Me.lblPeriodo = New System.Windows.Forms.Label()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.lblVencimiento = New System.Windows.Forms.Label()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.nudImporteMinimo = New System.Windows.Forms.NumericUpDown()
        Me.lblImporteMinimo = New System.Windows.Forms.Label()
        Me.gbxDatos = New System.Windows.Forms.GroupBox()
        Me.gbxComprobante = New System.Windows.Forms.GroupBox()
        Me.cbxConcepto = New System.Windows.Forms.ComboBox()
        Me.lblPtoVta = New System.Windows.Forms.Label()
        Me.lblConcepto = New System.Windows.Forms.Label()
        Me.dtpFechaImputacion = New System.Windows.Forms.DateTimePicker()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.lblDiaImputacion = New System.Windows.Forms.Label()
        Me.lblTotalDeuda = New System.Windows.Forms.Label()
        Me.lblCantRegistros = New System.Windows.Forms.Label()
        Me.btnExportar = New System.Windows.Forms.Button()
        Me.btnConfirmar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.dgvClientes = New System.Windows.Forms.DataGridView()
        Me.clmCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmTelefono = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmAntiguedadDeuda = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmCuenta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsLineas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnQuitar = New System.Windows.Forms.ToolStripMenuItem()
        Me.epDevengamiento = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolTipInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.spcDatos = New System.Windows.Forms.SplitContainer()
        CType(Me.spcGeneral, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcGeneral.Panel1.SuspendLayout()
        Me.spcGeneral.Panel2.SuspendLayout()
        Me.spcGeneral.SuspendLayout()
        Me.gbxDevengamiento.SuspendLayout()
        CType(Me.pbxInfoDevengamiento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudImporteMinimo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxDatos.SuspendLayout()
        Me.gbxComprobante.SuspendLayout()
        CType(Me.dgvClientes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLineas.SuspendLayout()
        CType(Me.epDevengamiento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcDatos.Panel1.SuspendLayout()
        Me.spcDatos.Panel2.SuspendLayout()
        Me.spcDatos.SuspendLayout()
        Me.SuspendLayout()
        '
        'spcGeneral
        '
        Me.spcGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcGeneral.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcGeneral.IsSplitterFixed = True
        Me.spcGeneral.Location = New System.Drawing.Point(0, 0)
        Me.spcGeneral.Name = "spcGeneral"
        Me.spcGeneral.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcGeneral.Panel1
        '
        Me.spcGeneral.Panel1.Controls.Add(Me.gbxDevengamiento)
        '
        'spcGeneral.Panel2
        '
        Me.spcGeneral.Panel2.Controls.Add(Me.gbxDatos)
        Me.spcGeneral.Size = New System.Drawing.Size(675, 498)
        Me.spcGeneral.SplitterDistance = 65
        Me.spcGeneral.SplitterWidth = 1
        Me.spcGeneral.TabIndex = 0
        '
        'gbxDevengamiento
        '
        Me.gbxDevengamiento.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxDevengamiento.Controls.Add(Me.pbxInfoDevengamiento)
        Me.gbxDevengamiento.Controls.Add(Me.dtpPeriodo)
        Me.gbxDevengamiento.Controls.Add(Me.lblPeriodo)
        Me.gbxDevengamiento.Controls.Add(Me.btnBuscar)
        Me.gbxDevengamiento.Controls.Add(Me.lblVencimiento)
        Me.gbxDevengamiento.Controls.Add(Me.dtpFecha)
        Me.gbxDevengamiento.Controls.Add(Me.nudImporteMinimo)
        Me.gbxDevengamiento.Controls.Add(Me.lblImporteMinimo)
        Me.gbxDevengamiento.Location = New System.Drawing.Point(10, 7)
        Me.gbxDevengamiento.Name = "gbxDevengamiento"
        Me.gbxDevengamiento.Size = New System.Drawing.Size(654, 69)
        Me.gbxDevengamiento.TabIndex = 0
        Me.gbxDevengamiento.TabStop = False
        Me.gbxDevengamiento.Text = "Filtros de Búsqueda     "
        '
        'pbxInfoDevengamiento
        '
        Me.pbxInfoDevengamiento.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxInfoDevengamiento.Location = New System.Drawing.Point(634, 1)
        Me.pbxInfoDevengamiento.Margin = New System.Windows.Forms.Padding(0)
        Me.pbxInfoDevengamiento.Name = "pbxInfoDevengamiento"
        Me.pbxInfoDevengamiento.Size = New System.Drawing.Size(18, 21)
        Me.pbxInfoDevengamiento.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxInfoDevengamiento.TabIndex = 11
        Me.pbxInfoDevengamiento.TabStop = False
        Me.pbxInfoDevengamiento.Tag = ""
        Me.ToolTipInfo.SetToolTip(Me.pbxInfoDevengamiento, "Clic aquí para ver más información")
        '
        'dtpPeriodo
        '
        Me.dtpPeriodo.CustomFormat = "MMMMyyyy"
        Me.dtpPeriodo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpPeriodo.Location = New System.Drawing.Point(285, 25)
        Me.dtpPeriodo.Name = "dtpPeriodo"
        Me.dtpPeriodo.Size = New System.Drawing.Size(127, 20)
        Me.dtpPeriodo.TabIndex = 7
        '
        'lblPeriodo
        '
        Me.lblPeriodo.Location = New System.Drawing.Point(215, 20)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(64, 30)
        Me.lblPeriodo.TabIndex = 6
        Me.lblPeriodo.Text = "Período de Imputación:"
        '
        'btnBuscar
        '
        Me.btnBuscar.Location = New System.Drawing.Point(585, 16)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(37, 35)
        Me.btnBuscar.TabIndex = 5
        Me.btnBuscar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnBuscar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'lblVencimiento
        '
        Me.lblVencimiento.Location = New System.Drawing.Point(13, 20)
        Me.lblVencimiento.Name = "lblVencimiento"
        Me.lblVencimiento.Size = New System.Drawing.Size(61, 28)
        Me.lblVencimiento.TabIndex = 0
        Me.lblVencimiento.Text = "Deuda Vencida al:"
        '
        'dtpFecha
        '
        Me.dtpFecha.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(80, 24)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(104, 21)
        Me.dtpFecha.TabIndex = 2
        '
        'nudImporteMinimo
        '
        Me.nudImporteMinimo.DecimalPlaces = 2
        Me.nudImporteMinimo.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.nudImporteMinimo.Location = New System.Drawing.Point(497, 24)
        Me.nudImporteMinimo.Maximum = New Decimal(New Integer() {9999999, 0, 0, 0})
        Me.nudImporteMinimo.Name = "nudImporteMinimo"
        Me.nudImporteMinimo.Size = New System.Drawing.Size(73, 21)
        Me.nudImporteMinimo.TabIndex = 4
        Me.nudImporteMinimo.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblImporteMinimo
        '
        Me.lblImporteMinimo.Location = New System.Drawing.Point(436, 19)
        Me.lblImporteMinimo.Name = "lblImporteMinimo"
        Me.lblImporteMinimo.Size = New System.Drawing.Size(55, 30)
        Me.lblImporteMinimo.TabIndex = 3
        Me.lblImporteMinimo.Text = "Importe Mínimo $:"
        '
        'gbxDatos
        '
        Me.gbxDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxDatos.Controls.Add(Me.spcDatos)
        Me.gbxDatos.Location = New System.Drawing.Point(10, -2)
        Me.gbxDatos.Name = "gbxDatos"
        Me.gbxDatos.Size = New System.Drawing.Size(654, 428)
        Me.gbxDatos.TabIndex = 6
        Me.gbxDatos.TabStop = False
        '
        'gbxComprobante
        '
        Me.gbxComprobante.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxComprobante.Controls.Add(Me.cbxConcepto)
        Me.gbxComprobante.Controls.Add(Me.lblPtoVta)
        Me.gbxComprobante.Controls.Add(Me.lblConcepto)
        Me.gbxComprobante.Controls.Add(Me.dtpFechaImputacion)
        Me.gbxComprobante.Controls.Add(Me.cbxPtoVta)
        Me.gbxComprobante.Controls.Add(Me.lblDiaImputacion)
        Me.gbxComprobante.Location = New System.Drawing.Point(3, 19)
        Me.gbxComprobante.Name = "gbxComprobante"
        Me.gbxComprobante.Size = New System.Drawing.Size(197, 177)
        Me.gbxComprobante.TabIndex = 10
        Me.gbxComprobante.TabStop = False
        Me.gbxComprobante.Text = "Comprobante"
        '
        'cbxConcepto
        '
        Me.cbxConcepto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxConcepto.FormattingEnabled = True
        Me.cbxConcepto.Location = New System.Drawing.Point(11, 133)
        Me.cbxConcepto.Name = "cbxConcepto"
        Me.cbxConcepto.Size = New System.Drawing.Size(165, 21)
        Me.cbxConcepto.TabIndex = 1
        '
        'lblPtoVta
        '
        Me.lblPtoVta.AutoSize = True
        Me.lblPtoVta.Location = New System.Drawing.Point(10, 28)
        Me.lblPtoVta.Name = "lblPtoVta"
        Me.lblPtoVta.Size = New System.Drawing.Size(51, 13)
        Me.lblPtoVta.TabIndex = 5
        Me.lblPtoVta.Text = "Pto. Vta.:"
        '
        'lblConcepto
        '
        Me.lblConcepto.AutoSize = True
        Me.lblConcepto.Location = New System.Drawing.Point(10, 117)
        Me.lblConcepto.Name = "lblConcepto"
        Me.lblConcepto.Size = New System.Drawing.Size(56, 13)
        Me.lblConcepto.TabIndex = 0
        Me.lblConcepto.Text = "Concepto:"
        '
        'dtpFechaImputacion
        '
        Me.dtpFechaImputacion.CustomFormat = "dd"
        Me.dtpFechaImputacion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFechaImputacion.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFechaImputacion.Location = New System.Drawing.Point(74, 84)
        Me.dtpFechaImputacion.Name = "dtpFechaImputacion"
        Me.dtpFechaImputacion.Size = New System.Drawing.Size(51, 21)
        Me.dtpFechaImputacion.TabIndex = 4
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(13, 44)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(59, 21)
        Me.cbxPtoVta.TabIndex = 6
        '
        'lblDiaImputacion
        '
        Me.lblDiaImputacion.Location = New System.Drawing.Point(10, 77)
        Me.lblDiaImputacion.Name = "lblDiaImputacion"
        Me.lblDiaImputacion.Size = New System.Drawing.Size(64, 28)
        Me.lblDiaImputacion.TabIndex = 3
        Me.lblDiaImputacion.Text = "Día de Imputación:"
        '
        'lblTotalDeuda
        '
        Me.lblTotalDeuda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotalDeuda.AutoSize = True
        Me.lblTotalDeuda.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalDeuda.Location = New System.Drawing.Point(19, 273)
        Me.lblTotalDeuda.Name = "lblTotalDeuda"
        Me.lblTotalDeuda.Size = New System.Drawing.Size(65, 15)
        Me.lblTotalDeuda.TabIndex = 9
        Me.lblTotalDeuda.Text = "Deuda $:"
        Me.lblTotalDeuda.Visible = False
        '
        'lblCantRegistros
        '
        Me.lblCantRegistros.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCantRegistros.AutoSize = True
        Me.lblCantRegistros.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCantRegistros.Location = New System.Drawing.Point(19, 251)
        Me.lblCantRegistros.Name = "lblCantRegistros"
        Me.lblCantRegistros.Size = New System.Drawing.Size(68, 15)
        Me.lblCantRegistros.TabIndex = 9
        Me.lblCantRegistros.Text = "Cantidad:"
        Me.lblCantRegistros.Visible = False
        '
        'btnExportar
        '
        Me.btnExportar.Enabled = False
        Me.btnExportar.Location = New System.Drawing.Point(3, 3)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(74, 24)
        Me.btnExportar.TabIndex = 8
        Me.btnExportar.Text = "Exportar"
        Me.btnExportar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnExportar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnExportar.UseVisualStyleBackColor = True
        '
        'btnConfirmar
        '
        Me.btnConfirmar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfirmar.Enabled = False
        Me.btnConfirmar.Location = New System.Drawing.Point(15, 357)
        Me.btnConfirmar.Name = "btnConfirmar"
        Me.btnConfirmar.Size = New System.Drawing.Size(83, 32)
        Me.btnConfirmar.TabIndex = 7
        Me.btnConfirmar.Text = "Confirmar"
        Me.btnConfirmar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnConfirmar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnConfirmar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.Location = New System.Drawing.Point(108, 357)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(83, 32)
        Me.btnCancelar.TabIndex = 6
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'dgvClientes
        '
        Me.dgvClientes.AllowUserToAddRows = False
        Me.dgvClientes.AllowUserToDeleteRows = False
        Me.dgvClientes.AllowUserToResizeRows = False
        Me.dgvClientes.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvClientes.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvClientes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvClientes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvClientes.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmCliente, Me.clmTelefono, Me.clmImporte, Me.clmAntiguedadDeuda, Me.clmCuenta})
        Me.dgvClientes.ContextMenuStrip = Me.cmsLineas
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(105, Byte), Integer))
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.White
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvClientes.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvClientes.Location = New System.Drawing.Point(3, 28)
        Me.dgvClientes.Name = "dgvClientes"
        Me.dgvClientes.ReadOnly = True
        Me.dgvClientes.RowHeadersVisible = False
        Me.dgvClientes.RowHeadersWidth = 51
        Me.dgvClientes.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvClientes.Size = New System.Drawing.Size(416, 373)
        Me.dgvClientes.TabIndex = 1
        '
        'clmCliente
        '
        Me.clmCliente.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.clmCliente.DataPropertyName = "vEntidadAyN"
        Me.clmCliente.HeaderText = "Cliente"
        Me.clmCliente.Name = "clmCliente"
        Me.clmCliente.ReadOnly = True
        Me.clmCliente.Width = 64
        '
        'clmTelefono
        '
        Me.clmTelefono.DataPropertyName = "vTelefonos"
        Me.clmTelefono.HeaderText = "Teléfono"
        Me.clmTelefono.Name = "clmTelefono"
        Me.clmTelefono.ReadOnly = True
        '
        'clmImporte
        '
        Me.clmImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.clmImporte.DataPropertyName = "v_ImportePeso"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.Format = "N2"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.clmImporte.DefaultCellStyle = DataGridViewCellStyle2
        Me.clmImporte.HeaderText = "Deuda"
        Me.clmImporte.Name = "clmImporte"
        Me.clmImporte.ReadOnly = True
        Me.clmImporte.Width = 64
        '
        'clmAntiguedadDeuda
        '
        Me.clmAntiguedadDeuda.DataPropertyName = "vencimiento"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.clmAntiguedadDeuda.DefaultCellStyle = DataGridViewCellStyle3
        Me.clmAntiguedadDeuda.HeaderText = "Antiguedad Deuda"
        Me.clmAntiguedadDeuda.Name = "clmAntiguedadDeuda"
        Me.clmAntiguedadDeuda.ReadOnly = True
        '
        'clmCuenta
        '
        Me.clmCuenta.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.clmCuenta.DataPropertyName = "Cuenta_Descripcion"
        Me.clmCuenta.HeaderText = "Cuenta"
        Me.clmCuenta.Name = "clmCuenta"
        Me.clmCuenta.ReadOnly = True
        Me.clmCuenta.Width = 66
        '
        'cmsLineas
        '
        Me.cmsLineas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnQuitar})
        Me.cmsLineas.Name = "cmsLineas"
        Me.cmsLineas.Size = New System.Drawing.Size(108, 26)
        '
        'btnQuitar
        '
        Me.btnQuitar.AccessibleName = "Quitar"
        Me.btnQuitar.Name = "btnQuitar"
        Me.btnQuitar.Size = New System.Drawing.Size(107, 22)
        Me.btnQuitar.Text = "Quitar"
        '
        'epDevengamiento
        '
        Me.epDevengamiento.ContainerControl = Me
        '
        'ToolTipInfo
        '
        Me.ToolTipInfo.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTipInfo.ToolTipTitle = "Devengamiento de Int. Punitorios"
        '
        'spcDatos
        '
        Me.spcDatos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcDatos.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcDatos.Location = New System.Drawing.Point(12, 14)
        Me.spcDatos.Name = "spcDatos"
        '
        'spcDatos.Panel1
        '
        Me.spcDatos.Panel1.Controls.Add(Me.btnExportar)
        Me.spcDatos.Panel1.Controls.Add(Me.dgvClientes)
        '
        'spcDatos.Panel2
        '
        Me.spcDatos.Panel2.Controls.Add(Me.gbxComprobante)
        Me.spcDatos.Panel2.Controls.Add(Me.lblTotalDeuda)
        Me.spcDatos.Panel2.Controls.Add(Me.btnCancelar)
        Me.spcDatos.Panel2.Controls.Add(Me.lblCantRegistros)
        Me.spcDatos.Panel2.Controls.Add(Me.btnConfirmar)
        Me.spcDatos.Size = New System.Drawing.Size(636, 404)
        Me.spcDatos.SplitterDistance = 422
        Me.spcDatos.TabIndex = 11
        '
        'FrmDevengamientoIntPunitorios
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(675, 498)
        Me.Controls.Add(Me.spcGeneral)
        Me.Name = "FrmDevengamientoIntPunitorios"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Devengamiento Intereses Punitorios"
        Me.spcGeneral.Panel1.ResumeLayout(False)
        Me.spcGeneral.Panel2.ResumeLayout(False)
        CType(Me.spcGeneral, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcGeneral.ResumeLayout(False)
        Me.gbxDevengamiento.ResumeLayout(False)
        CType(Me.pbxInfoDevengamiento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudImporteMinimo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxDatos.ResumeLayout(False)
        Me.gbxComprobante.ResumeLayout(False)
        Me.gbxComprobante.PerformLayout()
        CType(Me.dgvClientes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLineas.ResumeLayout(False)
        CType(Me.epDevengamiento, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDatos.Panel1.ResumeLayout(False)
        Me.spcDatos.Panel2.ResumeLayout(False)
        Me.spcDatos.Panel2.PerformLayout()
        CType(Me.spcDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDatos.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents spcGeneral As System.Windows.Forms.SplitContainer
    Friend WithEvents gbxDevengamiento As System.Windows.Forms.GroupBox
    Friend WithEvents lblConcepto As System.Windows.Forms.Label
    Friend WithEvents cbxConcepto As System.Windows.Forms.ComboBox
    Friend WithEvents lblVencimiento As System.Windows.Forms.Label
    Friend WithEvents lblImporteMinimo As System.Windows.Forms.Label
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents nudImporteMinimo As System.Windows.Forms.NumericUpDown
    Friend WithEvents gbxDatos As System.Windows.Forms.GroupBox
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents btnConfirmar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents lblDiaImputacion As System.Windows.Forms.Label
    Friend WithEvents dtpFechaImputacion As System.Windows.Forms.DateTimePicker
    Friend WithEvents dgvClientes As System.Windows.Forms.DataGridView
    Friend WithEvents cmsLineas As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnQuitar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbxPtoVta As System.Windows.Forms.ComboBox
    Friend WithEvents lblPtoVta As System.Windows.Forms.Label
    Friend WithEvents epDevengamiento As System.Windows.Forms.ErrorProvider
    Friend WithEvents lblTotalDeuda As System.Windows.Forms.Label
    Friend WithEvents lblCantRegistros As System.Windows.Forms.Label
    Friend WithEvents gbxComprobante As System.Windows.Forms.GroupBox
    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents dtpPeriodo As System.Windows.Forms.DateTimePicker
    Friend WithEvents clmCliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmTelefono As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmImporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmAntiguedadDeuda As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmCuenta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pbxInfoDevengamiento As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTipInfo As System.Windows.Forms.ToolTip
    Friend WithEvents spcDatos As SplitContainer
End Class
