<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DlgSucursal
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DlgSucursal))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        SplitContainer2 = New SplitContainer()
        ToolStrip2 = New ToolStrip()
        txtbuscar = New ToolStripTextBox()
        btnBuscar = New ToolStripButton()
        ToolStripButton1 = New ToolStripButton()
        dgvSucursal = New DataGridView()
        nombre = New DataGridViewTextBoxColumn()
        CType(SplitContainer2, ComponentModel.ISupportInitialize).BeginInit()
        SplitContainer2.Panel1.SuspendLayout()
        SplitContainer2.Panel2.SuspendLayout()
        SplitContainer2.SuspendLayout()
        ToolStrip2.SuspendLayout()
        CType(dgvSucursal, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' SplitContainer2
        ' 
        SplitContainer2.Dock = DockStyle.Fill
        SplitContainer2.Location = New Point(0, 0)
        SplitContainer2.Name = "SplitContainer2"
        SplitContainer2.Orientation = Orientation.Horizontal
        ' 
        ' SplitContainer2.Panel1
        ' 
        SplitContainer2.Panel1.Controls.Add(ToolStrip2)
        ' 
        ' SplitContainer2.Panel2
        ' 
        SplitContainer2.Panel2.Controls.Add(dgvSucursal)
        SplitContainer2.Size = New Size(265, 262)
        SplitContainer2.SplitterDistance = 25
        SplitContainer2.TabIndex = 1
        ' 
        ' ToolStrip2
        ' 
        ToolStrip2.BackColor = Color.FromArgb(CByte(131), CByte(130), CByte(129))
        ToolStrip2.Items.AddRange(New ToolStripItem() {txtbuscar, btnBuscar, ToolStripButton1})
        ToolStrip2.Location = New Point(0, 0)
        ToolStrip2.Name = "ToolStrip2"
        ToolStrip2.Size = New Size(265, 25)
        ToolStrip2.TabIndex = 54
        ToolStrip2.Text = "ToolStrip2"
        ' 
        ' txtbuscar
        ' 
        txtbuscar.BackColor = Color.FromArgb(CByte(224), CByte(224), CByte(224))
        txtbuscar.BorderStyle = BorderStyle.None
        txtbuscar.ForeColor = Color.Black
        txtbuscar.Name = "txtbuscar"
        txtbuscar.Size = New Size(200, 25)
        ' 
        ' btnBuscar
        ' 
        btnBuscar.ForeColor = Color.White
        btnBuscar.Image = My.Resources.Resources.buscar
        btnBuscar.ImageTransparentColor = Color.Magenta
        btnBuscar.Name = "btnBuscar"
        btnBuscar.Size = New Size(23, 22)
        ' 
        ' ToolStripButton1
        ' 
        ToolStripButton1.DisplayStyle = ToolStripItemDisplayStyle.Image
        ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), Image)
        ToolStripButton1.ImageTransparentColor = Color.Magenta
        ToolStripButton1.Name = "ToolStripButton1"
        ToolStripButton1.Size = New Size(23, 22)
        ToolStripButton1.Text = "ToolStripButton1"
        ' 
        ' dgvSucursal
        ' 
        dgvSucursal.AllowUserToAddRows = False
        dgvSucursal.AllowUserToDeleteRows = False
        dgvSucursal.AllowUserToOrderColumns = True
        dgvSucursal.BackgroundColor = Color.Silver
        dgvSucursal.BorderStyle = BorderStyle.None
        dgvSucursal.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        dgvSucursal.Columns.AddRange(New DataGridViewColumn() {nombre})
        DataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = Color.White
        DataGridViewCellStyle1.Font = New Font("Segoe UI", 8.25F)
        DataGridViewCellStyle1.ForeColor = Color.FromArgb(CByte(166), CByte(45), CByte(45))
        DataGridViewCellStyle1.SelectionBackColor = Color.FromArgb(CByte(166), CByte(45), CByte(45))
        DataGridViewCellStyle1.SelectionForeColor = Color.White
        DataGridViewCellStyle1.WrapMode = DataGridViewTriState.[False]
        dgvSucursal.DefaultCellStyle = DataGridViewCellStyle1
        dgvSucursal.Dock = DockStyle.Fill
        dgvSucursal.Location = New Point(0, 0)
        dgvSucursal.Name = "dgvSucursal"
        dgvSucursal.ReadOnly = True
        dgvSucursal.RowHeadersVisible = False
        dgvSucursal.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvSucursal.Size = New Size(265, 233)
        dgvSucursal.TabIndex = 55
        ' 
        ' nombre
        ' 
        nombre.DataPropertyName = "v_EmpresaSucursal"
        nombre.HeaderText = "Nombre"
        nombre.Name = "nombre"
        nombre.ReadOnly = True
        nombre.Width = 250
        ' 
        ' DlgSucursal
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(265, 262)
        Controls.Add(SplitContainer2)
        Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        MaximizeBox = False
        MinimizeBox = False
        Name = "DlgSucursal"
        StartPosition = FormStartPosition.CenterParent
        Text = "Sucursales"
        SplitContainer2.Panel1.ResumeLayout(False)
        SplitContainer2.Panel1.PerformLayout()
        SplitContainer2.Panel2.ResumeLayout(False)
        CType(SplitContainer2, ComponentModel.ISupportInitialize).EndInit()
        SplitContainer2.ResumeLayout(False)
        ToolStrip2.ResumeLayout(False)
        ToolStrip2.PerformLayout()
        CType(dgvSucursal, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents txtbuscar As ToolStripTextBox
    Friend WithEvents btnBuscar As ToolStripButton
    Friend WithEvents ToolStripButton1 As ToolStripButton
    Friend WithEvents dgvSucursal As DataGridView
    Friend WithEvents nombre As DataGridViewTextBoxColumn
End Class
