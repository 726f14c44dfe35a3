<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigurarGiftCard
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
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.gbxEstado = New System.Windows.Forms.GroupBox()
        Me.lstEstado = New System.Windows.Forms.ListBox()
        Me.gbxConfig = New System.Windows.Forms.GroupBox()
        Me.lblCuenta = New System.Windows.Forms.Label()
        Me.txtCuenta = New System.Windows.Forms.TextBox()
        Me.btnBuscarCuenta = New System.Windows.Forms.Button()
        Me.btnQuitarCuenta = New System.Windows.Forms.Button()
        Me.chkActivar = New System.Windows.Forms.CheckBox()
        Me.lblAyudaCuenta = New System.Windows.Forms.Label()
        Me.btnConfigurar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.gbxEstado.SuspendLayout()
        Me.gbxConfig.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblTitulo.Location = New System.Drawing.Point(12, 12)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(220, 16)
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "Configuración de Gift Cards"
        '
        'gbxEstado
        '
        Me.gbxEstado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbxEstado.Controls.Add(Me.lstEstado)
        Me.gbxEstado.Location = New System.Drawing.Point(12, 38)
        Me.gbxEstado.Name = "gbxEstado"
        Me.gbxEstado.Size = New System.Drawing.Size(560, 150)
        Me.gbxEstado.TabIndex = 1
        Me.gbxEstado.TabStop = False
        Me.gbxEstado.Text = "Estado actual"
        '
        'lstEstado
        '
        Me.lstEstado.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstEstado.FormattingEnabled = True
        Me.lstEstado.HorizontalScrollbar = True
        Me.lstEstado.IntegralHeight = False
        Me.lstEstado.Location = New System.Drawing.Point(3, 16)
        Me.lstEstado.Name = "lstEstado"
        Me.lstEstado.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.lstEstado.Size = New System.Drawing.Size(554, 131)
        Me.lstEstado.TabIndex = 0
        '
        'gbxConfig
        '
        Me.gbxConfig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxConfig.Controls.Add(Me.lblAyudaCuenta)
        Me.gbxConfig.Controls.Add(Me.chkActivar)
        Me.gbxConfig.Controls.Add(Me.btnQuitarCuenta)
        Me.gbxConfig.Controls.Add(Me.btnBuscarCuenta)
        Me.gbxConfig.Controls.Add(Me.txtCuenta)
        Me.gbxConfig.Controls.Add(Me.lblCuenta)
        Me.gbxConfig.Location = New System.Drawing.Point(12, 194)
        Me.gbxConfig.Name = "gbxConfig"
        Me.gbxConfig.Size = New System.Drawing.Size(560, 110)
        Me.gbxConfig.TabIndex = 2
        Me.gbxConfig.TabStop = False
        Me.gbxConfig.Text = "Configuración"
        '
        'lblCuenta
        '
        Me.lblCuenta.AutoSize = True
        Me.lblCuenta.Location = New System.Drawing.Point(9, 26)
        Me.lblCuenta.Name = "lblCuenta"
        Me.lblCuenta.Size = New System.Drawing.Size(95, 13)
        Me.lblCuenta.TabIndex = 0
        Me.lblCuenta.Text = "Cuenta contable:"
        '
        'txtCuenta
        '
        Me.txtCuenta.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCuenta.Location = New System.Drawing.Point(110, 23)
        Me.txtCuenta.Name = "txtCuenta"
        Me.txtCuenta.ReadOnly = True
        Me.txtCuenta.Size = New System.Drawing.Size(370, 21)
        Me.txtCuenta.TabIndex = 1
        Me.txtCuenta.TabStop = False
        '
        'btnBuscarCuenta
        '
        Me.btnBuscarCuenta.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBuscarCuenta.Location = New System.Drawing.Point(486, 22)
        Me.btnBuscarCuenta.Name = "btnBuscarCuenta"
        Me.btnBuscarCuenta.Size = New System.Drawing.Size(32, 23)
        Me.btnBuscarCuenta.TabIndex = 2
        Me.btnBuscarCuenta.Text = "..."
        Me.btnBuscarCuenta.UseVisualStyleBackColor = True
        '
        'btnQuitarCuenta
        '
        Me.btnQuitarCuenta.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnQuitarCuenta.Location = New System.Drawing.Point(522, 22)
        Me.btnQuitarCuenta.Name = "btnQuitarCuenta"
        Me.btnQuitarCuenta.Size = New System.Drawing.Size(26, 23)
        Me.btnQuitarCuenta.TabIndex = 3
        Me.btnQuitarCuenta.Text = "X"
        Me.btnQuitarCuenta.UseVisualStyleBackColor = True
        '
        'lblAyudaCuenta
        '
        Me.lblAyudaCuenta.AutoSize = True
        Me.lblAyudaCuenta.ForeColor = System.Drawing.Color.DimGray
        Me.lblAyudaCuenta.Location = New System.Drawing.Point(107, 46)
        Me.lblAyudaCuenta.Name = "lblAyudaCuenta"
        Me.lblAyudaCuenta.Size = New System.Drawing.Size(430, 13)
        Me.lblAyudaCuenta.TabIndex = 2
        Me.lblAyudaCuenta.Text = "Debe ser una cuenta de PASIVO: la gift card vendida es plata que se debe, no una " & _
            "venta."
        '
        'chkActivar
        '
        Me.chkActivar.AutoSize = True
        Me.chkActivar.Checked = True
        Me.chkActivar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkActivar.Location = New System.Drawing.Point(110, 74)
        Me.chkActivar.Name = "chkActivar"
        Me.chkActivar.Size = New System.Drawing.Size(310, 17)
        Me.chkActivar.TabIndex = 3
        Me.chkActivar.Text = "Activar la funcionalidad de Gift Cards al configurar"
        Me.chkActivar.UseVisualStyleBackColor = True
        '
        'btnConfigurar
        '
        Me.btnConfigurar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfigurar.Location = New System.Drawing.Point(354, 314)
        Me.btnConfigurar.Name = "btnConfigurar"
        Me.btnConfigurar.Size = New System.Drawing.Size(137, 30)
        Me.btnConfigurar.TabIndex = 3
        Me.btnConfigurar.Text = "Configurar"
        Me.btnConfigurar.UseVisualStyleBackColor = True
        '
        'btnCerrar
        '
        Me.btnCerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCerrar.Location = New System.Drawing.Point(497, 314)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(75, 30)
        Me.btnCerrar.TabIndex = 4
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'FrmConfigurarGiftCard
        '
        Me.AcceptButton = Me.btnConfigurar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(584, 356)
        Me.Controls.Add(Me.btnCerrar)
        Me.Controls.Add(Me.btnConfigurar)
        Me.Controls.Add(Me.gbxConfig)
        Me.Controls.Add(Me.gbxEstado)
        Me.Controls.Add(Me.lblTitulo)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(600, 395)
        Me.Name = "FrmConfigurarGiftCard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuración de Gift Cards"
        Me.gbxEstado.ResumeLayout(False)
        Me.gbxConfig.ResumeLayout(False)
        Me.gbxConfig.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents gbxEstado As System.Windows.Forms.GroupBox
    Friend WithEvents lstEstado As System.Windows.Forms.ListBox
    Friend WithEvents gbxConfig As System.Windows.Forms.GroupBox
    Friend WithEvents lblCuenta As System.Windows.Forms.Label
    Friend WithEvents txtCuenta As System.Windows.Forms.TextBox
    Friend WithEvents btnBuscarCuenta As System.Windows.Forms.Button
    Friend WithEvents btnQuitarCuenta As System.Windows.Forms.Button
    Friend WithEvents lblAyudaCuenta As System.Windows.Forms.Label
    Friend WithEvents chkActivar As System.Windows.Forms.CheckBox
    Friend WithEvents btnConfigurar As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
End Class
