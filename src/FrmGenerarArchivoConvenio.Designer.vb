<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmGenerarArchivoConvenio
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
        Me.tcGenerarArchivo = New System.Windows.Forms.TabControl()
        Me.tpGenerarArchivo = New System.Windows.Forms.TabPage()
        Me.spcPrincipal = New System.Windows.Forms.SplitContainer()
        Me.lblTotalServicios = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpFechaVencimiento = New System.Windows.Forms.DateTimePicker()
        Me.lblFormato = New System.Windows.Forms.Label()
        Me.cmbFormato = New System.Windows.Forms.ComboBox()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.dgvSocios = New System.Windows.Forms.DataGridView()
        Me.colDocumento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAsociado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCbu = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDetalle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsLineas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificarSocio = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnQuitarFila = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblCantErrores = New System.Windows.Forms.Label()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.lblRegistros = New System.Windows.Forms.Label()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.tcGenerarArchivo.SuspendLayout()
        Me.tpGenerarArchivo.SuspendLayout()
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPrincipal.Panel1.SuspendLayout()
        Me.spcPrincipal.Panel2.SuspendLayout()
        Me.spcPrincipal.SuspendLayout()
        CType(Me.dgvSocios, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsLineas.SuspendLayout()
        Me.SuspendLayout()
        '
        'tcGenerarArchivo
        '
        Me.tcGenerarArchivo.Controls.Add(Me.tpGenerarArchivo)
        Me.tcGenerarArchivo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tcGenerarArchivo.Location = New System.Drawing.Point(0, 0)
        Me.tcGenerarArchivo.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tcGenerarArchivo.Name = "tcGenerarArchivo"
        Me.tcGenerarArchivo.SelectedIndex = 0
        Me.tcGenerarArchivo.Size = New System.Drawing.Size(933, 450)
        Me.tcGenerarArchivo.TabIndex = 1
        '
        'tpGenerarArchivo
        '
        Me.tpGenerarArchivo.Controls.Add(Me.spcPrincipal)
        Me.tpGenerarArchivo.Location = New System.Drawing.Point(4, 22)
        Me.tpGenerarArchivo.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tpGenerarArchivo.Name = "tpGenerarArchivo"
        Me.tpGenerarArchivo.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tpGenerarArchivo.Size = New System.Drawing.Size(925, 424)
        Me.tpGenerarArchivo.TabIndex = 0
        Me.tpGenerarArchivo.Text = "Generar Archivo"
        Me.tpGenerarArchivo.UseVisualStyleBackColor = True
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
        Me.spcPrincipal.Panel1.Controls.Add(Me.lblTotalServicios)
        Me.spcPrincipal.Panel1.Controls.Add(Me.Label1)
        Me.spcPrincipal.Panel1.Controls.Add(Me.dtpFechaVencimiento)
        Me.spcPrincipal.Panel1.Controls.Add(Me.lblFormato)
        Me.spcPrincipal.Panel1.Controls.Add(Me.cmbFormato)
        Me.spcPrincipal.Panel1.Controls.Add(Me.btnBuscar)
        Me.spcPrincipal.Panel1.Controls.Add(Me.dgvSocios)
        '
        'spcPrincipal.Panel2
        '
        Me.spcPrincipal.Panel2.Controls.Add(Me.lblCantErrores)
        Me.spcPrincipal.Panel2.Controls.Add(Me.lblTotal)
        Me.spcPrincipal.Panel2.Controls.Add(Me.lblRegistros)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnCancelar)
        Me.spcPrincipal.Panel2.Controls.Add(Me.btnAceptar)
        Me.spcPrincipal.Size = New System.Drawing.Size(917, 418)
        Me.spcPrincipal.SplitterDistance = 346
        Me.spcPrincipal.TabIndex = 0
        '
        'lblTotalServicios
        '
        Me.lblTotalServicios.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotalServicios.AutoSize = True
        Me.lblTotalServicios.Location = New System.Drawing.Point(-362, 500)
        Me.lblTotalServicios.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTotalServicios.Name = "lblTotalServicios"
        Me.lblTotalServicios.Size = New System.Drawing.Size(106, 13)
        Me.lblTotalServicios.TabIndex = 27
        Me.lblTotalServicios.Text = "Total Servicios: 0"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 19)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(81, 13)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Vencimiento:"
        '
        'dtpFechaVencimiento
        '
        Me.dtpFechaVencimiento.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaVencimiento.Location = New System.Drawing.Point(94, 14)
        Me.dtpFechaVencimiento.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.dtpFechaVencimiento.Name = "dtpFechaVencimiento"
        Me.dtpFechaVencimiento.Size = New System.Drawing.Size(101, 21)
        Me.dtpFechaVencimiento.TabIndex = 25
        '
        'lblFormato
        '
        Me.lblFormato.AutoSize = True
        Me.lblFormato.Location = New System.Drawing.Point(205, 19)
        Me.lblFormato.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblFormato.Name = "lblFormato"
        Me.lblFormato.Size = New System.Drawing.Size(56, 13)
        Me.lblFormato.TabIndex = 28
        Me.lblFormato.Text = "Formato:"
        '
        'cmbFormato
        '
        Me.cmbFormato.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormato.FormattingEnabled = True
        Me.cmbFormato.Location = New System.Drawing.Point(263, 14)
        Me.cmbFormato.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cmbFormato.Name = "cmbFormato"
        Me.cmbFormato.Size = New System.Drawing.Size(240, 21)
        Me.cmbFormato.TabIndex = 27
        '
        'btnBuscar
        '
        Me.btnBuscar.Image = Global.modVentas.My.Resources.Resources.buscar
        Me.btnBuscar.Location = New System.Drawing.Point(520, 11)
        Me.btnBuscar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(80, 28)
        Me.btnBuscar.TabIndex = 24
        Me.btnBuscar.Text = "Buscar"
        Me.btnBuscar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'dgvSocios
        '
        Me.dgvSocios.AllowUserToAddRows = False
        Me.dgvSocios.AllowUserToDeleteRows = False
        Me.dgvSocios.AllowUserToOrderColumns = True
        Me.dgvSocios.AllowUserToResizeRows = False
        Me.dgvSocios.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvSocios.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvSocios.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDocumento, Me.colAsociado, Me.colImporte, Me.colCbu, Me.colEstado, Me.colDetalle})
        Me.dgvSocios.ContextMenuStrip = Me.cmsLineas
        Me.dgvSocios.Location = New System.Drawing.Point(6, 51)
        Me.dgvSocios.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.dgvSocios.Name = "dgvSocios"
        Me.dgvSocios.ReadOnly = True
        Me.dgvSocios.RowHeadersVisible = False
        Me.dgvSocios.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvSocios.Size = New System.Drawing.Size(908, 292)
        Me.dgvSocios.TabIndex = 23
        '
        'colDocumento
        '
        Me.colDocumento.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colDocumento.DataPropertyName = "documento"
        Me.colDocumento.HeaderText = "Documento"
        Me.colDocumento.Name = "colDocumento"
        Me.colDocumento.ReadOnly = True
        Me.colDocumento.Width = 97
        '
        'colAsociado
        '
        Me.colAsociado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colAsociado.DataPropertyName = "asociado"
        Me.colAsociado.HeaderText = "Asociado"
        Me.colAsociado.Name = "colAsociado"
        Me.colAsociado.ReadOnly = True
        Me.colAsociado.Width = 83
        '
        'colImporte
        '
        Me.colImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colImporte.DataPropertyName = "importe"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle1.Format = "C2"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.colImporte.DefaultCellStyle = DataGridViewCellStyle1
        Me.colImporte.HeaderText = "Importe"
        Me.colImporte.Name = "colImporte"
        Me.colImporte.ReadOnly = True
        Me.colImporte.Width = 78
        '
        'colCbu
        '
        Me.colCbu.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCbu.DataPropertyName = "cbu"
        Me.colCbu.HeaderText = "CBU"
        Me.colCbu.Name = "colCbu"
        Me.colCbu.ReadOnly = True
        Me.colCbu.Width = 57
        '
        'colEstado
        '
        Me.colEstado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colEstado.DataPropertyName = "estado"
        Me.colEstado.HeaderText = "Estado"
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        Me.colEstado.Width = 70
        '
        'colDetalle
        '
        Me.colDetalle.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colDetalle.DataPropertyName = "detalle"
        Me.colDetalle.HeaderText = "Detalle"
        Me.colDetalle.Name = "colDetalle"
        Me.colDetalle.ReadOnly = True
        Me.colDetalle.Width = 72
        '
        'cmsLineas
        '
        Me.cmsLineas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificarSocio, Me.btnQuitarFila})
        Me.cmsLineas.Name = "cmsLineas"
        Me.cmsLineas.Size = New System.Drawing.Size(158, 48)
        '
        'btnModificarSocio
        '
        Me.btnModificarSocio.Name = "btnModificarSocio"
        Me.btnModificarSocio.Size = New System.Drawing.Size(157, 22)
        Me.btnModificarSocio.Text = "Modificar Socio"
        '
        'btnQuitarFila
        '
        Me.btnQuitarFila.Name = "btnQuitarFila"
        Me.btnQuitarFila.Size = New System.Drawing.Size(157, 22)
        Me.btnQuitarFila.Text = "Quitar Fila"
        '
        'lblCantErrores
        '
        Me.lblCantErrores.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCantErrores.AutoSize = True
        Me.lblCantErrores.Location = New System.Drawing.Point(6, 48)
        Me.lblCantErrores.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblCantErrores.Name = "lblCantErrores"
        Me.lblCantErrores.Size = New System.Drawing.Size(111, 13)
        Me.lblCantErrores.TabIndex = 29
        Me.lblCantErrores.Text = "No procesados : 0"
        '
        'lblTotal
        '
        Me.lblTotal.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotal.AutoSize = True
        Me.lblTotal.Location = New System.Drawing.Point(6, 29)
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
        Me.lblRegistros.Location = New System.Drawing.Point(6, 7)
        Me.lblRegistros.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRegistros.Name = "lblRegistros"
        Me.lblRegistros.Size = New System.Drawing.Size(149, 13)
        Me.lblRegistros.TabIndex = 26
        Me.lblRegistros.Text = "Cantidad de Registros: 0"
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancelar.Location = New System.Drawing.Point(823, 22)
        Me.btnCancelar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(89, 27)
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
        Me.btnAceptar.Location = New System.Drawing.Point(726, 22)
        Me.btnAceptar.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(89, 27)
        Me.btnAceptar.TabIndex = 0
        Me.btnAceptar.Text = "Confirmar"
        Me.btnAceptar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'FrmGenerarArchivoConvenio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(933, 450)
        Me.Controls.Add(Me.tcGenerarArchivo)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "FrmGenerarArchivoConvenio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Generar Archivo"
        Me.tcGenerarArchivo.ResumeLayout(False)
        Me.tpGenerarArchivo.ResumeLayout(False)
        Me.spcPrincipal.Panel1.ResumeLayout(False)
        Me.spcPrincipal.Panel1.PerformLayout()
        Me.spcPrincipal.Panel2.ResumeLayout(False)
        Me.spcPrincipal.Panel2.PerformLayout()
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.ResumeLayout(False)
        CType(Me.dgvSocios, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsLineas.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcGenerarArchivo As System.Windows.Forms.TabControl
    Friend WithEvents tpGenerarArchivo As System.Windows.Forms.TabPage
    Friend WithEvents spcPrincipal As System.Windows.Forms.SplitContainer
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents dgvSocios As System.Windows.Forms.DataGridView
    Friend WithEvents lblCantErrores As System.Windows.Forms.Label
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents lblRegistros As System.Windows.Forms.Label
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents lblTotalServicios As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpFechaVencimiento As System.Windows.Forms.DateTimePicker
    Friend WithEvents colDocumento As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAsociado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colImporte As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCbu As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEstado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDetalle As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmsLineas As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnModificarSocio As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnQuitarFila As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblFormato As Label
    Friend WithEvents cmbFormato As ComboBox
End Class
