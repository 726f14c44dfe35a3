<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAdmPromocionProntoConsumoEnStock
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
        Me.cmsLineas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnModificarLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminarLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.tmrLeyenda = New System.Windows.Forms.Timer(Me.components)
        Me.ttpInfo = New System.Windows.Forms.ToolTip(Me.components)
        Me.GridFinder1 = New modFunciones.GridFinder()
        Me.btnActualizar = New System.Windows.Forms.Button()
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.tcPromociones = New System.Windows.Forms.TabControl()
        Me.tpPromociones = New System.Windows.Forms.TabPage()
        Me.spcPromoProntoConsumo = New System.Windows.Forms.SplitContainer()
        Me.dgvPromocionLinea = New System.Windows.Forms.DataGridView()
        Me.colCantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clCodBarra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVencimiento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDiasVencimiento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsLineas.SuspendLayout()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcPromociones.SuspendLayout()
        Me.tpPromociones.SuspendLayout()
        CType(Me.spcPromoProntoConsumo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPromoProntoConsumo.Panel1.SuspendLayout()
        Me.spcPromoProntoConsumo.Panel2.SuspendLayout()
        Me.spcPromoProntoConsumo.SuspendLayout()
        CType(Me.dgvPromocionLinea, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        'GridFinder1
        '
        Me.GridFinder1.Location = New System.Drawing.Point(5, 7)
        Me.GridFinder1.Name = "GridFinder1"
        Me.GridFinder1.Size = New System.Drawing.Size(617, 51)
        Me.GridFinder1.TabIndex = 16
        Me.ttpInfo.SetToolTip(Me.GridFinder1, "Buscar coincidencias")
        '
        'btnActualizar
        '
        Me.btnActualizar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnActualizar.Image = My.Resources.Resources.actualizar
        Me.btnActualizar.Location = New System.Drawing.Point(630, 17)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(34, 31)
        Me.btnActualizar.TabIndex = 17
        Me.ttpInfo.SetToolTip(Me.btnActualizar, "Refrescar")
        Me.btnActualizar.UseVisualStyleBackColor = True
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
        Me.tpPromociones.Controls.Add(Me.spcPromoProntoConsumo)
        Me.tpPromociones.Location = New System.Drawing.Point(4, 22)
        Me.tpPromociones.Name = "tpPromociones"
        Me.tpPromociones.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPromociones.Size = New System.Drawing.Size(680, 501)
        Me.tpPromociones.TabIndex = 1
        Me.tpPromociones.Text = "Promociones Pronto Consumo En Stock"
        Me.tpPromociones.UseVisualStyleBackColor = True
        '
        'spcPromoProntoConsumo
        '
        Me.spcPromoProntoConsumo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPromoProntoConsumo.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcPromoProntoConsumo.IsSplitterFixed = True
        Me.spcPromoProntoConsumo.Location = New System.Drawing.Point(3, 3)
        Me.spcPromoProntoConsumo.Name = "spcPromoProntoConsumo"
        Me.spcPromoProntoConsumo.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPromoProntoConsumo.Panel1
        '
        Me.spcPromoProntoConsumo.Panel1.Controls.Add(Me.btnActualizar)
        Me.spcPromoProntoConsumo.Panel1.Controls.Add(Me.GridFinder1)
        '
        'spcPromoProntoConsumo.Panel2
        '
        Me.spcPromoProntoConsumo.Panel2.Controls.Add(Me.dgvPromocionLinea)
        Me.spcPromoProntoConsumo.Size = New System.Drawing.Size(674, 495)
        Me.spcPromoProntoConsumo.SplitterDistance = 65
        Me.spcPromoProntoConsumo.SplitterWidth = 8
        Me.spcPromoProntoConsumo.TabIndex = 1
        '
        'dgvPromocionLinea
        '
        Me.dgvPromocionLinea.AllowUserToAddRows = False
        Me.dgvPromocionLinea.AllowUserToDeleteRows = False
        Me.dgvPromocionLinea.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPromocionLinea.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvPromocionLinea.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCantidad, Me.clCodBarra, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn11, Me.colVencimiento, Me.colDiasVencimiento})
        Me.dgvPromocionLinea.ContextMenuStrip = Me.cmsLineas
        Me.dgvPromocionLinea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPromocionLinea.Location = New System.Drawing.Point(0, 0)
        Me.dgvPromocionLinea.Name = "dgvPromocionLinea"
        Me.dgvPromocionLinea.ReadOnly = True
        Me.dgvPromocionLinea.RowHeadersVisible = False
        Me.dgvPromocionLinea.RowHeadersWidth = 62
        Me.dgvPromocionLinea.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPromocionLinea.Size = New System.Drawing.Size(674, 422)
        Me.dgvPromocionLinea.TabIndex = 2
        '
        'colCantidad
        '
        Me.colCantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCantidad.DataPropertyName = "vCantidadEnStock"
        Me.colCantidad.HeaderText = "Cantidad"
        Me.colCantidad.Name = "colCantidad"
        Me.colCantidad.ReadOnly = True
        Me.colCantidad.Width = 74
        '
        'clCodBarra
        '
        Me.clCodBarra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.clCodBarra.DataPropertyName = "vCodBarra"
        Me.clCodBarra.HeaderText = "Cod. Barra"
        Me.clCodBarra.Name = "clCodBarra"
        Me.clCodBarra.ReadOnly = True
        Me.clCodBarra.Width = 82
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DataGridViewTextBoxColumn7.DataPropertyName = "vDescripcionLarga"
        Me.DataGridViewTextBoxColumn7.HeaderText = "Descripción"
        Me.DataGridViewTextBoxColumn7.MinimumWidth = 8
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.Width = 88
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DataGridViewTextBoxColumn11.DataPropertyName = "descuento"
        Me.DataGridViewTextBoxColumn11.HeaderText = "Promocion"
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.ReadOnly = True
        Me.DataGridViewTextBoxColumn11.Width = 82
        '
        'colVencimiento
        '
        Me.colVencimiento.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colVencimiento.DataPropertyName = "vVencimiento"
        Me.colVencimiento.HeaderText = "Vencimiento"
        Me.colVencimiento.Name = "colVencimiento"
        Me.colVencimiento.ReadOnly = True
        Me.colVencimiento.Width = 90
        '
        'colDiasVencimiento
        '
        Me.colDiasVencimiento.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colDiasVencimiento.DataPropertyName = "vDiasVencimiento"
        Me.colDiasVencimiento.HeaderText = "Días Vencimiento"
        Me.colDiasVencimiento.Name = "colDiasVencimiento"
        Me.colDiasVencimiento.ReadOnly = True
        Me.colDiasVencimiento.Width = 116
        '
        'FrmAdmPromocionProntoConsumoEnStock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(688, 527)
        Me.Controls.Add(Me.tcPromociones)
        Me.KeyPreview = True
        Me.Name = "FrmAdmPromocionProntoConsumoEnStock"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Promociones de Productos en Stock - Pronto Consumo"
        Me.cmsLineas.ResumeLayout(False)
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcPromociones.ResumeLayout(False)
        Me.tpPromociones.ResumeLayout(False)
        Me.spcPromoProntoConsumo.Panel1.ResumeLayout(False)
        Me.spcPromoProntoConsumo.Panel2.ResumeLayout(False)
        CType(Me.spcPromoProntoConsumo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPromoProntoConsumo.ResumeLayout(False)
        CType(Me.dgvPromocionLinea, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
