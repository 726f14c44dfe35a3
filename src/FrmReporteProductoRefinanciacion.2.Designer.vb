<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmReporteProductoRefinanciacion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmReporteProductoRefinanciacion))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.btnConsultar = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dgvFacturas = New System.Windows.Forms.DataGridView()
        Me.cmsComision = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificarComision = New System.Windows.Forms.ToolStripMenuItem()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.cbxVendedores = New System.Windows.Forms.ComboBox()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.btnExportar = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnlFiltros = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbxCategoria = New System.Windows.Forms.ComboBox()
        Me.btnExportarPDF = New System.Windows.Forms.Button()
        Me.lblTotalFacturado = New System.Windows.Forms.Label()
        Me.lblTotalComision = New System.Windows.Forms.Label()
        Me.factura_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.forma_pago_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pago_nombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vComprobante = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vFormaPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.v_TotalFactura = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vVendedor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vPorcComision = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vValorComision = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgvFacturas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsComision.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFiltros.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnConsultar
        '
        Me.btnConsultar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConsultar.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConsultar.ForeColor = System.Drawing.Color.Black
        Me.btnConsultar.Image = CType(resources.GetObject("btnConsultar.Image"), System.Drawing.Image)
        Me.btnConsultar.Location = New System.Drawing.Point(668, 17)
        Me.btnConsultar.Name = "btnConsultar"
        Me.btnConsultar.Size = New System.Drawing.Size(92, 24)
        Me.btnConsultar.TabIndex = 21
        Me.btnConsultar.Text = "Consultar"
        Me.btnConsultar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnConsultar.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Hasta:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Desde:"
        '
        'dgvFacturas
        '
        Me.dgvFacturas.AllowUserToAddRows = False
        Me.dgvFacturas.AllowUserToDeleteRows = False
        Me.dgvFacturas.AllowUserToOrderColumns = True
        Me.dgvFacturas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgvFacturas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvFacturas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFacturas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.factura_id, Me.forma_pago_id, Me.pago_nombre, Me.vFecha, Me.vComprobante, Me.vCliente, Me.vFormaPago, Me.v_TotalFactura, Me.vVendedor, Me.vPorcComision, Me.vValorComision})
        Me.dgvFacturas.ContextMenuStrip = Me.cmsComision
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvFacturas.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvFacturas.Location = New System.Drawing.Point(5, 67)
        Me.dgvFacturas.MultiSelect = False
        Me.dgvFacturas.Name = "dgvFacturas"
        Me.dgvFacturas.ReadOnly = True
        Me.dgvFacturas.RowHeadersVisible = False
        Me.dgvFacturas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvFacturas.Size = New System.Drawing.Size(774, 448)
        Me.dgvFacturas.TabIndex = 26
        '
        'cmsComision
        '
        Me.cmsComision.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificarComision})
        Me.cmsComision.Name = "cmsComision"
        Me.cmsComision.Size = New System.Drawing.Size(180, 26)
        '
        'btnModificarComision
        '
        Me.btnModificarComision.Name = "btnModificarComision"
        Me.btnModificarComision.Size = New System.Drawing.Size(179, 22)
        Me.btnModificarComision.Text = "Modificar Comisión"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'cbxVendedores
        '
        Me.cbxVendedores.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxVendedores.FormattingEnabled = True
        Me.cbxVendedores.Location = New System.Drawing.Point(240, 31)
        Me.cbxVendedores.Name = "cbxVendedores"
        Me.cbxVendedores.Size = New System.Drawing.Size(283, 21)
        Me.cbxVendedores.TabIndex = 31
        Me.cbxVendedores.Visible = False
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesde.Location = New System.Drawing.Point(59, 5)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(82, 20)
        Me.dtpDesde.TabIndex = 34
        Me.dtpDesde.Value = New Date(2024, 10, 8, 0, 0, 0, 0)
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHasta.Location = New System.Drawing.Point(59, 31)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(82, 20)
        Me.dtpHasta.TabIndex = 35
        Me.dtpHasta.Value = New Date(2024, 10, 8, 0, 0, 0, 0)
        '
        'btnExportar
        '
        Me.btnExportar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportar.Image = CType(resources.GetObject("btnExportar.Image"), System.Drawing.Image)
        Me.btnExportar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportar.Location = New System.Drawing.Point(701, 521)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(78, 30)
        Me.btnExportar.TabIndex = 36
        Me.btnExportar.Text = "Exportar"
        Me.btnExportar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnExportar.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(177, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 13)
        Me.Label3.TabIndex = 37
        Me.Label3.Text = "Categoría:"
        '
        'pnlFiltros
        '
        Me.pnlFiltros.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFiltros.Controls.Add(Me.btnConsultar)
        Me.pnlFiltros.Controls.Add(Me.Label2)
        Me.pnlFiltros.Controls.Add(Me.dtpDesde)
        Me.pnlFiltros.Controls.Add(Me.Label1)
        Me.pnlFiltros.Controls.Add(Me.Label4)
        Me.pnlFiltros.Controls.Add(Me.Label3)
        Me.pnlFiltros.Controls.Add(Me.cbxCategoria)
        Me.pnlFiltros.Controls.Add(Me.cbxVendedores)
        Me.pnlFiltros.Controls.Add(Me.dtpHasta)
        Me.pnlFiltros.Location = New System.Drawing.Point(2, 1)
        Me.pnlFiltros.Name = "pnlFiltros"
        Me.pnlFiltros.Size = New System.Drawing.Size(781, 60)
        Me.pnlFiltros.TabIndex = 40
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(167, 35)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(67, 13)
        Me.Label4.TabIndex = 37
        Me.Label4.Text = "Vendedores:"
        '
        'cbxCategoria
        '
        Me.cbxCategoria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCategoria.FormattingEnabled = True
        Me.cbxCategoria.Location = New System.Drawing.Point(240, 5)
        Me.cbxCategoria.Name = "cbxCategoria"
        Me.cbxCategoria.Size = New System.Drawing.Size(283, 21)
        Me.cbxCategoria.TabIndex = 31
        Me.cbxCategoria.Visible = False
        '
        'btnExportarPDF
        '
        Me.btnExportarPDF.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportarPDF.Image = CType(resources.GetObject("btnExportarPDF.Image"), System.Drawing.Image)
        Me.btnExportarPDF.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExportarPDF.Location = New System.Drawing.Point(599, 521)
        Me.btnExportarPDF.Name = "btnExportarPDF"
        Me.btnExportarPDF.Size = New System.Drawing.Size(96, 30)
        Me.btnExportarPDF.TabIndex = 41
        Me.btnExportarPDF.Text = "Exportar PDF"
        Me.btnExportarPDF.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnExportarPDF.UseVisualStyleBackColor = True
        '
        'lblTotalFacturado
        '
        Me.lblTotalFacturado.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotalFacturado.AutoSize = True
        Me.lblTotalFacturado.Location = New System.Drawing.Point(11, 523)
        Me.lblTotalFacturado.Name = "lblTotalFacturado"
        Me.lblTotalFacturado.Size = New System.Drawing.Size(85, 13)
        Me.lblTotalFacturado.TabIndex = 42
        Me.lblTotalFacturado.Text = "Total Facturado:"
        '
        'lblTotalComision
        '
        Me.lblTotalComision.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotalComision.AutoSize = True
        Me.lblTotalComision.Location = New System.Drawing.Point(11, 543)
        Me.lblTotalComision.Name = "lblTotalComision"
        Me.lblTotalComision.Size = New System.Drawing.Size(79, 13)
        Me.lblTotalComision.TabIndex = 43
        Me.lblTotalComision.Text = "Total Comisión:"
        '
        'factura_id
        '
        Me.factura_id.DataPropertyName = "factura_id"
        Me.factura_id.HeaderText = "factura_id"
        Me.factura_id.Name = "factura_id"
        Me.factura_id.ReadOnly = True
        Me.factura_id.Visible = False
        '
        'forma_pago_id
        '
        Me.forma_pago_id.DataPropertyName = "forma_pago_id"
        Me.forma_pago_id.HeaderText = "forma_pago_id"
        Me.forma_pago_id.Name = "forma_pago_id"
        Me.forma_pago_id.ReadOnly = True
        Me.forma_pago_id.Visible = False
        '
        'pago_nombre
        '
        Me.pago_nombre.DataPropertyName = "pago_nombre"
        Me.pago_nombre.HeaderText = "pago_nombre"
        Me.pago_nombre.Name = "pago_nombre"
        Me.pago_nombre.ReadOnly = True
        Me.pago_nombre.Visible = False
        '
        'vFecha
        '
        Me.vFecha.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.vFecha.DataPropertyName = "vFecha"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.vFecha.DefaultCellStyle = DataGridViewCellStyle2
        Me.vFecha.HeaderText = "Fecha"
        Me.vFecha.Name = "vFecha"
        Me.vFecha.ReadOnly = True
        Me.vFecha.Width = 62
        '
        'vComprobante
        '
        Me.vComprobante.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.vComprobante.DataPropertyName = "vComprobante"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.NullValue = Nothing
        Me.vComprobante.DefaultCellStyle = DataGridViewCellStyle3
        Me.vComprobante.HeaderText = "Comprobante"
        Me.vComprobante.Name = "vComprobante"
        Me.vComprobante.ReadOnly = True
        Me.vComprobante.Width = 95
        '
        'vCliente
        '
        Me.vCliente.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.vCliente.DataPropertyName = "vCliente"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.NullValue = Nothing
        Me.vCliente.DefaultCellStyle = DataGridViewCellStyle4
        Me.vCliente.HeaderText = "Cliente"
        Me.vCliente.Name = "vCliente"
        Me.vCliente.ReadOnly = True
        Me.vCliente.Width = 64
        '
        'vFormaPago
        '
        Me.vFormaPago.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.vFormaPago.DataPropertyName = "vFormaPago"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.vFormaPago.DefaultCellStyle = DataGridViewCellStyle5
        Me.vFormaPago.HeaderText = "Forma de Pago"
        Me.vFormaPago.Name = "vFormaPago"
        Me.vFormaPago.ReadOnly = True
        Me.vFormaPago.Width = 73
        '
        'v_TotalFactura
        '
        Me.v_TotalFactura.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.v_TotalFactura.DataPropertyName = "v_TotalFactura"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Format = "N2"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.v_TotalFactura.DefaultCellStyle = DataGridViewCellStyle6
        Me.v_TotalFactura.HeaderText = "Total"
        Me.v_TotalFactura.Name = "v_TotalFactura"
        Me.v_TotalFactura.ReadOnly = True
        Me.v_TotalFactura.Width = 56
        '
        'vVendedor
        '
        Me.vVendedor.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.vVendedor.DataPropertyName = "vVendedor"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        Me.vVendedor.DefaultCellStyle = DataGridViewCellStyle7
        Me.vVendedor.HeaderText = "Vendedor"
        Me.vVendedor.Name = "vVendedor"
        Me.vVendedor.ReadOnly = True
        Me.vVendedor.Width = 78
        '
        'vPorcComision
        '
        Me.vPorcComision.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.vPorcComision.DataPropertyName = "vPorcComision"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle8.NullValue = Nothing
        Me.vPorcComision.DefaultCellStyle = DataGridViewCellStyle8
        Me.vPorcComision.HeaderText = "% Comisión"
        Me.vPorcComision.Name = "vPorcComision"
        Me.vPorcComision.ReadOnly = True
        Me.vPorcComision.Width = 78
        '
        'vValorComision
        '
        Me.vValorComision.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.vValorComision.DataPropertyName = "vValorComision"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle9.Format = "N2"
        DataGridViewCellStyle9.NullValue = Nothing
        Me.vValorComision.DefaultCellStyle = DataGridViewCellStyle9
        Me.vValorComision.HeaderText = "Valor Comisión"
        Me.vValorComision.Name = "vValorComision"
        Me.vValorComision.ReadOnly = True
        Me.vValorComision.Width = 93
        '
        'FrmReporteProductoRefinanciacion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.lblTotalComision)
        Me.Controls.Add(Me.lblTotalFacturado)
        Me.Controls.Add(Me.btnExportarPDF)
        Me.Controls.Add(Me.pnlFiltros)
        Me.Controls.Add(Me.btnExportar)
        Me.Controls.Add(Me.dgvFacturas)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(800, 600)
        Me.Name = "FrmReporteProductoRefinanciacion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Análisis de Cobertura"
        CType(Me.dgvFacturas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsComision.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFiltros.ResumeLayout(False)
        Me.pnlFiltros.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
