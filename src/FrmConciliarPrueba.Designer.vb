<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmConciliarPrueba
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
        Me.components = New System.ComponentModel.Container()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.spcTodo = New System.Windows.Forms.SplitContainer()
        Me.gbxDatosOrig = New System.Windows.Forms.GroupBox()
        Me.lblNro = New System.Windows.Forms.Label()
        Me.lblFecha = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblCliente = New System.Windows.Forms.Label()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbxNuevosDatos = New System.Windows.Forms.GroupBox()
        Me.chkImprimirObservasiones = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.pnlFiscal = New System.Windows.Forms.Panel()
        Me.cbxFiscal = New System.Windows.Forms.ComboBox()
        Me.lblNroLoteFiscal = New System.Windows.Forms.Label()
        Me.lblFiscal = New System.Windows.Forms.Label()
        Me.lblLoteFiscal = New System.Windows.Forms.Label()
        Me.cbxLoteFiscal = New System.Windows.Forms.ComboBox()
        Me.lblComprobante = New System.Windows.Forms.Label()
        Me.txtNroFact = New System.Windows.Forms.TextBox()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.cbxTipo = New System.Windows.Forms.ComboBox()
        Dim FechaLabel As System.Windows.Forms.Label = New System.Windows.Forms.Label()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcTodo.Panel1.SuspendLayout()
        Me.spcTodo.Panel2.SuspendLayout()
        Me.spcTodo.SuspendLayout()
        Me.gbxDatosOrig.SuspendLayout()
        Me.gbxNuevosDatos.SuspendLayout()
        Me.pnlFiscal.SuspendLayout()
        Me.SuspendLayout()
        '
        'FechaLabel
        '
        FechaLabel.AutoSize = True
        FechaLabel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        FechaLabel.ForeColor = System.Drawing.Color.Black
        FechaLabel.Location = New System.Drawing.Point(155, 21)
        FechaLabel.Name = "FechaLabel"
        FechaLabel.Size = New System.Drawing.Size(45, 13)
        FechaLabel.TabIndex = 202
        FechaLabel.Text = "Fecha:"
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.Location = New System.Drawing.Point(262, 250)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelar.TabIndex = 10
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Location = New System.Drawing.Point(181, 250)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(75, 23)
        Me.btnAceptar.TabIndex = 11
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'erpError
        '
        Me.erpError.ContainerControl = Me
        '
        'spcTodo
        '
        Me.spcTodo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcTodo.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcTodo.Location = New System.Drawing.Point(10, 8)
        Me.spcTodo.Name = "spcTodo"
        Me.spcTodo.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcTodo.Panel1
        '
        Me.spcTodo.Panel1.Controls.Add(Me.gbxDatosOrig)
        '
        'spcTodo.Panel2
        '
        Me.spcTodo.Panel2.Controls.Add(Me.gbxNuevosDatos)
        Me.spcTodo.Size = New System.Drawing.Size(327, 241)
        Me.spcTodo.SplitterDistance = 99
        Me.spcTodo.TabIndex = 196
        '
        'gbxDatosOrig
        '
        Me.gbxDatosOrig.Controls.Add(Me.lblNro)
        Me.gbxDatosOrig.Controls.Add(Me.lblFecha)
        Me.gbxDatosOrig.Controls.Add(Me.Label3)
        Me.gbxDatosOrig.Controls.Add(Me.lblCliente)
        Me.gbxDatosOrig.Controls.Add(Me.lblTotal)
        Me.gbxDatosOrig.Controls.Add(Me.Label2)
        Me.gbxDatosOrig.Controls.Add(Me.Label6)
        Me.gbxDatosOrig.Controls.Add(Me.Label1)
        Me.gbxDatosOrig.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxDatosOrig.Location = New System.Drawing.Point(0, 0)
        Me.gbxDatosOrig.Name = "gbxDatosOrig"
        Me.gbxDatosOrig.Size = New System.Drawing.Size(327, 99)
        Me.gbxDatosOrig.TabIndex = 0
        Me.gbxDatosOrig.TabStop = False
        Me.gbxDatosOrig.Text = "Datos Originales"
        '
        'lblNro
        '
        Me.lblNro.AutoSize = True
        Me.lblNro.Location = New System.Drawing.Point(57, 23)
        Me.lblNro.Name = "lblNro"
        Me.lblNro.Size = New System.Drawing.Size(82, 13)
        Me.lblNro.TabIndex = 1
        Me.lblNro.Text = "0000-00000000"
        '
        'lblFecha
        '
        Me.lblFecha.AutoSize = True
        Me.lblFecha.Location = New System.Drawing.Point(202, 23)
        Me.lblFecha.Name = "lblFecha"
        Me.lblFecha.Size = New System.Drawing.Size(65, 13)
        Me.lblFecha.TabIndex = 2
        Me.lblFecha.Text = "99/99/9999"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(156, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Fecha:"
        '
        'lblCliente
        '
        Me.lblCliente.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCliente.AutoEllipsis = True
        Me.lblCliente.Location = New System.Drawing.Point(57, 48)
        Me.lblCliente.Name = "lblCliente"
        Me.lblCliente.Size = New System.Drawing.Size(263, 31)
        Me.lblCliente.TabIndex = 4
        Me.lblCliente.Text = "(Apellido y Nombre del Cliente)"
        '
        'lblTotal
        '
        Me.lblTotal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotal.AutoEllipsis = True
        Me.lblTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotal.Location = New System.Drawing.Point(90, 79)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(228, 13)
        Me.lblTotal.TabIndex = 5
        Me.lblTotal.Text = "$99999.99"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Importe Total:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Cliente:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(29, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(27, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Nro:"
        '
        'gbxNuevosDatos
        '
        Me.gbxNuevosDatos.Controls.Add(Me.chkImprimirObservasiones)
        Me.gbxNuevosDatos.Controls.Add(Me.Label7)
        Me.gbxNuevosDatos.Controls.Add(Me.pnlFiscal)
        Me.gbxNuevosDatos.Controls.Add(Me.lblComprobante)
        Me.gbxNuevosDatos.Controls.Add(FechaLabel)
        Me.gbxNuevosDatos.Controls.Add(Me.txtNroFact)
        Me.gbxNuevosDatos.Controls.Add(Me.dtpFecha)
        Me.gbxNuevosDatos.Controls.Add(Me.Label5)
        Me.gbxNuevosDatos.Controls.Add(Me.cbxPtoVta)
        Me.gbxNuevosDatos.Controls.Add(Me.cbxTipo)
        Me.gbxNuevosDatos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxNuevosDatos.Location = New System.Drawing.Point(0, 0)
        Me.gbxNuevosDatos.Name = "gbxNuevosDatos"
        Me.gbxNuevosDatos.Size = New System.Drawing.Size(327, 138)
        Me.gbxNuevosDatos.TabIndex = 0
        Me.gbxNuevosDatos.TabStop = False
        Me.gbxNuevosDatos.Text = "Nuevos Datos"
        '
        'chkImprimirObservasiones
        '
        Me.chkImprimirObservasiones.AutoSize = True
        Me.chkImprimirObservasiones.Location = New System.Drawing.Point(15, 75)
        Me.chkImprimirObservasiones.Name = "chkImprimirObservasiones"
        Me.chkImprimirObservasiones.Size = New System.Drawing.Size(124, 17)
        Me.chkImprimirObservasiones.TabIndex = 205
        Me.chkImprimirObservasiones.Text = "Imprimir Observación"
        Me.chkImprimirObservasiones.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(57, 21)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(36, 13)
        Me.Label7.TabIndex = 200
        Me.Label7.Text = "Tipo:"
        '
        'pnlFiscal
        '
        Me.pnlFiscal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFiscal.Controls.Add(Me.cbxFiscal)
        Me.pnlFiscal.Controls.Add(Me.lblNroLoteFiscal)
        Me.pnlFiscal.Controls.Add(Me.lblFiscal)
        Me.pnlFiscal.Controls.Add(Me.lblLoteFiscal)
        Me.pnlFiscal.Controls.Add(Me.cbxLoteFiscal)
        Me.pnlFiscal.Location = New System.Drawing.Point(11, 98)
        Me.pnlFiscal.Name = "pnlFiscal"
        Me.pnlFiscal.Size = New System.Drawing.Size(307, 30)
        Me.pnlFiscal.TabIndex = 204
        '
        'cbxFiscal
        '
        Me.cbxFiscal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFiscal.FormattingEnabled = True
        Me.cbxFiscal.Location = New System.Drawing.Point(53, 4)
        Me.cbxFiscal.Name = "cbxFiscal"
        Me.cbxFiscal.Size = New System.Drawing.Size(119, 21)
        Me.cbxFiscal.TabIndex = 0
        '
        'lblNroLoteFiscal
        '
        Me.lblNroLoteFiscal.AutoSize = True
        Me.lblNroLoteFiscal.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNroLoteFiscal.Location = New System.Drawing.Point(232, 7)
        Me.lblNroLoteFiscal.Name = "lblNroLoteFiscal"
        Me.lblNroLoteFiscal.Size = New System.Drawing.Size(25, 14)
        Me.lblNroLoteFiscal.TabIndex = 2
        Me.lblNroLoteFiscal.Text = "29"
        '
        'lblFiscal
        '
        Me.lblFiscal.AutoSize = True
        Me.lblFiscal.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFiscal.ForeColor = System.Drawing.Color.Black
        Me.lblFiscal.Location = New System.Drawing.Point(4, 8)
        Me.lblFiscal.Name = "lblFiscal"
        Me.lblFiscal.Size = New System.Drawing.Size(43, 13)
        Me.lblFiscal.TabIndex = 1
        Me.lblFiscal.Text = "Fiscal:"
        '
        'lblLoteFiscal
        '
        Me.lblLoteFiscal.AutoSize = True
        Me.lblLoteFiscal.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoteFiscal.ForeColor = System.Drawing.Color.Black
        Me.lblLoteFiscal.Location = New System.Drawing.Point(187, 8)
        Me.lblLoteFiscal.Name = "lblLoteFiscal"
        Me.lblLoteFiscal.Size = New System.Drawing.Size(36, 13)
        Me.lblLoteFiscal.TabIndex = 1
        Me.lblLoteFiscal.Text = "Lote:"
        '
        'cbxLoteFiscal
        '
        Me.cbxLoteFiscal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxLoteFiscal.FormattingEnabled = True
        Me.cbxLoteFiscal.Location = New System.Drawing.Point(235, 4)
        Me.cbxLoteFiscal.Name = "cbxLoteFiscal"
        Me.cbxLoteFiscal.Size = New System.Drawing.Size(54, 21)
        Me.cbxLoteFiscal.TabIndex = 3
        Me.cbxLoteFiscal.Visible = False
        '
        'lblComprobante
        '
        Me.lblComprobante.AutoSize = True
        Me.lblComprobante.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComprobante.ForeColor = System.Drawing.Color.Black
        Me.lblComprobante.Location = New System.Drawing.Point(12, 50)
        Me.lblComprobante.Name = "lblComprobante"
        Me.lblComprobante.Size = New System.Drawing.Size(81, 13)
        Me.lblComprobante.TabIndex = 197
        Me.lblComprobante.Text = "Nro. Factura:"
        '
        'txtNroFact
        '
        Me.txtNroFact.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNroFact.Location = New System.Drawing.Point(201, 45)
        Me.txtNroFact.MaxLength = 8
        Me.txtNroFact.Name = "txtNroFact"
        Me.txtNroFact.Size = New System.Drawing.Size(99, 21)
        Me.txtNroFact.TabIndex = 199
        Me.txtNroFact.Text = "00000000"
        '
        'dtpFecha
        '
        Me.dtpFecha.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(201, 18)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(99, 21)
        Me.dtpFecha.TabIndex = 203
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(185, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 13)
        Me.Label5.TabIndex = 198
        Me.Label5.Text = "-"
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(104, 46)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(79, 20)
        Me.cbxPtoVta.TabIndex = 196
        '
        'cbxTipo
        '
        Me.cbxTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxTipo.FormattingEnabled = True
        Me.cbxTipo.Location = New System.Drawing.Point(104, 18)
        Me.cbxTipo.Name = "cbxTipo"
        Me.cbxTipo.Size = New System.Drawing.Size(45, 21)
        Me.cbxTipo.TabIndex = 201
        '
        'FrmConciliarPrueba
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(349, 294)
        Me.Controls.Add(Me.spcTodo)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnCancelar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FrmConciliarPrueba"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmConciliarPrueba"
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.Panel1.ResumeLayout(False)
        Me.spcTodo.Panel2.ResumeLayout(False)
        CType(Me.spcTodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcTodo.ResumeLayout(False)
        Me.gbxDatosOrig.ResumeLayout(False)
        Me.gbxDatosOrig.PerformLayout()
        Me.gbxNuevosDatos.ResumeLayout(False)
        Me.gbxNuevosDatos.PerformLayout()
        Me.pnlFiscal.ResumeLayout(False)
        Me.pnlFiscal.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnCancelar As Button
    Friend WithEvents btnAceptar As Button
    Friend WithEvents erpError As ErrorProvider
    Friend WithEvents spcTodo As SplitContainer
    Friend WithEvents gbxDatosOrig As GroupBox
    Friend WithEvents lblNro As Label
    Friend WithEvents lblFecha As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents lblCliente As Label
    Friend WithEvents lblTotal As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents gbxNuevosDatos As GroupBox
    Friend WithEvents Label7 As Label
    Friend WithEvents pnlFiscal As Panel
    Friend WithEvents cbxFiscal As ComboBox
    Friend WithEvents lblNroLoteFiscal As Label
    Friend WithEvents lblFiscal As Label
    Friend WithEvents lblLoteFiscal As Label
    Friend WithEvents cbxLoteFiscal As ComboBox
    Friend WithEvents lblComprobante As Label
    Friend WithEvents txtNroFact As TextBox
    Friend WithEvents dtpFecha As DateTimePicker
    Friend WithEvents Label5 As Label
    Friend WithEvents cbxPtoVta As ComboBox
    Friend WithEvents cbxTipo As ComboBox
    Friend WithEvents chkImprimirObservasiones As CheckBox
End Class
