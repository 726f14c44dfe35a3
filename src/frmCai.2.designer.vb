<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCai
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCai))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbxBuscar = New System.Windows.Forms.TextBox()
        Me.gbxCai = New System.Windows.Forms.GroupBox()
        Me.dgvCai = New System.Windows.Forms.DataGridView()
        Me.colNroCai = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colfechaCai = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVencimientoCai = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNotificarCai = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsCai = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificar = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gbxCaiLinea = New System.Windows.Forms.GroupBox()
        Me.dgvCaiLinea = New System.Windows.Forms.DataGridView()
        Me.colTipoComprobanteLinea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCantidadAutorizadaLinea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNroDesdeLinea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNroHastaLinea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPtoVtaLinea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbxArriba = New System.Windows.Forms.GroupBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnAgregarCAI = New System.Windows.Forms.ToolStripButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.gbxCai.SuspendLayout()
        CType(Me.dgvCai, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsCai.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbxCaiLinea.SuspendLayout()
        CType(Me.dgvCaiLinea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxArriba.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Buscar:"
        '
        'tbxBuscar
        '
        Me.tbxBuscar.Location = New System.Drawing.Point(57, 13)
        Me.tbxBuscar.Name = "tbxBuscar"
        Me.tbxBuscar.Size = New System.Drawing.Size(120, 20)
        Me.tbxBuscar.TabIndex = 1
        '
        'gbxCai
        '
        Me.gbxCai.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbxCai.Controls.Add(Me.dgvCai)
        Me.gbxCai.Location = New System.Drawing.Point(3, 3)
        Me.gbxCai.Name = "gbxCai"
        Me.gbxCai.Size = New System.Drawing.Size(481, 124)
        Me.gbxCai.TabIndex = 3
        Me.gbxCai.TabStop = False
        Me.gbxCai.Text = "CAI "
        '
        'dgvCai
        '
        Me.dgvCai.AllowUserToAddRows = False
        Me.dgvCai.AllowUserToDeleteRows = False
        Me.dgvCai.AllowUserToOrderColumns = True
        Me.dgvCai.AllowUserToResizeRows = False
        Me.dgvCai.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCai.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colNroCai, Me.colfechaCai, Me.colVencimientoCai, Me.colNotificarCai})
        Me.dgvCai.ContextMenuStrip = Me.cmsCai
        Me.dgvCai.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvCai.Location = New System.Drawing.Point(3, 16)
        Me.dgvCai.MultiSelect = False
        Me.dgvCai.Name = "dgvCai"
        Me.dgvCai.ReadOnly = True
        Me.dgvCai.RowHeadersVisible = False
        Me.dgvCai.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvCai.Size = New System.Drawing.Size(475, 105)
        Me.dgvCai.TabIndex = 0
        '
        'colNroCai
        '
        Me.colNroCai.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colNroCai.DataPropertyName = "nro"
        Me.colNroCai.HeaderText = "Nro."
        Me.colNroCai.Name = "colNroCai"
        Me.colNroCai.ReadOnly = True
        Me.colNroCai.ToolTipText = "Número de CAI"
        Me.colNroCai.Width = 52
        '
        'colfechaCai
        '
        Me.colfechaCai.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colfechaCai.DataPropertyName = "fecha"
        DataGridViewCellStyle1.Format = "d"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.colfechaCai.DefaultCellStyle = DataGridViewCellStyle1
        Me.colfechaCai.HeaderText = "Fecha"
        Me.colfechaCai.Name = "colfechaCai"
        Me.colfechaCai.ReadOnly = True
        Me.colfechaCai.ToolTipText = "Fecha de carga del CAI"
        Me.colfechaCai.Width = 62
        '
        'colVencimientoCai
        '
        Me.colVencimientoCai.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colVencimientoCai.DataPropertyName = "vencimiento"
        DataGridViewCellStyle2.Format = "d"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.colVencimientoCai.DefaultCellStyle = DataGridViewCellStyle2
        Me.colVencimientoCai.HeaderText = "Vencimiento"
        Me.colVencimientoCai.Name = "colVencimientoCai"
        Me.colVencimientoCai.ReadOnly = True
        Me.colVencimientoCai.ToolTipText = "Vencimiento del CAI"
        Me.colVencimientoCai.Width = 90
        '
        'colNotificarCai
        '
        Me.colNotificarCai.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colNotificarCai.DataPropertyName = "notificar"
        DataGridViewCellStyle3.Format = "d"
        DataGridViewCellStyle3.NullValue = Nothing
        Me.colNotificarCai.DefaultCellStyle = DataGridViewCellStyle3
        Me.colNotificarCai.HeaderText = "Notificar"
        Me.colNotificarCai.Name = "colNotificarCai"
        Me.colNotificarCai.ReadOnly = True
        Me.colNotificarCai.ToolTipText = "Fecha a partir de la cual el sistema notificará el vencimiento"
        Me.colNotificarCai.Width = 71
        '
        'cmsCai
        '
        Me.cmsCai.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificar})
        Me.cmsCai.Name = "cmsCai"
        Me.cmsCai.Size = New System.Drawing.Size(126, 26)
        '
        'btnModificar
        '
        Me.btnModificar.Image = My.Resources.Resources.modif
        Me.btnModificar.Name = "btnModificar"
        Me.btnModificar.Size = New System.Drawing.Size(125, 22)
        Me.btnModificar.Text = "Modificar"
        Me.btnModificar.ToolTipText = "Modificar CAI"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbxCai)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbxCaiLinea)
        Me.SplitContainer1.Size = New System.Drawing.Size(493, 280)
        Me.SplitContainer1.SplitterDistance = 130
        Me.SplitContainer1.TabIndex = 4
        '
        'gbxCaiLinea
        '
        Me.gbxCaiLinea.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbxCaiLinea.Controls.Add(Me.dgvCaiLinea)
        Me.gbxCaiLinea.Location = New System.Drawing.Point(6, 3)
        Me.gbxCaiLinea.Name = "gbxCaiLinea"
        Me.gbxCaiLinea.Size = New System.Drawing.Size(481, 140)
        Me.gbxCaiLinea.TabIndex = 0
        Me.gbxCaiLinea.TabStop = False
        Me.gbxCaiLinea.Text = "Detalle "
        '
        'dgvCaiLinea
        '
        Me.dgvCaiLinea.AllowUserToAddRows = False
        Me.dgvCaiLinea.AllowUserToDeleteRows = False
        Me.dgvCaiLinea.AllowUserToOrderColumns = True
        Me.dgvCaiLinea.AllowUserToResizeRows = False
        Me.dgvCaiLinea.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCaiLinea.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTipoComprobanteLinea, Me.colCantidadAutorizadaLinea, Me.colNroDesdeLinea, Me.colNroHastaLinea, Me.colPtoVtaLinea})
        Me.dgvCaiLinea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvCaiLinea.Location = New System.Drawing.Point(3, 16)
        Me.dgvCaiLinea.MultiSelect = False
        Me.dgvCaiLinea.Name = "dgvCaiLinea"
        Me.dgvCaiLinea.ReadOnly = True
        Me.dgvCaiLinea.RowHeadersVisible = False
        Me.dgvCaiLinea.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvCaiLinea.Size = New System.Drawing.Size(475, 121)
        Me.dgvCaiLinea.TabIndex = 0
        '
        'colTipoComprobanteLinea
        '
        Me.colTipoComprobanteLinea.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colTipoComprobanteLinea.DataPropertyName = "tipo_comprobante"
        Me.colTipoComprobanteLinea.HeaderText = "Tipo de Comprobante"
        Me.colTipoComprobanteLinea.Name = "colTipoComprobanteLinea"
        Me.colTipoComprobanteLinea.ReadOnly = True
        Me.colTipoComprobanteLinea.Width = 123
        '
        'colCantidadAutorizadaLinea
        '
        Me.colCantidadAutorizadaLinea.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCantidadAutorizadaLinea.DataPropertyName = "cantidad_autorizada"
        DataGridViewCellStyle4.Format = "N0"
        DataGridViewCellStyle4.NullValue = "0"
        Me.colCantidadAutorizadaLinea.DefaultCellStyle = DataGridViewCellStyle4
        Me.colCantidadAutorizadaLinea.HeaderText = "# Autorizada"
        Me.colCantidadAutorizadaLinea.Name = "colCantidadAutorizadaLinea"
        Me.colCantidadAutorizadaLinea.ReadOnly = True
        Me.colCantidadAutorizadaLinea.ToolTipText = "Cantidad autorizada"
        Me.colCantidadAutorizadaLinea.Width = 85
        '
        'colNroDesdeLinea
        '
        Me.colNroDesdeLinea.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colNroDesdeLinea.DataPropertyName = "nro_desde"
        Me.colNroDesdeLinea.HeaderText = "Nro. Desde"
        Me.colNroDesdeLinea.Name = "colNroDesdeLinea"
        Me.colNroDesdeLinea.ReadOnly = True
        Me.colNroDesdeLinea.ToolTipText = "Numeración desde"
        Me.colNroDesdeLinea.Width = 79
        '
        'colNroHastaLinea
        '
        Me.colNroHastaLinea.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colNroHastaLinea.DataPropertyName = "vNroHasta"
        Me.colNroHastaLinea.HeaderText = "Nro. Hasta"
        Me.colNroHastaLinea.Name = "colNroHastaLinea"
        Me.colNroHastaLinea.ReadOnly = True
        Me.colNroHastaLinea.ToolTipText = "Numeración hasta"
        Me.colNroHastaLinea.Width = 77
        '
        'colPtoVtaLinea
        '
        Me.colPtoVtaLinea.DataPropertyName = "vPtoNroDescripcion"
        Me.colPtoVtaLinea.HeaderText = "PV"
        Me.colPtoVtaLinea.Name = "colPtoVtaLinea"
        Me.colPtoVtaLinea.ReadOnly = True
        '
        'gbxArriba
        '
        Me.gbxArriba.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxArriba.Controls.Add(Me.ToolStrip1)
        Me.gbxArriba.Controls.Add(Me.Label1)
        Me.gbxArriba.Controls.Add(Me.tbxBuscar)
        Me.gbxArriba.Location = New System.Drawing.Point(4, 13)
        Me.gbxArriba.Name = "gbxArriba"
        Me.gbxArriba.Size = New System.Drawing.Size(493, 38)
        Me.gbxArriba.TabIndex = 5
        Me.gbxArriba.TabStop = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAgregarCAI})
        Me.ToolStrip1.Location = New System.Drawing.Point(366, 10)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolStrip1.Size = New System.Drawing.Size(96, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnAgregarCAI
        '
        Me.btnAgregarCAI.Image = CType(resources.GetObject("btnAgregarCAI.Image"), System.Drawing.Image)
        Me.btnAgregarCAI.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAgregarCAI.Name = "btnAgregarCAI"
        Me.btnAgregarCAI.Size = New System.Drawing.Size(84, 22)
        Me.btnAgregarCAI.Text = "Nuevo CAI"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.SplitContainer1)
        Me.Panel1.Location = New System.Drawing.Point(4, 57)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(493, 280)
        Me.Panel1.TabIndex = 7
        '
        'FrmCai
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(501, 349)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.gbxArriba)
        Me.MinimumSize = New System.Drawing.Size(500, 350)
        Me.Name = "FrmCai"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gestión CAI de la AFIP"
        Me.gbxCai.ResumeLayout(False)
        CType(Me.dgvCai, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsCai.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbxCaiLinea.ResumeLayout(False)
        CType(Me.dgvCaiLinea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxArriba.ResumeLayout(False)
        Me.gbxArriba.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
