<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCaiAltaModificar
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCaiAltaModificar))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gbxCAI = New System.Windows.Forms.GroupBox()
        Me.lblContribuyente = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.dtpVencimiento = New System.Windows.Forms.DateTimePicker()
        Me.btnGuardarCai = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.dtpNotificar = New System.Windows.Forms.DateTimePicker()
        Me.tbxNumero = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbxComprobantes = New System.Windows.Forms.GroupBox()
        Me.gbxDatosComprobante = New System.Windows.Forms.GroupBox()
        Me.tbxHasta = New System.Windows.Forms.TextBox()
        Me.tbxDesde = New System.Windows.Forms.TextBox()
        Me.tbxCantidadAutorizada = New System.Windows.Forms.TextBox()
        Me.cbxComprobantes = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnNuevo = New System.Windows.Forms.ToolStripButton()
        Me.btnModificar = New System.Windows.Forms.ToolStripButton()
        Me.btnEliminar = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnGuardar = New System.Windows.Forms.ToolStripButton()
        Me.btnCancelar = New System.Windows.Forms.ToolStripButton()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.colTipoComprobante = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDesde = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colHasta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPtoVta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbxCAI.SuspendLayout()
        Me.gbxComprobantes.SuspendLayout()
        Me.gbxDatosComprobante.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbxCAI
        '
        Me.gbxCAI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxCAI.Controls.Add(Me.lblContribuyente)
        Me.gbxCAI.Controls.Add(Me.Label5)
        Me.gbxCAI.Controls.Add(Me.dtpVencimiento)
        Me.gbxCAI.Controls.Add(Me.btnGuardarCai)
        Me.gbxCAI.Controls.Add(Me.Label6)
        Me.gbxCAI.Controls.Add(Me.dtpFecha)
        Me.gbxCAI.Controls.Add(Me.dtpNotificar)
        Me.gbxCAI.Controls.Add(Me.tbxNumero)
        Me.gbxCAI.Controls.Add(Me.Label4)
        Me.gbxCAI.Controls.Add(Me.Label1)
        Me.gbxCAI.Location = New System.Drawing.Point(6, 7)
        Me.gbxCAI.Name = "gbxCAI"
        Me.gbxCAI.Size = New System.Drawing.Size(521, 110)
        Me.gbxCAI.TabIndex = 0
        Me.gbxCAI.TabStop = False
        Me.gbxCAI.Text = "Datos del CAI "
        '
        'lblContribuyente
        '
        Me.lblContribuyente.AutoSize = True
        Me.lblContribuyente.Location = New System.Drawing.Point(12, 79)
        Me.lblContribuyente.Name = "lblContribuyente"
        Me.lblContribuyente.Size = New System.Drawing.Size(39, 13)
        Me.lblContribuyente.TabIndex = 6
        Me.lblContribuyente.Text = "Label2"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(282, 18)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Vencimiento:"
        '
        'dtpVencimiento
        '
        Me.dtpVencimiento.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpVencimiento.Location = New System.Drawing.Point(352, 15)
        Me.dtpVencimiento.Name = "dtpVencimiento"
        Me.dtpVencimiento.Size = New System.Drawing.Size(86, 20)
        Me.dtpVencimiento.TabIndex = 2
        '
        'btnGuardarCai
        '
        Me.btnGuardarCai.Location = New System.Drawing.Point(377, 79)
        Me.btnGuardarCai.Name = "btnGuardarCai"
        Me.btnGuardarCai.Size = New System.Drawing.Size(129, 23)
        Me.btnGuardarCai.TabIndex = 4
        Me.btnGuardarCai.Text = "Cargar Comprobantes"
        Me.btnGuardarCai.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(297, 42)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Notificar:"
        '
        'dtpFecha
        '
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(75, 42)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(86, 20)
        Me.dtpFecha.TabIndex = 1
        '
        'dtpNotificar
        '
        Me.dtpNotificar.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpNotificar.Location = New System.Drawing.Point(352, 40)
        Me.dtpNotificar.Name = "dtpNotificar"
        Me.dtpNotificar.Size = New System.Drawing.Size(86, 20)
        Me.dtpNotificar.TabIndex = 3
        '
        'tbxNumero
        '
        Me.tbxNumero.Location = New System.Drawing.Point(75, 15)
        Me.tbxNumero.Name = "tbxNumero"
        Me.tbxNumero.Size = New System.Drawing.Size(173, 20)
        Me.tbxNumero.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(29, 47)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Fecha:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Número:"
        '
        'gbxComprobantes
        '
        Me.gbxComprobantes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxComprobantes.Controls.Add(Me.gbxDatosComprobante)
        Me.gbxComprobantes.Controls.Add(Me.GroupBox4)
        Me.gbxComprobantes.Controls.Add(Me.dgv)
        Me.gbxComprobantes.Location = New System.Drawing.Point(6, 123)
        Me.gbxComprobantes.Name = "gbxComprobantes"
        Me.gbxComprobantes.Size = New System.Drawing.Size(521, 313)
        Me.gbxComprobantes.TabIndex = 1
        Me.gbxComprobantes.TabStop = False
        Me.gbxComprobantes.Text = "Comprobantes  "
        '
        'gbxDatosComprobante
        '
        Me.gbxDatosComprobante.Controls.Add(Me.tbxHasta)
        Me.gbxDatosComprobante.Controls.Add(Me.tbxDesde)
        Me.gbxDatosComprobante.Controls.Add(Me.tbxCantidadAutorizada)
        Me.gbxDatosComprobante.Controls.Add(Me.cbxComprobantes)
        Me.gbxDatosComprobante.Controls.Add(Me.Label2)
        Me.gbxDatosComprobante.Controls.Add(Me.cbxPtoVta)
        Me.gbxDatosComprobante.Controls.Add(Me.Label7)
        Me.gbxDatosComprobante.Controls.Add(Me.Label8)
        Me.gbxDatosComprobante.Controls.Add(Me.Label9)
        Me.gbxDatosComprobante.Controls.Add(Me.Label10)
        Me.gbxDatosComprobante.Location = New System.Drawing.Point(3, 219)
        Me.gbxDatosComprobante.Name = "gbxDatosComprobante"
        Me.gbxDatosComprobante.Size = New System.Drawing.Size(509, 88)
        Me.gbxDatosComprobante.TabIndex = 21
        Me.gbxDatosComprobante.TabStop = False
        '
        'tbxHasta
        '
        Me.tbxHasta.Enabled = False
        Me.tbxHasta.Location = New System.Drawing.Point(425, 67)
        Me.tbxHasta.Name = "tbxHasta"
        Me.tbxHasta.Size = New System.Drawing.Size(84, 20)
        Me.tbxHasta.TabIndex = 22
        '
        'tbxDesde
        '
        Me.tbxDesde.Location = New System.Drawing.Point(282, 67)
        Me.tbxDesde.Name = "tbxDesde"
        Me.tbxDesde.Size = New System.Drawing.Size(84, 20)
        Me.tbxDesde.TabIndex = 21
        '
        'tbxCantidadAutorizada
        '
        Me.tbxCantidadAutorizada.Location = New System.Drawing.Point(124, 67)
        Me.tbxCantidadAutorizada.Name = "tbxCantidadAutorizada"
        Me.tbxCantidadAutorizada.Size = New System.Drawing.Size(84, 20)
        Me.tbxCantidadAutorizada.TabIndex = 20
        '
        'cbxComprobantes
        '
        Me.cbxComprobantes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxComprobantes.FormattingEnabled = True
        Me.cbxComprobantes.Location = New System.Drawing.Point(124, 38)
        Me.cbxComprobantes.Name = "cbxComprobantes"
        Me.cbxComprobantes.Size = New System.Drawing.Size(218, 21)
        Me.cbxComprobantes.TabIndex = 19
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(34, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Punto de Venta:"
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(124, 11)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(218, 21)
        Me.cbxPtoVta.TabIndex = 4
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 43)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(112, 13)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Tipo de Comprobante:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(14, 72)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(104, 13)
        Me.Label8.TabIndex = 11
        Me.Label8.Text = "Cantidad autorizada:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(214, 72)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Nro. desde:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(360, 72)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 13)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "- Nro. hasta:"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.ToolStrip1)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 175)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(509, 45)
        Me.GroupBox4.TabIndex = 1
        Me.GroupBox4.TabStop = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevo, Me.btnModificar, Me.btnEliminar, Me.ToolStripSeparator1, Me.btnGuardar, Me.btnCancelar})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 16)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(503, 25)
        Me.ToolStrip1.TabIndex = 14
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnNuevo
        '
        Me.btnNuevo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnNuevo.Image = CType(resources.GetObject("btnNuevo.Image"), System.Drawing.Image)
        Me.btnNuevo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNuevo.Name = "btnNuevo"
        Me.btnNuevo.Size = New System.Drawing.Size(62, 22)
        Me.btnNuevo.Text = "Nuevo"
        '
        'btnModificar
        '
        Me.btnModificar.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnModificar.Image = CType(resources.GetObject("btnModificar.Image"), System.Drawing.Image)
        Me.btnModificar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnModificar.Name = "btnModificar"
        Me.btnModificar.Size = New System.Drawing.Size(78, 22)
        Me.btnModificar.Text = "Modificar"
        '
        'btnEliminar
        '
        Me.btnEliminar.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnEliminar.Image = CType(resources.GetObject("btnEliminar.Image"), System.Drawing.Image)
        Me.btnEliminar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnEliminar.Name = "btnEliminar"
        Me.btnEliminar.Size = New System.Drawing.Size(70, 22)
        Me.btnEliminar.Text = "Eliminar"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnGuardar
        '
        Me.btnGuardar.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnGuardar.Image = CType(resources.GetObject("btnGuardar.Image"), System.Drawing.Image)
        Me.btnGuardar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(69, 22)
        Me.btnGuardar.Text = "Guardar"
        '
        'btnCancelar
        '
        Me.btnCancelar.ForeColor = System.Drawing.SystemColors.WindowText
        Me.btnCancelar.Image = CType(resources.GetObject("btnCancelar.Image"), System.Drawing.Image)
        Me.btnCancelar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(73, 22)
        Me.btnCancelar.Text = "Cancelar"
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AllowUserToOrderColumns = True
        Me.dgv.AllowUserToResizeRows = False
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colTipoComprobante, Me.colCantidad, Me.colDesde, Me.colHasta, Me.colPtoVta})
        Me.dgv.Location = New System.Drawing.Point(6, 19)
        Me.dgv.Name = "dgv"
        Me.dgv.ReadOnly = True
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv.Size = New System.Drawing.Size(509, 150)
        Me.dgv.TabIndex = 0
        '
        'colTipoComprobante
        '
        Me.colTipoComprobante.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colTipoComprobante.DataPropertyName = "tipo_comprobante"
        Me.colTipoComprobante.HeaderText = "Tipo de Comprobante"
        Me.colTipoComprobante.Name = "colTipoComprobante"
        Me.colTipoComprobante.ReadOnly = True
        Me.colTipoComprobante.ToolTipText = "Tipo de comprobante"
        Me.colTipoComprobante.Width = 123
        '
        'colCantidad
        '
        Me.colCantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCantidad.DataPropertyName = "cantidad_autorizada"
        DataGridViewCellStyle1.Format = "N0"
        DataGridViewCellStyle1.NullValue = "0"
        Me.colCantidad.DefaultCellStyle = DataGridViewCellStyle1
        Me.colCantidad.HeaderText = "# Autorizada"
        Me.colCantidad.Name = "colCantidad"
        Me.colCantidad.ReadOnly = True
        Me.colCantidad.ToolTipText = "Cantidad autorizada"
        Me.colCantidad.Width = 85
        '
        'colDesde
        '
        Me.colDesde.DataPropertyName = "nro_desde"
        Me.colDesde.HeaderText = "Nro. Desde"
        Me.colDesde.Name = "colDesde"
        Me.colDesde.ReadOnly = True
        Me.colDesde.ToolTipText = "Número desde"
        '
        'colHasta
        '
        Me.colHasta.DataPropertyName = "vNroHasta"
        Me.colHasta.HeaderText = "NroHasta"
        Me.colHasta.Name = "colHasta"
        Me.colHasta.ReadOnly = True
        Me.colHasta.ToolTipText = "Número hasta"
        '
        'colPtoVta
        '
        Me.colPtoVta.DataPropertyName = "vPtoNroDescripcion"
        Me.colPtoVta.HeaderText = "Pto. de Vta."
        Me.colPtoVta.Name = "colPtoVta"
        Me.colPtoVta.ReadOnly = True
        Me.colPtoVta.ToolTipText = "Punto de venta asociado"
        '
        'FrmCaiAltaModificar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(534, 442)
        Me.Controls.Add(Me.gbxComprobantes)
        Me.Controls.Add(Me.gbxCAI)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(550, 500)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(550, 480)
        Me.Name = "FrmCaiAltaModificar"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Alta de CAI"
        Me.gbxCAI.ResumeLayout(False)
        Me.gbxCAI.PerformLayout()
        Me.gbxComprobantes.ResumeLayout(False)
        Me.gbxDatosComprobante.ResumeLayout(False)
        Me.gbxDatosComprobante.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbxCAI As System.Windows.Forms.GroupBox
    Friend WithEvents tbxNumero As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpVencimiento As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpNotificar As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents gbxComprobantes As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnNuevo As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnModificar As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnEliminar As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnGuardar As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCancelar As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnGuardarCai As System.Windows.Forms.Button
    Friend WithEvents colTipoComprobante As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCantidad As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDesde As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colHasta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPtoVta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gbxDatosComprobante As System.Windows.Forms.GroupBox
    Friend WithEvents cbxPtoVta As System.Windows.Forms.ComboBox
    Friend WithEvents lblContribuyente As System.Windows.Forms.Label
    Friend WithEvents cbxComprobantes As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbxHasta As System.Windows.Forms.TextBox
    Friend WithEvents tbxDesde As System.Windows.Forms.TextBox
    Friend WithEvents tbxCantidadAutorizada As System.Windows.Forms.TextBox
End Class
