<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAnularFacturas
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
        Dim FechaLabel As System.Windows.Forms.Label
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbxTipo = New System.Windows.Forms.ComboBox()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtNroDesde = New System.Windows.Forms.TextBox()
        Me.lblComprobante = New System.Windows.Forms.Label()
        Me.gbxFacturas = New System.Windows.Forms.GroupBox()
        Me.btnAnular = New System.Windows.Forms.Button()
        Me.txtNroHasta = New System.Windows.Forms.TextBox()
        Me.lblPtoVta = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtMotivoAnulacion = New System.Windows.Forms.TextBox()
        FechaLabel = New System.Windows.Forms.Label()
        Me.gbxFacturas.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FechaLabel
        '
        FechaLabel.AutoSize = True
        FechaLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        FechaLabel.ForeColor = System.Drawing.Color.Black
        FechaLabel.Location = New System.Drawing.Point(215, 28)
        FechaLabel.Name = "FechaLabel"
        FechaLabel.Size = New System.Drawing.Size(81, 13)
        FechaLabel.TabIndex = 22
        FechaLabel.Text = "Vencimiento:"
        '
        'dtpFecha
        '
        Me.dtpFecha.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(305, 25)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(99, 21)
        Me.dtpFecha.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(47, 28)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(36, 13)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "Tipo:"
        '
        'cbxTipo
        '
        Me.cbxTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxTipo.FormattingEnabled = True
        Me.cbxTipo.Location = New System.Drawing.Point(99, 25)
        Me.cbxTipo.Name = "cbxTipo"
        Me.cbxTipo.Size = New System.Drawing.Size(45, 21)
        Me.cbxTipo.TabIndex = 0
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(99, 58)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(59, 20)
        Me.cbxPtoVta.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(164, 60)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 13)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "-"
        '
        'txtNroDesde
        '
        Me.txtNroDesde.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNroDesde.Location = New System.Drawing.Point(182, 57)
        Me.txtNroDesde.MaxLength = 8
        Me.txtNroDesde.Name = "txtNroDesde"
        Me.txtNroDesde.Size = New System.Drawing.Size(89, 21)
        Me.txtNroDesde.TabIndex = 3
        Me.txtNroDesde.Text = "00000000"
        '
        'lblComprobante
        '
        Me.lblComprobante.AutoSize = True
        Me.lblComprobante.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComprobante.ForeColor = System.Drawing.Color.Black
        Me.lblComprobante.Location = New System.Drawing.Point(11, 60)
        Me.lblComprobante.Name = "lblComprobante"
        Me.lblComprobante.Size = New System.Drawing.Size(72, 13)
        Me.lblComprobante.TabIndex = 17
        Me.lblComprobante.Text = "Desde Nro:"
        '
        'gbxFacturas
        '
        Me.gbxFacturas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxFacturas.Controls.Add(Me.txtMotivoAnulacion)
        Me.gbxFacturas.Controls.Add(Me.Label2)
        Me.gbxFacturas.Controls.Add(Me.btnAnular)
        Me.gbxFacturas.Controls.Add(Me.cbxTipo)
        Me.gbxFacturas.Controls.Add(Me.cbxPtoVta)
        Me.gbxFacturas.Controls.Add(FechaLabel)
        Me.gbxFacturas.Controls.Add(Me.Label5)
        Me.gbxFacturas.Controls.Add(Me.Label7)
        Me.gbxFacturas.Controls.Add(Me.txtNroHasta)
        Me.gbxFacturas.Controls.Add(Me.txtNroDesde)
        Me.gbxFacturas.Controls.Add(Me.lblPtoVta)
        Me.gbxFacturas.Controls.Add(Me.Label1)
        Me.gbxFacturas.Controls.Add(Me.lblComprobante)
        Me.gbxFacturas.Controls.Add(Me.dtpFecha)
        Me.gbxFacturas.Location = New System.Drawing.Point(12, 12)
        Me.gbxFacturas.Name = "gbxFacturas"
        Me.gbxFacturas.Size = New System.Drawing.Size(453, 247)
        Me.gbxFacturas.TabIndex = 0
        Me.gbxFacturas.TabStop = False
        Me.gbxFacturas.Text = "Facturas Vencidas a Anular"
        '
        'btnAnular
        '
        Me.btnAnular.Location = New System.Drawing.Point(305, 209)
        Me.btnAnular.Name = "btnAnular"
        Me.btnAnular.Size = New System.Drawing.Size(136, 26)
        Me.btnAnular.TabIndex = 5
        Me.btnAnular.Text = "Anular Facturas"
        Me.btnAnular.UseVisualStyleBackColor = True
        '
        'txtNroHasta
        '
        Me.txtNroHasta.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNroHasta.Location = New System.Drawing.Point(352, 57)
        Me.txtNroHasta.MaxLength = 8
        Me.txtNroHasta.Name = "txtNroHasta"
        Me.txtNroHasta.Size = New System.Drawing.Size(89, 21)
        Me.txtNroHasta.TabIndex = 4
        Me.txtNroHasta.Text = "00000000"
        '
        'lblPtoVta
        '
        Me.lblPtoVta.AutoSize = True
        Me.lblPtoVta.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPtoVta.ForeColor = System.Drawing.Color.Black
        Me.lblPtoVta.Location = New System.Drawing.Point(302, 61)
        Me.lblPtoVta.Name = "lblPtoVta"
        Me.lblPtoVta.Size = New System.Drawing.Size(44, 13)
        Me.lblPtoVta.TabIndex = 17
        Me.lblPtoVta.Text = "0000 -"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(277, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(19, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "a:"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 105)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(126, 13)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Motivo de Anulación:"
        '
        'txtMotivoAnulacion
        '
        Me.txtMotivoAnulacion.Location = New System.Drawing.Point(14, 133)
        Me.txtMotivoAnulacion.Multiline = True
        Me.txtMotivoAnulacion.Name = "txtMotivoAnulacion"
        Me.txtMotivoAnulacion.Size = New System.Drawing.Size(424, 70)
        Me.txtMotivoAnulacion.TabIndex = 24
        Me.txtMotivoAnulacion.Text = "VENCIDA"
        '
        'FrmAnularFacturas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(477, 271)
        Me.Controls.Add(Me.gbxFacturas)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmAnularFacturas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Anular Facturas Vencidas"
        Me.gbxFacturas.ResumeLayout(False)
        Me.gbxFacturas.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cbxTipo As System.Windows.Forms.ComboBox
    Friend WithEvents cbxPtoVta As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtNroDesde As System.Windows.Forms.TextBox
    Friend WithEvents lblComprobante As System.Windows.Forms.Label
    Friend WithEvents gbxFacturas As System.Windows.Forms.GroupBox
    Friend WithEvents btnAnular As System.Windows.Forms.Button
    Friend WithEvents txtNroHasta As System.Windows.Forms.TextBox
    Friend WithEvents lblPtoVta As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents txtMotivoAnulacion As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
