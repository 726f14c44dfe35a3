<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRetencionesMostrar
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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRetencionesMostrar))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tbpRetenciones = New System.Windows.Forms.TabPage()
        Me.gbxComprobantes = New System.Windows.Forms.GroupBox()
        Me.dgvRetenciones = New System.Windows.Forms.DataGridView()
        Me.cmsRetenciones = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnMarcar = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxRangoDesdeHasta = New System.Windows.Forms.GroupBox()
        Me.cbxSucursales = New System.Windows.Forms.ComboBox()
        Me.lblFechaHasta = New System.Windows.Forms.Label()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.lblFechaDesde = New System.Windows.Forms.Label()
        Me.btnBuscarRetenciones = New System.Windows.Forms.Button()
        Me.tbcRetenciones = New System.Windows.Forms.TabControl()
        Me.colFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMarcado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNombreRetencion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComprobante = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRetenido = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImporteNeto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMarcada = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tbpRetenciones.SuspendLayout()
        Me.gbxComprobantes.SuspendLayout()
        CType(Me.dgvRetenciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsRetenciones.SuspendLayout()
        Me.gbxRangoDesdeHasta.SuspendLayout()
        Me.tbcRetenciones.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbpRetenciones
        '
        Me.tbpRetenciones.Controls.Add(Me.gbxComprobantes)
        Me.tbpRetenciones.Controls.Add(Me.gbxRangoDesdeHasta)
        Me.tbpRetenciones.Location = New System.Drawing.Point(4, 22)
        Me.tbpRetenciones.Name = "tbpRetenciones"
        Me.tbpRetenciones.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpRetenciones.Size = New System.Drawing.Size(770, 614)
        Me.tbpRetenciones.TabIndex = 0
        Me.tbpRetenciones.Text = "Retenciones"
        Me.tbpRetenciones.UseVisualStyleBackColor = True
        '
        'gbxComprobantes
        '
        Me.gbxComprobantes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbxComprobantes.Controls.Add(Me.dgvRetenciones)
        Me.gbxComprobantes.Location = New System.Drawing.Point(6, 46)
        Me.gbxComprobantes.Name = "gbxComprobantes"
        Me.gbxComprobantes.Size = New System.Drawing.Size(757, 562)
        Me.gbxComprobantes.TabIndex = 0
        Me.gbxComprobantes.TabStop = False
        Me.gbxComprobantes.Text = "Comprobantes"
        '
        'dgvRetenciones
        '
        Me.dgvRetenciones.AllowUserToAddRows = False
        Me.dgvRetenciones.AllowUserToDeleteRows = False
        Me.dgvRetenciones.AllowUserToOrderColumns = True
        Me.dgvRetenciones.AllowUserToResizeRows = False
        Me.dgvRetenciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvRetenciones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvRetenciones.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colFecha, Me.colMarcado, Me.colNombreRetencion, Me.colComprobante, Me.colCliente, Me.colRetenido, Me.colImporteNeto, Me.colMarcada})
        Me.dgvRetenciones.ContextMenuStrip = Me.cmsRetenciones
        Me.dgvRetenciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvRetenciones.Location = New System.Drawing.Point(3, 16)
        Me.dgvRetenciones.Name = "dgvRetenciones"
        Me.dgvRetenciones.ReadOnly = True
        Me.dgvRetenciones.RowHeadersVisible = False
        Me.dgvRetenciones.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvRetenciones.Size = New System.Drawing.Size(751, 543)
        Me.dgvRetenciones.TabIndex = 0
        '
        'cmsRetenciones
        '
        Me.cmsRetenciones.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnMarcar})
        Me.cmsRetenciones.Name = "cmsFactura"
        Me.cmsRetenciones.Size = New System.Drawing.Size(153, 48)
        '
        'btnMarcar
        '
        Me.btnMarcar.Image = CType(resources.GetObject("btnMarcar.Image"), System.Drawing.Image)
        Me.btnMarcar.Name = "btnMarcar"
        Me.btnMarcar.Size = New System.Drawing.Size(152, 22)
        Me.btnMarcar.Text = "Marcar"
        '
        'gbxRangoDesdeHasta
        '
        Me.gbxRangoDesdeHasta.Controls.Add(Me.cbxSucursales)
        Me.gbxRangoDesdeHasta.Controls.Add(Me.lblFechaHasta)
        Me.gbxRangoDesdeHasta.Controls.Add(Me.dtpHasta)
        Me.gbxRangoDesdeHasta.Controls.Add(Me.dtpDesde)
        Me.gbxRangoDesdeHasta.Controls.Add(Me.lblFechaDesde)
        Me.gbxRangoDesdeHasta.Controls.Add(Me.btnBuscarRetenciones)
        Me.gbxRangoDesdeHasta.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.gbxRangoDesdeHasta.Location = New System.Drawing.Point(3, 0)
        Me.gbxRangoDesdeHasta.Name = "gbxRangoDesdeHasta"
        Me.gbxRangoDesdeHasta.Size = New System.Drawing.Size(547, 40)
        Me.gbxRangoDesdeHasta.TabIndex = 0
        Me.gbxRangoDesdeHasta.TabStop = False
        Me.gbxRangoDesdeHasta.Text = "Buscar"
        '
        'cbxSucursales
        '
        Me.cbxSucursales.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSucursales.DropDownWidth = 200
        Me.cbxSucursales.FormattingEnabled = True
        Me.cbxSucursales.Location = New System.Drawing.Point(319, 12)
        Me.cbxSucursales.Name = "cbxSucursales"
        Me.cbxSucursales.Size = New System.Drawing.Size(191, 21)
        Me.cbxSucursales.TabIndex = 182
        '
        'lblFechaHasta
        '
        Me.lblFechaHasta.AutoSize = True
        Me.lblFechaHasta.ForeColor = System.Drawing.Color.Black
        Me.lblFechaHasta.Location = New System.Drawing.Point(174, 16)
        Me.lblFechaHasta.Name = "lblFechaHasta"
        Me.lblFechaHasta.Size = New System.Drawing.Size(39, 13)
        Me.lblFechaHasta.TabIndex = 178
        Me.lblFechaHasta.Text = "Hasta"
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHasta.Location = New System.Drawing.Point(215, 12)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(98, 21)
        Me.dtpHasta.TabIndex = 177
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesde.Location = New System.Drawing.Point(70, 12)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(98, 21)
        Me.dtpDesde.TabIndex = 175
        '
        'lblFechaDesde
        '
        Me.lblFechaDesde.AutoSize = True
        Me.lblFechaDesde.ForeColor = System.Drawing.Color.Black
        Me.lblFechaDesde.Location = New System.Drawing.Point(26, 16)
        Me.lblFechaDesde.Name = "lblFechaDesde"
        Me.lblFechaDesde.Size = New System.Drawing.Size(43, 13)
        Me.lblFechaDesde.TabIndex = 176
        Me.lblFechaDesde.Text = "Desde"
        '
        'btnBuscarRetenciones
        '
        Me.btnBuscarRetenciones.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarRetenciones.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarRetenciones.Image = CType(resources.GetObject("btnBuscarRetenciones.Image"), System.Drawing.Image)
        Me.btnBuscarRetenciones.Location = New System.Drawing.Point(516, 10)
        Me.btnBuscarRetenciones.Name = "btnBuscarRetenciones"
        Me.btnBuscarRetenciones.Size = New System.Drawing.Size(25, 25)
        Me.btnBuscarRetenciones.TabIndex = 174
        Me.btnBuscarRetenciones.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBuscarRetenciones.UseVisualStyleBackColor = True
        '
        'tbcRetenciones
        '
        Me.tbcRetenciones.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tbcRetenciones.Controls.Add(Me.tbpRetenciones)
        Me.tbcRetenciones.Location = New System.Drawing.Point(2, 3)
        Me.tbcRetenciones.MinimumSize = New System.Drawing.Size(778, 456)
        Me.tbcRetenciones.Name = "tbcRetenciones"
        Me.tbcRetenciones.SelectedIndex = 0
        Me.tbcRetenciones.Size = New System.Drawing.Size(778, 640)
        Me.tbcRetenciones.TabIndex = 0
        '
        'colFecha
        '
        Me.colFecha.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colFecha.DataPropertyName = "fecha"
        DataGridViewCellStyle1.Format = "d"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.colFecha.DefaultCellStyle = DataGridViewCellStyle1
        Me.colFecha.HeaderText = "Fecha"
        Me.colFecha.Name = "colFecha"
        Me.colFecha.ReadOnly = True
        Me.colFecha.Width = 62
        '
        'colMarcado
        '
        Me.colMarcado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colMarcado.DataPropertyName = "nro_retencion"
        Me.colMarcado.HeaderText = "Nro.Retención"
        Me.colMarcado.Name = "colMarcado"
        Me.colMarcado.ReadOnly = True
        Me.colMarcado.Width = 101
        '
        'colNombreRetencion
        '
        Me.colNombreRetencion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colNombreRetencion.DataPropertyName = "v_RetencionNombre"
        Me.colNombreRetencion.HeaderText = "Nombre"
        Me.colNombreRetencion.Name = "colNombreRetencion"
        Me.colNombreRetencion.ReadOnly = True
        Me.colNombreRetencion.Width = 69
        '
        'colComprobante
        '
        Me.colComprobante.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colComprobante.DataPropertyName = "v_Comprobante"
        Me.colComprobante.HeaderText = "Comprobante"
        Me.colComprobante.Name = "colComprobante"
        Me.colComprobante.ReadOnly = True
        Me.colComprobante.ToolTipText = "Factura o Recibo"
        Me.colComprobante.Width = 95
        '
        'colCliente
        '
        Me.colCliente.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCliente.DataPropertyName = "v_Cliente"
        Me.colCliente.HeaderText = "Cliente"
        Me.colCliente.Name = "colCliente"
        Me.colCliente.ReadOnly = True
        Me.colCliente.Width = 64
        '
        'colRetenido
        '
        Me.colRetenido.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colRetenido.DataPropertyName = "importe_retenido"
        DataGridViewCellStyle2.Format = "C2"
        DataGridViewCellStyle2.NullValue = "0"
        Me.colRetenido.DefaultCellStyle = DataGridViewCellStyle2
        Me.colRetenido.HeaderText = "Retenido"
        Me.colRetenido.Name = "colRetenido"
        Me.colRetenido.ReadOnly = True
        Me.colRetenido.Width = 75
        '
        'colImporteNeto
        '
        Me.colImporteNeto.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImporteNeto.DataPropertyName = "importe_neto"
        DataGridViewCellStyle3.Format = "C2"
        DataGridViewCellStyle3.NullValue = Nothing
        Me.colImporteNeto.DefaultCellStyle = DataGridViewCellStyle3
        Me.colImporteNeto.HeaderText = "Neto"
        Me.colImporteNeto.Name = "colImporteNeto"
        Me.colImporteNeto.ReadOnly = True
        Me.colImporteNeto.Width = 55
        '
        'colMarcada
        '
        Me.colMarcada.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colMarcada.DataPropertyName = "v_Marcado"
        Me.colMarcada.HeaderText = "Marcado"
        Me.colMarcada.Name = "colMarcada"
        Me.colMarcada.ReadOnly = True
        Me.colMarcada.Width = 74
        '
        'FrmRetencionesMostrar
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(784, 646)
        Me.Controls.Add(Me.tbcRetenciones)
        Me.KeyPreview = True
        Me.Name = "FrmRetencionesMostrar"
        Me.Text = "Gestión Facturas de compras"
        Me.tbpRetenciones.ResumeLayout(False)
        Me.gbxComprobantes.ResumeLayout(False)
        CType(Me.dgvRetenciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsRetenciones.ResumeLayout(False)
        Me.gbxRangoDesdeHasta.ResumeLayout(False)
        Me.gbxRangoDesdeHasta.PerformLayout()
        Me.tbcRetenciones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbxRangoDesdeHasta As System.Windows.Forms.GroupBox
    Friend WithEvents tbcRetenciones As System.Windows.Forms.TabControl
    Friend WithEvents dgvRetenciones As System.Windows.Forms.DataGridView
    Friend WithEvents gbxComprobantes As System.Windows.Forms.GroupBox
    Friend WithEvents lblFechaHasta As System.Windows.Forms.Label
    Friend WithEvents dtpHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblFechaDesde As System.Windows.Forms.Label
    Friend WithEvents btnBuscarRetenciones As System.Windows.Forms.Button
    Public WithEvents tbpRetenciones As System.Windows.Forms.TabPage
    Friend WithEvents cmsRetenciones As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cbxSucursales As System.Windows.Forms.ComboBox
    Friend WithEvents btnMarcar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colFecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMarcado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colNombreRetencion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComprobante As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRetenido As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colImporteNeto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMarcada As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
