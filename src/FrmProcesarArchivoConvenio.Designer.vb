<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmProcesarArchivoConvenio
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tcProcesarArchivo = New System.Windows.Forms.TabControl()
        Me.tpProcesarArchivo = New System.Windows.Forms.TabPage()
        Me.spcPrincipal = New System.Windows.Forms.SplitContainer()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpFechaImputacion = New System.Windows.Forms.DateTimePicker()
        Me.lblFormato = New System.Windows.Forms.Label()
        Me.cmbFormato = New System.Windows.Forms.ComboBox()
        Me.btnSeleArchivo = New System.Windows.Forms.Button()
        Me.dgvDescEcom = New System.Windows.Forms.DataGridView()
        Me.DocumentoDataGridViewCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.vAsociadoDataGridViewCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDetalle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblCantNoProcesados = New System.Windows.Forms.Label()
        Me.lblCantProcesar = New System.Windows.Forms.Label()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.lblRegistros = New System.Windows.Forms.Label()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.tcProcesarArchivo.SuspendLayout()
        Me.tpProcesarArchivo.SuspendLayout()
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPrincipal.Panel1.SuspendLayout()
        Me.spcPrincipal.Panel2.SuspendLayout()
        Me.spcPrincipal.SuspendLayout()
        CType(Me.dgvDescEcom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcProcesarArchivo
        '
        Me.tcProcesarArchivo.Controls.Add(Me.tpProcesarArchivo)
        Me.tcProcesarArchivo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcProcesarArchivo.Location = New System.Drawing.Point(0, 0)
        Me.tcProcesarArchivo.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tcProcesarArchivo.Name = "tcProcesarArchivo"
        Me.tcProcesarArchivo.SelectedIndex = 0
        Me.tcProcesarArchivo.Size = New System.Drawing.Size(933, 450)
        Me.tcProcesarArchivo.TabIndex = 0
        '
        'tpProcesarArchivo
        '
        Me.tpProcesarArchivo.Controls.Add(Me.spcPrincipal)
        Me.tpProcesarArchivo.Location = New System.Drawing.Point(4, 22)
        Me.tpProcesarArchivo.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tpProcesarArchivo.Name = "tpProcesarArchivo"
        Me.tpProcesarArchivo.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tpProcesarArchivo.Size = New System.Drawing.Size(925, 424)
        Me.tpProcesarArchivo.TabIndex = 0
        Me.tpProcesarArchivo.Text = "Procesar Archivo"
        Me.tpProcesarArchivo.UseVisualStyleBackColor = True
        '
        'spcPrincipal
        '
        Me.spcPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPrincipal.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcPrincipal.IsSplitterFixed = True
        Me.spcPrincipal.Location = New System.Drawing.Point(4, 3)
        Me.spcPrincipal.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.spcPrincipal.Name = "spcPrincipal"
        Me.spcPrincipal.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPrincipal.Panel1
        '
        Me.spcPrincipal.Panel1.Controls.Add(Me.Label1)
        Me.spcPrincipal.Panel1.Controls.Add(Me.dtpFechaImputacion)
        Me.spcPrincipal.Panel1.Controls.Add(Me.lblFormato)
        Me.spcPrincipal.Panel1.Controls.Add(Me.cmbFormato)
        Me.spcPrincipal.Panel1.Controls.Add(Me.btnSeleArchivo)
        Me.spcPrincipal.Panel1.Controls.Add(Me.dgvDescEcom)
        '
        'spcPrincipal.Panel2
        '
        Me.spcPrincipal.Panel2.Controls.Add(Me.lblCantNoProcesados)
        Me.spcPrincipal.Panel2.Controls.Add(Me.lblCantProcesar)
        Me.spcPrincipal.Panel2.Controls.Add(Me.lblTotal)
        Me.spcPrincipal.Panel2.Controls.Add(Me.lblRegistros)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnCancelar)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnAceptar)
        Me.spcPrincipal.Size = New System.Drawing.Size(917, 418)
        Me.spcPrincipal.SplitterDistance = 345
        Me.spcPrincipal.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 24)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 13)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Fecha Imputacion"
        '
        'dtpFechaImputacion
        '
        Me.dtpFechaImputacion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaImputacion.Location = New System.Drawing.Point(120, 20)
        Me.dtpFechaImputacion.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.dtpFechaImputacion.Name = "dtpFechaImputacion"
        Me.dtpFechaImputacion.Size = New System.Drawing.Size(101, 21)
        Me.dtpFechaImputacion.TabIndex = 25
        '
        'lblFormato
        '
        Me.lblFormato.AutoSize = True
        Me.lblFormato.Location = New System.Drawing.Point(235, 24)
        Me.lblFormato.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFormato.Name = "lblFormato"
        Me.lblFormato.Size = New System.Drawing.Size(56, 13)
        Me.lblFormato.TabIndex = 27
        Me.lblFormato.Text = "Formato:"
        '
        'cmbFormato
        '
        Me.cmbFormato.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormato.FormattingEnabled = True
        Me.cmbFormato.Location = New System.Drawing.Point(295, 20)
        Me.cmbFormato.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmbFormato.Name = "cmbFormato"
        Me.cmbFormato.Size = New System.Drawing.Size(190, 21)
        Me.cmbFormato.TabIndex = 26
        '
        'btnSeleArchivo
        '
        Me.btnSeleArchivo.Location = New System.Drawing.Point(500, 14)
        Me.btnSeleArchivo.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSeleArchivo.Name = "btnSeleArchivo"
        Me.btnSeleArchivo.Size = New System.Drawing.Size(140, 27)
        Me.btnSeleArchivo.TabIndex = 24
        Me.btnSeleArchivo.Text = "Seleccionar Archivo"
        Me.btnSeleArchivo.UseVisualStyleBackColor = True
        '
        'dgvDescEcom
        '
        Me.dgvDescEcom.AllowUserToAddRows = False
        Me.dgvDescEcom.AllowUserToDeleteRows = False
        Me.dgvDescEcom.AllowUserToOrderColumns = True
        Me.dgvDescEcom.AllowUserToResizeRows = False
        Me.dgvDescEcom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgvDescEcom.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDescEcom.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DocumentoDataGridViewCol, Me.vAsociadoDataGridViewCol, Me.colImporte, Me.colEstado, Me.colDetalle})
        Me.dgvDescEcom.Location = New System.Drawing.Point(6, 51)
        Me.dgvDescEcom.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.dgvDescEcom.Name = "dgvDescEcom"
        Me.dgvDescEcom.ReadOnly = True
        Me.dgvDescEcom.RowHeadersVisible = False
        Me.dgvDescEcom.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvDescEcom.Size = New System.Drawing.Size(908, 291)
        Me.dgvDescEcom.TabIndex = 23
        '
        'DocumentoDataGridViewCol
        '
        Me.DocumentoDataGridViewCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DocumentoDataGridViewCol.HeaderText = "Documento"
        Me.DocumentoDataGridViewCol.Name = "DocumentoDataGridViewCol"
        Me.DocumentoDataGridViewCol.ReadOnly = True
        Me.DocumentoDataGridViewCol.Width = 97
        '
        'vAsociadoDataGridViewCol
        '
        Me.vAsociadoDataGridViewCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.vAsociadoDataGridViewCol.HeaderText = "Asociado"
        Me.vAsociadoDataGridViewCol.Name = "vAsociadoDataGridViewCol"
        Me.vAsociadoDataGridViewCol.ReadOnly = True
        Me.vAsociadoDataGridViewCol.Width = 83
        '
        'colImporte
        '
        Me.colImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle1.Format = "N2"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.colImporte.DefaultCellStyle = DataGridViewCellStyle1
        Me.colImporte.HeaderText = "Importe"
        Me.colImporte.Name = "colImporte"
        Me.colImporte.ReadOnly = True
        Me.colImporte.Width = 78
        '
        'colEstado
        '
        Me.colEstado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colEstado.HeaderText = "Estado"
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        Me.colEstado.Width = 70
        '
        'colDetalle
        '
        Me.colDetalle.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colDetalle.HeaderText = "Detalle"
        Me.colDetalle.Name = "colDetalle"
        Me.colDetalle.ReadOnly = True
        Me.colDetalle.Width = 72
        '
        'lblCantNoProcesados
        '
        Me.lblCantNoProcesados.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCantNoProcesados.AutoSize = True
        Me.lblCantNoProcesados.Location = New System.Drawing.Point(226, 27)
        Me.lblCantNoProcesados.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCantNoProcesados.Name = "lblCantNoProcesados"
        Me.lblCantNoProcesados.Size = New System.Drawing.Size(116, 13)
        Me.lblCantNoProcesados.TabIndex = 29
        Me.lblCantNoProcesados.Text = "No confirmados : 0"
        '
        'lblCantProcesar
        '
        Me.lblCantProcesar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCantProcesar.AutoSize = True
        Me.lblCantProcesar.Location = New System.Drawing.Point(6, 27)
        Me.lblCantProcesar.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCantProcesar.Name = "lblCantProcesar"
        Me.lblCantProcesar.Size = New System.Drawing.Size(132, 13)
        Me.lblCantProcesar.TabIndex = 28
        Me.lblCantProcesar.Text = "Cant. confirmados:  0"
        '
        'lblTotal
        '
        Me.lblTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotal.AutoSize = True
        Me.lblTotal.Location = New System.Drawing.Point(6, 48)
        Me.lblTotal.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(54, 13)
        Me.lblTotal.TabIndex = 27
        Me.lblTotal.Text = "Total : 0"
        '
        'lblRegistros
        '
        Me.lblRegistros.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblRegistros.AutoSize = True
        Me.lblRegistros.Location = New System.Drawing.Point(6, 6)
        Me.lblRegistros.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRegistros.Name = "lblRegistros"
        Me.lblRegistros.Size = New System.Drawing.Size(149, 13)
        Me.lblRegistros.TabIndex = 26
        Me.lblRegistros.Text = "Cantidad de Registros: 0"
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.Location = New System.Drawing.Point(819, 27)
        Me.btnCancelar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(93, 27)
        Me.btnCancelar.TabIndex = 1
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAceptar.Location = New System.Drawing.Point(718, 27)
        Me.btnAceptar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(93, 27)
        Me.btnAceptar.TabIndex = 0
        Me.btnAceptar.Text = "Confirmar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'FrmProcesarArchivoConvenio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(933, 450)
        Me.Controls.Add(Me.tcProcesarArchivo)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "FrmProcesarArchivoConvenio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Procesar Archivo"
        Me.tcProcesarArchivo.ResumeLayout(False)
        Me.tpProcesarArchivo.ResumeLayout(False)
        Me.spcPrincipal.Panel1.ResumeLayout(False)
        Me.spcPrincipal.Panel1.PerformLayout()
        Me.spcPrincipal.Panel2.ResumeLayout(False)
        Me.spcPrincipal.Panel2.PerformLayout()
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.ResumeLayout(False)
        CType(Me.dgvDescEcom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tcProcesarArchivo As TabControl
    Friend WithEvents tpProcesarArchivo As TabPage
    Friend WithEvents spcPrincipal As SplitContainer
    Friend WithEvents btnCancelar As Button
    Friend WithEvents btnAceptar As Button
    Friend WithEvents dgvDescEcom As DataGridView
    Friend WithEvents btnSeleArchivo As Button
    Friend WithEvents lblRegistros As Label
    Friend WithEvents lblCantProcesar As Label
    Friend WithEvents lblTotal As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents dtpFechaImputacion As DateTimePicker
    Friend WithEvents lblFormato As Label
    Friend WithEvents cmbFormato As ComboBox
    Friend WithEvents DocumentoDataGridViewCol As DataGridViewTextBoxColumn
    Friend WithEvents vAsociadoDataGridViewCol As DataGridViewTextBoxColumn
    Friend WithEvents colImporte As DataGridViewTextBoxColumn
    Friend WithEvents colEstado As DataGridViewTextBoxColumn
    Friend WithEvents colDetalle As DataGridViewTextBoxColumn
    Friend WithEvents lblCantNoProcesados As Label
End Class
