<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmContratoServicioExcepcion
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmContratoServicioExcepcion))
        Me.gbxExcepcion = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblContrato = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblCliente = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlEntrega = New System.Windows.Forms.Panel()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.cbxTipoPago = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtImporteEntr = New System.Windows.Forms.TextBox()
        Me.cbxClienteSuc = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnModificarClienteSuc = New System.Windows.Forms.Button()
        Me.btnAgregarClienteSuc = New System.Windows.Forms.Button()
        Me.dtpHorario = New System.Windows.Forms.DateTimePicker()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.pnlServicio = New System.Windows.Forms.Panel()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.txtImporteServ = New System.Windows.Forms.TextBox()
        Me.lblDia = New System.Windows.Forms.Label()
        Me.lblLimite = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbxServicio = New System.Windows.Forms.ComboBox()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.nudCantidad = New System.Windows.Forms.NumericUpDown()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnGuardar = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.gbxExcepcion.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlEntrega.SuspendLayout()
        Me.pnlServicio.SuspendLayout()
        CType(Me.nudCantidad, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbxExcepcion
        '
        Me.gbxExcepcion.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxExcepcion.Controls.Add(Me.Panel1)
        Me.gbxExcepcion.Controls.Add(Me.pnlEntrega)
        Me.gbxExcepcion.Controls.Add(Me.pnlServicio)
        Me.gbxExcepcion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxExcepcion.Location = New System.Drawing.Point(13, 13)
        Me.gbxExcepcion.Name = "gbxExcepcion"
        Me.gbxExcepcion.Size = New System.Drawing.Size(538, 293)
        Me.gbxExcepcion.TabIndex = 0
        Me.gbxExcepcion.TabStop = False
        Me.gbxExcepcion.Text = "Excepción de Contrato"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.lblContrato)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.lblCliente)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Location = New System.Drawing.Point(12, 20)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(515, 83)
        Me.Panel1.TabIndex = 270
        '
        'lblContrato
        '
        Me.lblContrato.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblContrato.AutoEllipsis = True
        Me.lblContrato.ForeColor = System.Drawing.Color.White
        Me.lblContrato.Location = New System.Drawing.Point(110, 33)
        Me.lblContrato.Name = "lblContrato"
        Me.lblContrato.Size = New System.Drawing.Size(400, 41)
        Me.lblContrato.TabIndex = 1
        Me.lblContrato.Text = "Contrato Actual:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(3, 33)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(101, 13)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "Contrato Actual:"
        '
        'lblCliente
        '
        Me.lblCliente.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCliente.AutoEllipsis = True
        Me.lblCliente.ForeColor = System.Drawing.Color.White
        Me.lblCliente.Location = New System.Drawing.Point(107, 11)
        Me.lblCliente.Name = "lblCliente"
        Me.lblCliente.Size = New System.Drawing.Size(403, 13)
        Me.lblCliente.TabIndex = 1
        Me.lblCliente.Text = "(Apellido y Nombre)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(52, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Cliente:"
        '
        'pnlEntrega
        '
        Me.pnlEntrega.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlEntrega.Controls.Add(Me.Label73)
        Me.pnlEntrega.Controls.Add(Me.cbxTipoPago)
        Me.pnlEntrega.Controls.Add(Me.Label8)
        Me.pnlEntrega.Controls.Add(Me.txtImporteEntr)
        Me.pnlEntrega.Controls.Add(Me.cbxClienteSuc)
        Me.pnlEntrega.Controls.Add(Me.Label7)
        Me.pnlEntrega.Controls.Add(Me.btnModificarClienteSuc)
        Me.pnlEntrega.Controls.Add(Me.btnAgregarClienteSuc)
        Me.pnlEntrega.Controls.Add(Me.dtpHorario)
        Me.pnlEntrega.Controls.Add(Me.Label75)
        Me.pnlEntrega.Location = New System.Drawing.Point(12, 197)
        Me.pnlEntrega.Name = "pnlEntrega"
        Me.pnlEntrega.Size = New System.Drawing.Size(515, 79)
        Me.pnlEntrega.TabIndex = 269
        '
        'Label73
        '
        Me.Label73.AutoSize = True
        Me.Label73.ForeColor = System.Drawing.Color.White
        Me.Label73.Location = New System.Drawing.Point(4, 17)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(130, 13)
        Me.Label73.TabIndex = 263
        Me.Label73.Text = "Domicilio de entrega:"
        '
        'cbxTipoPago
        '
        Me.cbxTipoPago.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxTipoPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipoPago.DropDownWidth = 300
        Me.cbxTipoPago.FormattingEnabled = True
        Me.cbxTipoPago.Location = New System.Drawing.Point(363, 43)
        Me.cbxTipoPago.Name = "cbxTipoPago"
        Me.cbxTipoPago.Size = New System.Drawing.Size(141, 21)
        Me.cbxTipoPago.TabIndex = 258
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.White
        Me.Label8.Location = New System.Drawing.Point(271, 46)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(86, 13)
        Me.Label8.TabIndex = 266
        Me.Label8.Text = "Tipo de pago:"
        '
        'txtImporteEntr
        '
        Me.txtImporteEntr.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtImporteEntr.Location = New System.Drawing.Point(204, 43)
        Me.txtImporteEntr.MaxLength = 50
        Me.txtImporteEntr.Name = "txtImporteEntr"
        Me.txtImporteEntr.Size = New System.Drawing.Size(64, 21)
        Me.txtImporteEntr.TabIndex = 267
        '
        'cbxClienteSuc
        '
        Me.cbxClienteSuc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxClienteSuc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxClienteSuc.DropDownWidth = 400
        Me.cbxClienteSuc.FormattingEnabled = True
        Me.cbxClienteSuc.Location = New System.Drawing.Point(136, 14)
        Me.cbxClienteSuc.Name = "cbxClienteSuc"
        Me.cbxClienteSuc.Size = New System.Drawing.Size(292, 21)
        Me.cbxClienteSuc.TabIndex = 259
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(140, 46)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(58, 13)
        Me.Label7.TabIndex = 265
        Me.Label7.Text = "Importe:"
        '
        'btnModificarClienteSuc
        '
        Me.btnModificarClienteSuc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnModificarClienteSuc.ForeColor = System.Drawing.Color.Black
        Me.btnModificarClienteSuc.Image = CType(resources.GetObject("btnModificarClienteSuc.Image"), System.Drawing.Image)
        Me.btnModificarClienteSuc.Location = New System.Drawing.Point(472, 10)
        Me.btnModificarClienteSuc.Name = "btnModificarClienteSuc"
        Me.btnModificarClienteSuc.Size = New System.Drawing.Size(32, 27)
        Me.btnModificarClienteSuc.TabIndex = 260
        Me.btnModificarClienteSuc.UseVisualStyleBackColor = True
        '
        'btnAgregarClienteSuc
        '
        Me.btnAgregarClienteSuc.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarClienteSuc.ForeColor = System.Drawing.Color.Black
        Me.btnAgregarClienteSuc.Image = CType(resources.GetObject("btnAgregarClienteSuc.Image"), System.Drawing.Image)
        Me.btnAgregarClienteSuc.Location = New System.Drawing.Point(434, 10)
        Me.btnAgregarClienteSuc.Name = "btnAgregarClienteSuc"
        Me.btnAgregarClienteSuc.Size = New System.Drawing.Size(32, 27)
        Me.btnAgregarClienteSuc.TabIndex = 261
        Me.btnAgregarClienteSuc.UseVisualStyleBackColor = True
        '
        'dtpHorario
        '
        Me.dtpHorario.CustomFormat = "HH:mm"
        Me.dtpHorario.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpHorario.Location = New System.Drawing.Point(64, 43)
        Me.dtpHorario.Name = "dtpHorario"
        Me.dtpHorario.ShowUpDown = True
        Me.dtpHorario.Size = New System.Drawing.Size(72, 21)
        Me.dtpHorario.TabIndex = 262
        Me.dtpHorario.Value = New Date(2014, 2, 17, 12, 0, 0, 0)
        '
        'Label75
        '
        Me.Label75.AutoSize = True
        Me.Label75.ForeColor = System.Drawing.Color.White
        Me.Label75.Location = New System.Drawing.Point(8, 46)
        Me.Label75.Name = "Label75"
        Me.Label75.Size = New System.Drawing.Size(54, 13)
        Me.Label75.TabIndex = 264
        Me.Label75.Text = "Horario:"
        '
        'pnlServicio
        '
        Me.pnlServicio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlServicio.Controls.Add(Me.Label67)
        Me.pnlServicio.Controls.Add(Me.txtImporteServ)
        Me.pnlServicio.Controls.Add(Me.lblDia)
        Me.pnlServicio.Controls.Add(Me.lblLimite)
        Me.pnlServicio.Controls.Add(Me.Label3)
        Me.pnlServicio.Controls.Add(Me.Label1)
        Me.pnlServicio.Controls.Add(Me.cbxServicio)
        Me.pnlServicio.Controls.Add(Me.dtpFecha)
        Me.pnlServicio.Controls.Add(Me.Label4)
        Me.pnlServicio.Controls.Add(Me.nudCantidad)
        Me.pnlServicio.Location = New System.Drawing.Point(12, 112)
        Me.pnlServicio.Name = "pnlServicio"
        Me.pnlServicio.Size = New System.Drawing.Size(515, 76)
        Me.pnlServicio.TabIndex = 268
        '
        'Label67
        '
        Me.Label67.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label67.AutoSize = True
        Me.Label67.ForeColor = System.Drawing.Color.White
        Me.Label67.Location = New System.Drawing.Point(251, 43)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(58, 13)
        Me.Label67.TabIndex = 239
        Me.Label67.Text = "Importe:"
        '
        'txtImporteServ
        '
        Me.txtImporteServ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtImporteServ.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtImporteServ.Location = New System.Drawing.Point(315, 40)
        Me.txtImporteServ.MaxLength = 50
        Me.txtImporteServ.Name = "txtImporteServ"
        Me.txtImporteServ.Size = New System.Drawing.Size(64, 21)
        Me.txtImporteServ.TabIndex = 238
        '
        'lblDia
        '
        Me.lblDia.AutoSize = True
        Me.lblDia.ForeColor = System.Drawing.Color.White
        Me.lblDia.Location = New System.Drawing.Point(251, 15)
        Me.lblDia.Name = "lblDia"
        Me.lblDia.Size = New System.Drawing.Size(36, 13)
        Me.lblDia.TabIndex = 1
        Me.lblDia.Text = "(Día)"
        '
        'lblLimite
        '
        Me.lblLimite.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLimite.AutoEllipsis = True
        Me.lblLimite.Font = New System.Drawing.Font("Verdana", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLimite.ForeColor = System.Drawing.Color.White
        Me.lblLimite.Location = New System.Drawing.Point(112, 62)
        Me.lblLimite.Name = "lblLimite"
        Me.lblLimite.Size = New System.Drawing.Size(392, 13)
        Me.lblLimite.TabIndex = 1
        Me.lblLimite.Text = "(Horario Límite)"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(4, 43)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Servicio:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(61, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Fecha:"
        '
        'cbxServicio
        '
        Me.cbxServicio.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxServicio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxServicio.DropDownWidth = 350
        Me.cbxServicio.FormattingEnabled = True
        Me.cbxServicio.Location = New System.Drawing.Point(64, 40)
        Me.cbxServicio.Name = "cbxServicio"
        Me.cbxServicio.Size = New System.Drawing.Size(181, 21)
        Me.cbxServicio.TabIndex = 3
        '
        'dtpFecha
        '
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(112, 9)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(133, 21)
        Me.dtpFecha.TabIndex = 0
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(385, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Cantidad:"
        '
        'nudCantidad
        '
        Me.nudCantidad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudCantidad.Location = New System.Drawing.Point(451, 40)
        Me.nudCantidad.Name = "nudCantidad"
        Me.nudCantidad.Size = New System.Drawing.Size(53, 21)
        Me.nudCantidad.TabIndex = 2
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancelar.Location = New System.Drawing.Point(476, 315)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelar.TabIndex = 6
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnGuardar
        '
        Me.btnGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGuardar.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnGuardar.Location = New System.Drawing.Point(395, 315)
        Me.btnGuardar.Name = "btnGuardar"
        Me.btnGuardar.Size = New System.Drawing.Size(75, 23)
        Me.btnGuardar.TabIndex = 5
        Me.btnGuardar.Text = "Guardar"
        Me.btnGuardar.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'FrmContratoServicioExcepcion
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(563, 350)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnGuardar)
        Me.Controls.Add(Me.gbxExcepcion)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.White
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FrmContratoServicioExcepcion"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Excepción de Contrato"
        Me.gbxExcepcion.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlEntrega.ResumeLayout(False)
        Me.pnlEntrega.PerformLayout()
        Me.pnlServicio.ResumeLayout(False)
        Me.pnlServicio.PerformLayout()
        CType(Me.nudCantidad, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbxExcepcion As System.Windows.Forms.GroupBox
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents btnGuardar As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents dtpFecha As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents nudCantidad As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCliente As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents cbxServicio As System.Windows.Forms.ComboBox
    Friend WithEvents txtImporteEntr As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbxTipoPago As System.Windows.Forms.ComboBox
    Friend WithEvents dtpHorario As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnModificarClienteSuc As System.Windows.Forms.Button
    Friend WithEvents btnAgregarClienteSuc As System.Windows.Forms.Button
    Friend WithEvents cbxClienteSuc As System.Windows.Forms.ComboBox
    Friend WithEvents Label73 As System.Windows.Forms.Label
    Friend WithEvents Label75 As System.Windows.Forms.Label
    Friend WithEvents pnlEntrega As System.Windows.Forms.Panel
    Friend WithEvents pnlServicio As System.Windows.Forms.Panel
    Friend WithEvents Label67 As System.Windows.Forms.Label
    Friend WithEvents txtImporteServ As System.Windows.Forms.TextBox
    Friend WithEvents lblDia As System.Windows.Forms.Label
    Friend WithEvents lblContrato As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblLimite As Label
End Class
