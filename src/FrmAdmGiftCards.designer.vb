<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmAdmGiftCards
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
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.gbxFiltros = New System.Windows.Forms.GroupBox()
        Me.lblDesde = New System.Windows.Forms.Label()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.lblHasta = New System.Windows.Forms.Label()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.lblCodigo = New System.Windows.Forms.Label()
        Me.txtCodigo = New System.Windows.Forms.TextBox()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.cbxEstado = New System.Windows.Forms.ComboBox()
        Me.chkSoloConSaldo = New System.Windows.Forms.CheckBox()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.spcDetalle = New System.Windows.Forms.SplitContainer()
        Me.dgvGiftCards = New System.Windows.Forms.DataGridView()
        Me.colCodigo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSaldo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComprador = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComprobante = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSucursal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbxMovimientos = New System.Windows.Forms.GroupBox()
        Me.dgvMovimientos = New System.Windows.Forms.DataGridView()
        Me.colMovFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMovTipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMovImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMovSaldo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMovComprobante = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMovCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMovUsuario = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMovObs = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblTotales = New System.Windows.Forms.Label()
        Me.btnImprimir = New System.Windows.Forms.Button()
        Me.btnAnular = New System.Windows.Forms.Button()
        Me.btnExportar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.gbxFiltros.SuspendLayout()
        CType(Me.spcDetalle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcDetalle.Panel1.SuspendLayout()
        Me.spcDetalle.Panel2.SuspendLayout()
        Me.spcDetalle.SuspendLayout()
        CType(Me.dgvGiftCards, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxMovimientos.SuspendLayout()
        CType(Me.dgvMovimientos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbxFiltros
        '
        Me.gbxFiltros.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxFiltros.Controls.Add(Me.btnBuscar)
        Me.gbxFiltros.Controls.Add(Me.chkSoloConSaldo)
        Me.gbxFiltros.Controls.Add(Me.cbxEstado)
        Me.gbxFiltros.Controls.Add(Me.lblEstado)
        Me.gbxFiltros.Controls.Add(Me.txtCodigo)
        Me.gbxFiltros.Controls.Add(Me.lblCodigo)
        Me.gbxFiltros.Controls.Add(Me.dtpHasta)
        Me.gbxFiltros.Controls.Add(Me.lblHasta)
        Me.gbxFiltros.Controls.Add(Me.dtpDesde)
        Me.gbxFiltros.Controls.Add(Me.lblDesde)
        Me.gbxFiltros.Location = New System.Drawing.Point(12, 12)
        Me.gbxFiltros.Name = "gbxFiltros"
        Me.gbxFiltros.Size = New System.Drawing.Size(940, 62)
        Me.gbxFiltros.TabIndex = 0
        Me.gbxFiltros.TabStop = False
        Me.gbxFiltros.Text = "Filtros"
        '
        'lblDesde
        '
        Me.lblDesde.AutoSize = True
        Me.lblDesde.Location = New System.Drawing.Point(12, 28)
        Me.lblDesde.Name = "lblDesde"
        Me.lblDesde.Size = New System.Drawing.Size(41, 13)
        Me.lblDesde.TabIndex = 0
        Me.lblDesde.Text = "Desde:"
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesde.Location = New System.Drawing.Point(57, 24)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(98, 21)
        Me.dtpDesde.TabIndex = 1
        '
        'lblHasta
        '
        Me.lblHasta.AutoSize = True
        Me.lblHasta.Location = New System.Drawing.Point(166, 28)
        Me.lblHasta.Name = "lblHasta"
        Me.lblHasta.Size = New System.Drawing.Size(38, 13)
        Me.lblHasta.TabIndex = 2
        Me.lblHasta.Text = "Hasta:"
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHasta.Location = New System.Drawing.Point(207, 24)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(98, 21)
        Me.dtpHasta.TabIndex = 3
        '
        'lblCodigo
        '
        Me.lblCodigo.AutoSize = True
        Me.lblCodigo.Location = New System.Drawing.Point(320, 28)
        Me.lblCodigo.Name = "lblCodigo"
        Me.lblCodigo.Size = New System.Drawing.Size(46, 13)
        Me.lblCodigo.TabIndex = 4
        Me.lblCodigo.Text = "Código:"
        '
        'txtCodigo
        '
        Me.txtCodigo.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCodigo.Location = New System.Drawing.Point(370, 24)
        Me.txtCodigo.Name = "txtCodigo"
        Me.txtCodigo.Size = New System.Drawing.Size(110, 21)
        Me.txtCodigo.TabIndex = 5
        '
        'lblEstado
        '
        Me.lblEstado.AutoSize = True
        Me.lblEstado.Location = New System.Drawing.Point(495, 28)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(44, 13)
        Me.lblEstado.TabIndex = 6
        Me.lblEstado.Text = "Estado:"
        '
        'cbxEstado
        '
        Me.cbxEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxEstado.FormattingEnabled = True
        Me.cbxEstado.Location = New System.Drawing.Point(543, 24)
        Me.cbxEstado.Name = "cbxEstado"
        Me.cbxEstado.Size = New System.Drawing.Size(130, 21)
        Me.cbxEstado.TabIndex = 7
        '
        'chkSoloConSaldo
        '
        Me.chkSoloConSaldo.AutoSize = True
        Me.chkSoloConSaldo.Location = New System.Drawing.Point(690, 26)
        Me.chkSoloConSaldo.Name = "chkSoloConSaldo"
        Me.chkSoloConSaldo.Size = New System.Drawing.Size(160, 17)
        Me.chkSoloConSaldo.TabIndex = 8
        Me.chkSoloConSaldo.Text = "Solo pendientes de usar"
        Me.chkSoloConSaldo.UseVisualStyleBackColor = True
        '
        'btnBuscar
        '
        Me.btnBuscar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBuscar.Location = New System.Drawing.Point(856, 22)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(75, 25)
        Me.btnBuscar.TabIndex = 9
        Me.btnBuscar.Text = "Buscar"
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'spcDetalle
        '
        Me.spcDetalle.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcDetalle.Location = New System.Drawing.Point(12, 80)
        Me.spcDetalle.Name = "spcDetalle"
        Me.spcDetalle.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcDetalle.Panel1
        '
        Me.spcDetalle.Panel1.Controls.Add(Me.dgvGiftCards)
        '
        'spcDetalle.Panel2
        '
        Me.spcDetalle.Panel2.Controls.Add(Me.gbxMovimientos)
        Me.spcDetalle.Size = New System.Drawing.Size(940, 420)
        Me.spcDetalle.SplitterDistance = 240
        Me.spcDetalle.TabIndex = 1
        '
        'dgvGiftCards
        '
        Me.dgvGiftCards.AllowUserToAddRows = False
        Me.dgvGiftCards.AllowUserToDeleteRows = False
        Me.dgvGiftCards.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvGiftCards.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCodigo, Me.colFecha, Me.colImporte, Me.colUsado, Me.colSaldo, Me.colEstado, Me.colComprador, Me.colComprobante, Me.colSucursal})
        Me.dgvGiftCards.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvGiftCards.Location = New System.Drawing.Point(0, 0)
        Me.dgvGiftCards.MultiSelect = False
        Me.dgvGiftCards.Name = "dgvGiftCards"
        Me.dgvGiftCards.ReadOnly = True
        Me.dgvGiftCards.RowTemplate.Height = 26
        Me.dgvGiftCards.RowHeadersVisible = False
        Me.dgvGiftCards.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvGiftCards.Size = New System.Drawing.Size(940, 240)
        Me.dgvGiftCards.TabIndex = 0
        '
        'colCodigo
        '
        Me.colCodigo.DataPropertyName = "codigo"
        Me.colCodigo.DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle() With {.Font = New System.Drawing.Font("Consolas", 10.0!, System.Drawing.FontStyle.Bold)}
        Me.colCodigo.HeaderText = "Código"
        Me.colCodigo.Name = "colCodigo"
        Me.colCodigo.ReadOnly = True
        Me.colCodigo.Width = 90
        '
        'colFecha
        '
        Me.colFecha.DataPropertyName = "fechahora"
        Me.colFecha.DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle() With {.Format = "g"}
        Me.colFecha.HeaderText = "Emitida"
        Me.colFecha.Name = "colFecha"
        Me.colFecha.ReadOnly = True
        Me.colFecha.Width = 110
        '
        'colImporte
        '
        Me.colImporte.DataPropertyName = "importe_inicial"
        Me.colImporte.DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle() With {.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight, .Format = "C2"}
        Me.colImporte.HeaderText = "Importe"
        Me.colImporte.Name = "colImporte"
        Me.colImporte.ReadOnly = True
        Me.colImporte.Width = 95
        '
        'colUsado
        '
        Me.colUsado.DataPropertyName = "usado"
        Me.colUsado.DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle() With {.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight, .Format = "C2"}
        Me.colUsado.HeaderText = "Usado"
        Me.colUsado.Name = "colUsado"
        Me.colUsado.ReadOnly = True
        Me.colUsado.Width = 95
        '
        'colSaldo
        '
        Me.colSaldo.DataPropertyName = "saldo"
        Me.colSaldo.DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle() With {.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight, .Format = "C2", .Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)}
        Me.colSaldo.HeaderText = "Saldo"
        Me.colSaldo.Name = "colSaldo"
        Me.colSaldo.ReadOnly = True
        Me.colSaldo.Width = 95
        '
        'colEstado
        '
        Me.colEstado.DataPropertyName = "estado"
        Me.colEstado.HeaderText = "Estado"
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        Me.colEstado.Width = 85
        '
        'colComprador
        '
        Me.colComprador.DataPropertyName = "comprador"
        Me.colComprador.HeaderText = "Comprada por"
        Me.colComprador.Name = "colComprador"
        Me.colComprador.ReadOnly = True
        Me.colComprador.Width = 190
        '
        'colComprobante
        '
        Me.colComprobante.DataPropertyName = "comprobante"
        Me.colComprobante.HeaderText = "Comprobante"
        Me.colComprobante.Name = "colComprobante"
        Me.colComprobante.ReadOnly = True
        Me.colComprobante.Width = 130
        '
        'colSucursal
        '
        Me.colSucursal.DataPropertyName = "sucursal"
        Me.colSucursal.HeaderText = "Sucursal"
        Me.colSucursal.Name = "colSucursal"
        Me.colSucursal.ReadOnly = True
        Me.colSucursal.Width = 110
        '
        'gbxMovimientos
        '
        Me.gbxMovimientos.Controls.Add(Me.dgvMovimientos)
        Me.gbxMovimientos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxMovimientos.Location = New System.Drawing.Point(0, 0)
        Me.gbxMovimientos.Name = "gbxMovimientos"
        Me.gbxMovimientos.Size = New System.Drawing.Size(940, 176)
        Me.gbxMovimientos.TabIndex = 0
        Me.gbxMovimientos.TabStop = False
        Me.gbxMovimientos.Text = "Movimientos de la gift card seleccionada"
        '
        'dgvMovimientos
        '
        Me.dgvMovimientos.AllowUserToAddRows = False
        Me.dgvMovimientos.AllowUserToDeleteRows = False
        Me.dgvMovimientos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMovimientos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colMovFecha, Me.colMovTipo, Me.colMovImporte, Me.colMovSaldo, Me.colMovComprobante, Me.colMovCliente, Me.colMovUsuario, Me.colMovObs})
        Me.dgvMovimientos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvMovimientos.Location = New System.Drawing.Point(3, 16)
        Me.dgvMovimientos.Name = "dgvMovimientos"
        Me.dgvMovimientos.ReadOnly = True
        Me.dgvMovimientos.RowHeadersVisible = False
        Me.dgvMovimientos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvMovimientos.Size = New System.Drawing.Size(934, 157)
        Me.dgvMovimientos.TabIndex = 0
        '
        'colMovFecha
        '
        Me.colMovFecha.DataPropertyName = "fechahora"
        Me.colMovFecha.DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle() With {.Format = "g"}
        Me.colMovFecha.HeaderText = "Fecha"
        Me.colMovFecha.Name = "colMovFecha"
        Me.colMovFecha.ReadOnly = True
        Me.colMovFecha.Width = 120
        '
        'colMovTipo
        '
        Me.colMovTipo.DataPropertyName = "tipo"
        Me.colMovTipo.HeaderText = "Movimiento"
        Me.colMovTipo.Name = "colMovTipo"
        Me.colMovTipo.ReadOnly = True
        Me.colMovTipo.Width = 95
        '
        'colMovImporte
        '
        Me.colMovImporte.DataPropertyName = "importe"
        Me.colMovImporte.DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle() With {.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight, .Format = "C2"}
        Me.colMovImporte.HeaderText = "Importe"
        Me.colMovImporte.Name = "colMovImporte"
        Me.colMovImporte.ReadOnly = True
        Me.colMovImporte.Width = 95
        '
        'colMovSaldo
        '
        Me.colMovSaldo.DataPropertyName = "saldo"
        Me.colMovSaldo.DefaultCellStyle = New System.Windows.Forms.DataGridViewCellStyle() With {.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight, .Format = "C2"}
        Me.colMovSaldo.HeaderText = "Saldo después"
        Me.colMovSaldo.Name = "colMovSaldo"
        Me.colMovSaldo.ReadOnly = True
        Me.colMovSaldo.Width = 100
        '
        'colMovComprobante
        '
        Me.colMovComprobante.DataPropertyName = "comprobante"
        Me.colMovComprobante.HeaderText = "Comprobante"
        Me.colMovComprobante.Name = "colMovComprobante"
        Me.colMovComprobante.ReadOnly = True
        Me.colMovComprobante.Width = 130
        '
        'colMovCliente
        '
        Me.colMovCliente.DataPropertyName = "cliente"
        Me.colMovCliente.HeaderText = "Cliente"
        Me.colMovCliente.Name = "colMovCliente"
        Me.colMovCliente.ReadOnly = True
        Me.colMovCliente.Width = 180
        '
        'colMovUsuario
        '
        Me.colMovUsuario.DataPropertyName = "usuario"
        Me.colMovUsuario.HeaderText = "Usuario"
        Me.colMovUsuario.Name = "colMovUsuario"
        Me.colMovUsuario.ReadOnly = True
        Me.colMovUsuario.Width = 110
        '
        'colMovObs
        '
        Me.colMovObs.DataPropertyName = "observacion"
        Me.colMovObs.HeaderText = "Observación"
        Me.colMovObs.Name = "colMovObs"
        Me.colMovObs.ReadOnly = True
        Me.colMovObs.Width = 200
        '
        'lblTotales
        '
        Me.lblTotales.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotales.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblTotales.Location = New System.Drawing.Point(12, 510)
        Me.lblTotales.Name = "lblTotales"
        Me.lblTotales.Size = New System.Drawing.Size(600, 20)
        Me.lblTotales.TabIndex = 2
        Me.lblTotales.Text = "-"
        '
        'btnImprimir
        '
        Me.btnImprimir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImprimir.Location = New System.Drawing.Point(618, 506)
        Me.btnImprimir.Name = "btnImprimir"
        Me.btnImprimir.Size = New System.Drawing.Size(85, 28)
        Me.btnImprimir.TabIndex = 3
        Me.btnImprimir.Text = "Imprimir"
        Me.btnImprimir.UseVisualStyleBackColor = True
        '
        'btnAnular
        '
        Me.btnAnular.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAnular.Location = New System.Drawing.Point(709, 506)
        Me.btnAnular.Name = "btnAnular"
        Me.btnAnular.Size = New System.Drawing.Size(85, 28)
        Me.btnAnular.TabIndex = 4
        Me.btnAnular.Text = "Anular"
        Me.btnAnular.UseVisualStyleBackColor = True
        '
        'btnExportar
        '
        Me.btnExportar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportar.Location = New System.Drawing.Point(800, 506)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(75, 28)
        Me.btnExportar.TabIndex = 5
        Me.btnExportar.Text = "Exportar"
        Me.btnExportar.UseVisualStyleBackColor = True
        '
        'btnCerrar
        '
        Me.btnCerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCerrar.Location = New System.Drawing.Point(881, 506)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(71, 28)
        Me.btnCerrar.TabIndex = 6
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'FrmAdmGiftCards
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(964, 546)
        Me.Controls.Add(Me.btnCerrar)
        Me.Controls.Add(Me.btnExportar)
        Me.Controls.Add(Me.btnAnular)
        Me.Controls.Add(Me.btnImprimir)
        Me.Controls.Add(Me.lblTotales)
        Me.Controls.Add(Me.spcDetalle)
        Me.Controls.Add(Me.gbxFiltros)
        Me.MinimumSize = New System.Drawing.Size(900, 500)
        Me.Name = "FrmAdmGiftCards"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Gift Cards"
        Me.gbxFiltros.ResumeLayout(False)
        Me.gbxFiltros.PerformLayout()
        Me.spcDetalle.Panel1.ResumeLayout(False)
        Me.spcDetalle.Panel2.ResumeLayout(False)
        CType(Me.spcDetalle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDetalle.ResumeLayout(False)
        CType(Me.dgvGiftCards, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxMovimientos.ResumeLayout(False)
        CType(Me.dgvMovimientos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbxFiltros As System.Windows.Forms.GroupBox
    Friend WithEvents lblDesde As System.Windows.Forms.Label
    Friend WithEvents dtpDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblHasta As System.Windows.Forms.Label
    Friend WithEvents dtpHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblCodigo As System.Windows.Forms.Label
    Friend WithEvents txtCodigo As System.Windows.Forms.TextBox
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents cbxEstado As System.Windows.Forms.ComboBox
    Friend WithEvents chkSoloConSaldo As System.Windows.Forms.CheckBox
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents spcDetalle As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvGiftCards As System.Windows.Forms.DataGridView
    Friend WithEvents colCodigo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colImporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUsado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSaldo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEstado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComprador As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComprobante As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colSucursal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gbxMovimientos As System.Windows.Forms.GroupBox
    Friend WithEvents dgvMovimientos As System.Windows.Forms.DataGridView
    Friend WithEvents colMovFecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMovTipo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMovImporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMovSaldo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMovComprobante As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMovCliente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMovUsuario As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMovObs As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblTotales As System.Windows.Forms.Label
    Friend WithEvents btnImprimir As System.Windows.Forms.Button
    Friend WithEvents btnAnular As System.Windows.Forms.Button
    Friend WithEvents btnExportar As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
End Class
