<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFECompConsultar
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFECompConsultar))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.cbxPuntoVenta = New System.Windows.Forms.ComboBox()
        Me.btnConsultar = New System.Windows.Forms.Button()
        Me.txtNroDesde = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNroHasta = New System.Windows.Forms.TextBox()
        Me.dgvFacturas = New System.Windows.Forms.DataGridView()
        Me.colDocNro = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCae = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColCbteTipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPtoVta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CbteDesde = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCbteFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpTotConc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpIva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpNeto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpOpEx = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpTrib = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsFacturasAfip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnExportarExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnInsertarFE = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnActualizarFE = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCopiar = New System.Windows.Forms.ToolStripMenuItem()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.cbxTipoComprobante = New System.Windows.Forms.ComboBox()
        Me.lblCantNoBD = New System.Windows.Forms.Label()
        CType(Me.dgvFacturas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsFacturasAfip.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cbxPuntoVenta
        '
        Me.cbxPuntoVenta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPuntoVenta.FormattingEnabled = True
        Me.cbxPuntoVenta.Location = New System.Drawing.Point(12, 12)
        Me.cbxPuntoVenta.Name = "cbxPuntoVenta"
        Me.cbxPuntoVenta.Size = New System.Drawing.Size(185, 21)
        Me.cbxPuntoVenta.TabIndex = 19
        '
        'btnConsultar
        '
        Me.btnConsultar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConsultar.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConsultar.ForeColor = System.Drawing.Color.Black
        Me.btnConsultar.Image = CType(resources.GetObject("btnConsultar.Image"), System.Drawing.Image)
        Me.btnConsultar.Location = New System.Drawing.Point(733, 8)
        Me.btnConsultar.Name = "btnConsultar"
        Me.btnConsultar.Size = New System.Drawing.Size(92, 24)
        Me.btnConsultar.TabIndex = 21
        Me.btnConsultar.Text = "Consultar"
        Me.btnConsultar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnConsultar.UseVisualStyleBackColor = True
        '
        'txtNroDesde
        '
        Me.txtNroDesde.Location = New System.Drawing.Point(474, 12)
        Me.txtNroDesde.Name = "txtNroDesde"
        Me.txtNroDesde.Size = New System.Drawing.Size(100, 20)
        Me.txtNroDesde.TabIndex = 22
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(587, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Hasta"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(427, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Desde:"
        '
        'txtNroHasta
        '
        Me.txtNroHasta.Location = New System.Drawing.Point(628, 12)
        Me.txtNroHasta.Name = "txtNroHasta"
        Me.txtNroHasta.Size = New System.Drawing.Size(100, 20)
        Me.txtNroHasta.TabIndex = 25
        '
        'dgvFacturas
        '
        Me.dgvFacturas.AllowUserToAddRows = False
        Me.dgvFacturas.AllowUserToDeleteRows = False
        Me.dgvFacturas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvFacturas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvFacturas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFacturas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDocNro, Me.colCliente, Me.colCae, Me.ColCbteTipo, Me.colPtoVta, Me.CbteDesde, Me.colCbteFecha, Me.colImpTotal, Me.colImpTotConc, Me.colImpIva, Me.colImpNeto, Me.colImpOpEx, Me.colImpTrib})
        Me.dgvFacturas.ContextMenuStrip = Me.cmsFacturasAfip
        Me.dgvFacturas.Location = New System.Drawing.Point(12, 39)
        Me.dgvFacturas.MultiSelect = False
        Me.dgvFacturas.Name = "dgvFacturas"
        Me.dgvFacturas.ReadOnly = True
        Me.dgvFacturas.RowHeadersVisible = False
        Me.dgvFacturas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvFacturas.Size = New System.Drawing.Size(865, 523)
        Me.dgvFacturas.TabIndex = 26
        '
        'colDocNro
        '
        Me.colDocNro.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colDocNro.DataPropertyName = "DocNro"
        Me.colDocNro.HeaderText = "Doc. Nro."
        Me.colDocNro.Name = "colDocNro"
        Me.colDocNro.ReadOnly = True
        Me.colDocNro.Width = 78
        '
        'colCliente
        '
        Me.colCliente.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCliente.DataPropertyName = "vClientes"
        Me.colCliente.HeaderText = "Cliente"
        Me.colCliente.Name = "colCliente"
        Me.colCliente.ReadOnly = True
        Me.colCliente.Width = 64
        '
        'colCae
        '
        Me.colCae.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCae.DataPropertyName = "CodAutorizacion"
        Me.colCae.HeaderText = "CAE"
        Me.colCae.Name = "colCae"
        Me.colCae.ReadOnly = True
        Me.colCae.Width = 53
        '
        'ColCbteTipo
        '
        Me.ColCbteTipo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ColCbteTipo.DataPropertyName = "CbteTipo"
        Me.ColCbteTipo.HeaderText = "Cbte Tipo"
        Me.ColCbteTipo.Name = "ColCbteTipo"
        Me.ColCbteTipo.ReadOnly = True
        Me.ColCbteTipo.Width = 78
        '
        'colPtoVta
        '
        Me.colPtoVta.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colPtoVta.DataPropertyName = "PtoVta"
        Me.colPtoVta.HeaderText = "Pto Vta"
        Me.colPtoVta.Name = "colPtoVta"
        Me.colPtoVta.ReadOnly = True
        Me.colPtoVta.Width = 67
        '
        'CbteDesde
        '
        Me.CbteDesde.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.CbteDesde.DataPropertyName = "v_CbteDesde"
        Me.CbteDesde.HeaderText = "Cbte. Nro."
        Me.CbteDesde.Name = "CbteDesde"
        Me.CbteDesde.ReadOnly = True
        Me.CbteDesde.Width = 80
        '
        'colCbteFecha
        '
        Me.colCbteFecha.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCbteFecha.DataPropertyName = "v_CbteFch"
        Me.colCbteFecha.HeaderText = "Fecha"
        Me.colCbteFecha.Name = "colCbteFecha"
        Me.colCbteFecha.ReadOnly = True
        Me.colCbteFecha.Width = 62
        '
        'colImpTotal
        '
        Me.colImpTotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImpTotal.DataPropertyName = "ImpTotal"
        DataGridViewCellStyle1.Format = "C2"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.colImpTotal.DefaultCellStyle = DataGridViewCellStyle1
        Me.colImpTotal.HeaderText = "Importe Total"
        Me.colImpTotal.Name = "colImpTotal"
        Me.colImpTotal.ReadOnly = True
        Me.colImpTotal.Width = 94
        '
        'colImpTotConc
        '
        Me.colImpTotConc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImpTotConc.DataPropertyName = "ImpTotConc"
        DataGridViewCellStyle2.Format = "C2"
        Me.colImpTotConc.DefaultCellStyle = DataGridViewCellStyle2
        Me.colImpTotConc.HeaderText = "Importe Conc."
        Me.colImpTotConc.Name = "colImpTotConc"
        Me.colImpTotConc.ReadOnly = True
        Me.colImpTotConc.Width = 98
        '
        'colImpIva
        '
        Me.colImpIva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImpIva.DataPropertyName = "ImpIva"
        DataGridViewCellStyle3.Format = "C2"
        Me.colImpIva.DefaultCellStyle = DataGridViewCellStyle3
        Me.colImpIva.HeaderText = "Imp. Iva"
        Me.colImpIva.Name = "colImpIva"
        Me.colImpIva.ReadOnly = True
        Me.colImpIva.Width = 70
        '
        'colImpNeto
        '
        Me.colImpNeto.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImpNeto.DataPropertyName = "ImpNeto"
        DataGridViewCellStyle4.Format = "C2"
        Me.colImpNeto.DefaultCellStyle = DataGridViewCellStyle4
        Me.colImpNeto.HeaderText = "Imp. Neto"
        Me.colImpNeto.Name = "colImpNeto"
        Me.colImpNeto.ReadOnly = True
        Me.colImpNeto.Width = 78
        '
        'colImpOpEx
        '
        Me.colImpOpEx.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImpOpEx.DataPropertyName = "ImpOpEx"
        DataGridViewCellStyle5.Format = "C2"
        Me.colImpOpEx.DefaultCellStyle = DataGridViewCellStyle5
        Me.colImpOpEx.HeaderText = "Imp. Op. Ex."
        Me.colImpOpEx.Name = "colImpOpEx"
        Me.colImpOpEx.ReadOnly = True
        Me.colImpOpEx.Width = 90
        '
        'colImpTrib
        '
        Me.colImpTrib.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImpTrib.DataPropertyName = "ImpTrib"
        DataGridViewCellStyle6.Format = "C2"
        Me.colImpTrib.DefaultCellStyle = DataGridViewCellStyle6
        Me.colImpTrib.HeaderText = "Imp. Trib."
        Me.colImpTrib.Name = "colImpTrib"
        Me.colImpTrib.ReadOnly = True
        Me.colImpTrib.Width = 76
        '
        'cmsFacturasAfip
        '
        Me.cmsFacturasAfip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsFacturasAfip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnExportarExcel, Me.btnInsertarFE, Me.btnActualizarFE, Me.btnCopiar})
        Me.cmsFacturasAfip.Name = "cmsFacturasAfip"
        Me.cmsFacturasAfip.Size = New System.Drawing.Size(251, 130)
        '
        'btnExportarExcel
        '
        Me.btnExportarExcel.Image = CType(resources.GetObject("btnExportarExcel.Image"), System.Drawing.Image)
        Me.btnExportarExcel.Name = "btnExportarExcel"
        Me.btnExportarExcel.Size = New System.Drawing.Size(250, 26)
        Me.btnExportarExcel.Text = "Exportar Excel"
        '
        'btnInsertarFE
        '
        Me.btnInsertarFE.Name = "btnInsertarFE"
        Me.btnInsertarFE.Size = New System.Drawing.Size(250, 26)
        Me.btnInsertarFE.Text = "Insertar FE en BD"
        '
        'btnActualizarFE
        '
        Me.btnActualizarFE.Name = "btnActualizarFE"
        Me.btnActualizarFE.Size = New System.Drawing.Size(250, 26)
        Me.btnActualizarFE.Text = "Actualizar FE en factura Existente"
        Me.btnActualizarFE.Visible = False
        '
        'btnCopiar
        '
        Me.btnCopiar.Name = "btnCopiar"
        Me.btnCopiar.Size = New System.Drawing.Size(250, 26)
        Me.btnCopiar.Text = "Copiar Valor Celda"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'cbxTipoComprobante
        '
        Me.cbxTipoComprobante.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipoComprobante.FormattingEnabled = True
        Me.cbxTipoComprobante.Location = New System.Drawing.Point(203, 11)
        Me.cbxTipoComprobante.Name = "cbxTipoComprobante"
        Me.cbxTipoComprobante.Size = New System.Drawing.Size(218, 21)
        Me.cbxTipoComprobante.TabIndex = 31
        '
        'lblCantNoBD
        '
        Me.lblCantNoBD.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCantNoBD.AutoSize = True
        Me.lblCantNoBD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCantNoBD.ForeColor = System.Drawing.Color.Red
        Me.lblCantNoBD.Location = New System.Drawing.Point(12, 568)
        Me.lblCantNoBD.Name = "lblCantNoBD"
        Me.lblCantNoBD.Size = New System.Drawing.Size(43, 16)
        Me.lblCantNoBD.TabIndex = 33
        Me.lblCantNoBD.Text = "# 100"
        Me.lblCantNoBD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FrmFECompConsultar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(882, 593)
        Me.Controls.Add(Me.lblCantNoBD)
        Me.Controls.Add(Me.cbxTipoComprobante)
        Me.Controls.Add(Me.dgvFacturas)
        Me.Controls.Add(Me.txtNroHasta)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtNroDesde)
        Me.Controls.Add(Me.btnConsultar)
        Me.Controls.Add(Me.cbxPuntoVenta)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(898, 632)
        Me.Name = "FrmFECompConsultar"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Consultar Comprobantes Afip Web Service"
        CType(Me.dgvFacturas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsFacturasAfip.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
