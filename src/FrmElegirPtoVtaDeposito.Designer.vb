<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmElegirPtoVtaDeposito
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmElegirPtoVtaDeposito))
        Me.tlpFacturar = New System.Windows.Forms.TableLayoutPanel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.rdlDepositos = New Telerik.WinControls.UI.RadDropDownList()
        Me.lblPuntoVenta = New System.Windows.Forms.Label()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnAutModifFecha = New System.Windows.Forms.Button()
        Me.spcFacturarCancelar = New System.Windows.Forms.SplitContainer()
        Me.btnFacturar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.tlpFacturar.SuspendLayout()
        CType(Me.rdlDepositos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcFacturarCancelar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcFacturarCancelar.Panel1.SuspendLayout()
        Me.spcFacturarCancelar.Panel2.SuspendLayout()
        Me.spcFacturarCancelar.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpFacturar
        '
        Me.tlpFacturar.ColumnCount = 3
        Me.tlpFacturar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 32.39437!))
        Me.tlpFacturar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 67.60563!))
        Me.tlpFacturar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        Me.tlpFacturar.Controls.Add(Me.Label3, 0, 0)
        Me.tlpFacturar.Controls.Add(Me.rdlDepositos, 1, 0)
        Me.tlpFacturar.Controls.Add(Me.lblPuntoVenta, 0, 1)
        Me.tlpFacturar.Controls.Add(Me.cbxPtoVta, 1, 1)
        Me.tlpFacturar.Controls.Add(Me.dtpFecha, 1, 2)
        Me.tlpFacturar.Controls.Add(Me.Label1, 0, 2)
        Me.tlpFacturar.Controls.Add(Me.btnAutModifFecha, 2, 2)
        Me.tlpFacturar.Controls.Add(Me.spcFacturarCancelar, 1, 3)
        Me.tlpFacturar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpFacturar.Location = New System.Drawing.Point(0, 0)
        Me.tlpFacturar.Margin = New System.Windows.Forms.Padding(4)
        Me.tlpFacturar.Name = "tlpFacturar"
        Me.tlpFacturar.RowCount = 4
        Me.tlpFacturar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 30.43478!))
        Me.tlpFacturar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 32.97872!))
        Me.tlpFacturar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 37.23404!))
        Me.tlpFacturar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.tlpFacturar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpFacturar.Size = New System.Drawing.Size(400, 127)
        Me.tlpFacturar.TabIndex = 22
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Location = New System.Drawing.Point(4, 0)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 26)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "Depósito:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdlDepositos
        '
        Me.rdlDepositos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rdlDepositos.Location = New System.Drawing.Point(121, 4)
        Me.rdlDepositos.Margin = New System.Windows.Forms.Padding(4)
        Me.rdlDepositos.Name = "rdlDepositos"
        Me.rdlDepositos.Size = New System.Drawing.Size(236, 20)
        Me.rdlDepositos.TabIndex = 19
        '
        'lblPuntoVenta
        '
        Me.lblPuntoVenta.AutoSize = True
        Me.lblPuntoVenta.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPuntoVenta.Location = New System.Drawing.Point(4, 26)
        Me.lblPuntoVenta.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPuntoVenta.Name = "lblPuntoVenta"
        Me.lblPuntoVenta.Size = New System.Drawing.Size(109, 28)
        Me.lblPuntoVenta.TabIndex = 23
        Me.lblPuntoVenta.Text = "Punto Venta:"
        Me.lblPuntoVenta.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.Location = New System.Drawing.Point(121, 30)
        Me.cbxPtoVta.Margin = New System.Windows.Forms.Padding(4)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(236, 21)
        Me.cbxPtoVta.TabIndex = 24
        '
        'dtpFecha
        '
        Me.dtpFecha.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dtpFecha.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(121, 58)
        Me.dtpFecha.Margin = New System.Windows.Forms.Padding(4)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(236, 23)
        Me.dtpFecha.TabIndex = 21
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(4, 54)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(109, 32)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Fecha:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnAutModifFecha
        '
        Me.btnAutModifFecha.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnAutModifFecha.Image = CType(resources.GetObject("btnAutModifFecha.Image"), System.Drawing.Image)
        Me.btnAutModifFecha.Location = New System.Drawing.Point(365, 58)
        Me.btnAutModifFecha.Margin = New System.Windows.Forms.Padding(4)
        Me.btnAutModifFecha.Name = "btnAutModifFecha"
        Me.btnAutModifFecha.Size = New System.Drawing.Size(31, 24)
        Me.btnAutModifFecha.TabIndex = 25
        Me.btnAutModifFecha.UseVisualStyleBackColor = True
        '
        'spcFacturarCancelar
        '
        Me.spcFacturarCancelar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcFacturarCancelar.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcFacturarCancelar.IsSplitterFixed = True
        Me.spcFacturarCancelar.Location = New System.Drawing.Point(120, 89)
        Me.spcFacturarCancelar.Name = "spcFacturarCancelar"
        '
        'spcFacturarCancelar.Panel1
        '
        Me.spcFacturarCancelar.Panel1.Controls.Add(Me.btnFacturar)
        '
        'spcFacturarCancelar.Panel2
        '
        Me.spcFacturarCancelar.Panel2.Controls.Add(Me.btnCancelar)
        Me.spcFacturarCancelar.Size = New System.Drawing.Size(238, 35)
        Me.spcFacturarCancelar.SplitterDistance = 120
        Me.spcFacturarCancelar.TabIndex = 27
        '
        'btnFacturar
        '
        Me.btnFacturar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnFacturar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.btnFacturar.Location = New System.Drawing.Point(0, 0)
        Me.btnFacturar.Margin = New System.Windows.Forms.Padding(4)
        Me.btnFacturar.Name = "btnFacturar"
        Me.btnFacturar.Size = New System.Drawing.Size(120, 35)
        Me.btnFacturar.TabIndex = 27
        Me.btnFacturar.Text = "Facturar"
        Me.btnFacturar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnCancelar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.btnCancelar.Location = New System.Drawing.Point(0, 0)
        Me.btnCancelar.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(114, 35)
        Me.btnCancelar.TabIndex = 27
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'FrmElegirPtoVtaDeposito
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 127)
        Me.Controls.Add(Me.tlpFacturar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FrmElegirPtoVtaDeposito"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmConciliarPrueba"
        Me.tlpFacturar.ResumeLayout(False)
        Me.tlpFacturar.PerformLayout()
        CType(Me.rdlDepositos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcFacturarCancelar.Panel1.ResumeLayout(False)
        Me.spcFacturarCancelar.Panel2.ResumeLayout(False)
        CType(Me.spcFacturarCancelar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcFacturarCancelar.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlpFacturar As TableLayoutPanel
    Friend WithEvents Label3 As Label
    Friend WithEvents rdlDepositos As Telerik.WinControls.UI.RadDropDownList
    Friend WithEvents lblPuntoVenta As Label
    Friend WithEvents cbxPtoVta As ComboBox
    Friend WithEvents dtpFecha As DateTimePicker
    Friend WithEvents Label1 As Label
    Friend WithEvents btnAutModifFecha As Button
    Friend WithEvents spcFacturarCancelar As SplitContainer
    Friend WithEvents btnFacturar As Button
    Friend WithEvents btnCancelar As Button
    Friend WithEvents ErrorProvider1 As ErrorProvider
End Class
