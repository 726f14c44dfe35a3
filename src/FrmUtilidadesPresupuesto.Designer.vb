<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmUtilidadesPresupuesto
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
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.spcPrincipal = New System.Windows.Forms.SplitContainer()
        Me.dgvLineas = New System.Windows.Forms.DataGridView()
        Me.pnlTotales = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblUtilidad = New System.Windows.Forms.Label()
        Me.lblUtilidadPorcentaje = New System.Windows.Forms.Label()
        Me.lblCostoTotal = New System.Windows.Forms.Label()
        Me.lblPrecioTotal = New System.Windows.Forms.Label()
        Me.clmCantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmCodigo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmCosto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmPrecioVenta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmUtilida = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.clmUtilidadPorcentaje = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPrincipal.Panel1.SuspendLayout()
        Me.spcPrincipal.Panel2.SuspendLayout()
        Me.spcPrincipal.SuspendLayout()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTotales.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'spcPrincipal
        '
        Me.spcPrincipal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPrincipal.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.spcPrincipal.Name = "spcPrincipal"
        Me.spcPrincipal.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPrincipal.Panel1
        '
        Me.spcPrincipal.Panel1.Controls.Add(Me.dgvLineas)
        '
        'spcPrincipal.Panel2
        '
        Me.spcPrincipal.Panel2.Controls.Add(Me.pnlTotales)
        Me.spcPrincipal.Size = New System.Drawing.Size(717, 246)
        Me.spcPrincipal.SplitterDistance = 217
        Me.spcPrincipal.TabIndex = 0
        '
        'dgvLineas
        '
        Me.dgvLineas.AllowUserToAddRows = False
        Me.dgvLineas.AllowUserToDeleteRows = False
        Me.dgvLineas.AllowUserToResizeRows = False
        Me.dgvLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.clmCantidad, Me.clmCodigo, Me.clmDescripcion, Me.clmCosto, Me.clmPrecioVenta, Me.clmUtilida, Me.clmUtilidadPorcentaje})
        Me.dgvLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLineas.Location = New System.Drawing.Point(0, 0)
        Me.dgvLineas.Name = "dgvLineas"
        Me.dgvLineas.ReadOnly = True
        Me.dgvLineas.RowHeadersVisible = False
        Me.dgvLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLineas.Size = New System.Drawing.Size(717, 217)
        Me.dgvLineas.TabIndex = 0
        '
        'pnlTotales
        '
        Me.pnlTotales.Controls.Add(Me.TableLayoutPanel1)
        Me.pnlTotales.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTotales.Location = New System.Drawing.Point(0, 0)
        Me.pnlTotales.Name = "pnlTotales"
        Me.pnlTotales.Size = New System.Drawing.Size(717, 25)
        Me.pnlTotales.TabIndex = 171
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.27586!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 27.35043!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.81197!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 26.49573!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblUtilidad, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblUtilidadPorcentaje, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblCostoTotal, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblPrecioTotal, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, -3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(648, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'lblUtilidad
        '
        Me.lblUtilidad.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblUtilidad.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUtilidad.Location = New System.Drawing.Point(311, 0)
        Me.lblUtilidad.Name = "lblUtilidad"
        Me.lblUtilidad.Size = New System.Drawing.Size(161, 29)
        Me.lblUtilidad.TabIndex = 0
        Me.lblUtilidad.Text = "Utilidad: $ 1000,00"
        Me.lblUtilidad.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblUtilidadPorcentaje
        '
        Me.lblUtilidadPorcentaje.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblUtilidadPorcentaje.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUtilidadPorcentaje.Location = New System.Drawing.Point(478, 0)
        Me.lblUtilidadPorcentaje.Name = "lblUtilidadPorcentaje"
        Me.lblUtilidadPorcentaje.Size = New System.Drawing.Size(167, 29)
        Me.lblUtilidadPorcentaje.TabIndex = 0
        Me.lblUtilidadPorcentaje.Text = "Utilidad %:  100,00"
        Me.lblUtilidadPorcentaje.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCostoTotal
        '
        Me.lblCostoTotal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCostoTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCostoTotal.Location = New System.Drawing.Point(3, 0)
        Me.lblCostoTotal.Name = "lblCostoTotal"
        Me.lblCostoTotal.Size = New System.Drawing.Size(125, 29)
        Me.lblCostoTotal.TabIndex = 0
        Me.lblCostoTotal.Text = "Costo: $ 1000,00"
        Me.lblCostoTotal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPrecioTotal
        '
        Me.lblPrecioTotal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrecioTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrecioTotal.Location = New System.Drawing.Point(134, 0)
        Me.lblPrecioTotal.Name = "lblPrecioTotal"
        Me.lblPrecioTotal.Size = New System.Drawing.Size(171, 29)
        Me.lblPrecioTotal.TabIndex = 0
        Me.lblPrecioTotal.Text = "Precio Venta: $ 1000,00"
        Me.lblPrecioTotal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'clmCantidad
        '
        Me.clmCantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.clmCantidad.DataPropertyName = "cant"
        Me.clmCantidad.HeaderText = "#"
        Me.clmCantidad.Name = "clmCantidad"
        Me.clmCantidad.ReadOnly = True
        Me.clmCantidad.Width = 39
        '
        'clmCodigo
        '
        Me.clmCodigo.DataPropertyName = "codigo"
        Me.clmCodigo.HeaderText = "Cod."
        Me.clmCodigo.Name = "clmCodigo"
        Me.clmCodigo.ReadOnly = True
        '
        'clmDescripcion
        '
        Me.clmDescripcion.DataPropertyName = "descripcion"
        Me.clmDescripcion.HeaderText = "Descripción"
        Me.clmDescripcion.Name = "clmDescripcion"
        Me.clmDescripcion.ReadOnly = True
        Me.clmDescripcion.Width = 200
        '
        'clmCosto
        '
        Me.clmCosto.DataPropertyName = "vCosto"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle10.Format = "N2"
        DataGridViewCellStyle10.NullValue = Nothing
        Me.clmCosto.DefaultCellStyle = DataGridViewCellStyle10
        Me.clmCosto.HeaderText = "Costo"
        Me.clmCosto.Name = "clmCosto"
        Me.clmCosto.ReadOnly = True
        '
        'clmPrecioVenta
        '
        Me.clmPrecioVenta.DataPropertyName = "vPrecioVta"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle11.Format = "N2"
        DataGridViewCellStyle11.NullValue = Nothing
        Me.clmPrecioVenta.DefaultCellStyle = DataGridViewCellStyle11
        Me.clmPrecioVenta.HeaderText = "Precio Venta"
        Me.clmPrecioVenta.Name = "clmPrecioVenta"
        Me.clmPrecioVenta.ReadOnly = True
        '
        'clmUtilida
        '
        Me.clmUtilida.DataPropertyName = "vUtilidadCosto"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle12.Format = "N2"
        DataGridViewCellStyle12.NullValue = Nothing
        Me.clmUtilida.DefaultCellStyle = DataGridViewCellStyle12
        Me.clmUtilida.HeaderText = "Utilidad $"
        Me.clmUtilida.Name = "clmUtilida"
        Me.clmUtilida.ReadOnly = True
        '
        'clmUtilidadPorcentaje
        '
        Me.clmUtilidadPorcentaje.DataPropertyName = "vUtilidadPorcentaje"
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle13.Format = "N2"
        DataGridViewCellStyle13.NullValue = Nothing
        Me.clmUtilidadPorcentaje.DefaultCellStyle = DataGridViewCellStyle13
        Me.clmUtilidadPorcentaje.HeaderText = "Utilidad %"
        Me.clmUtilidadPorcentaje.Name = "clmUtilidadPorcentaje"
        Me.clmUtilidadPorcentaje.ReadOnly = True
        Me.clmUtilidadPorcentaje.Width = 60
        '
        'FrmUtilidadesPresupuesto
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(717, 246)
        Me.Controls.Add(Me.spcPrincipal)
        Me.MinimumSize = New System.Drawing.Size(650, 200)
        Me.Name = "FrmUtilidadesPresupuesto"
        Me.Text = "Utilidades"
        Me.spcPrincipal.Panel1.ResumeLayout(False)
        Me.spcPrincipal.Panel2.ResumeLayout(False)
        CType(Me.spcPrincipal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrincipal.ResumeLayout(False)
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTotales.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents spcPrincipal As SplitContainer
    Friend WithEvents dgvLineas As DataGridView
    Friend WithEvents lblCostoTotal As Label
    Friend WithEvents lblPrecioTotal As Label
    Friend WithEvents lblUtilidad As Label
    Friend WithEvents lblUtilidadPorcentaje As Label
    Friend WithEvents pnlTotales As Panel
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents clmCantidad As DataGridViewTextBoxColumn
    Friend WithEvents clmCodigo As DataGridViewTextBoxColumn
    Friend WithEvents clmDescripcion As DataGridViewTextBoxColumn
    Friend WithEvents clmCosto As DataGridViewTextBoxColumn
    Friend WithEvents clmPrecioVenta As DataGridViewTextBoxColumn
    Friend WithEvents clmUtilida As DataGridViewTextBoxColumn
    Friend WithEvents clmUtilidadPorcentaje As DataGridViewTextBoxColumn
End Class
