<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPedidoDalvoRo
    Inherits FrmPedidoRadForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
     Protected Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPedidoDalvoRo))
        Me.btnAltaDeCliente = New System.Windows.Forms.Button()
        Me.ToolTipAltaDeCliente = New System.Windows.Forms.ToolTip(Me.components)
        Me.gbxDatosPedido.SuspendLayout()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbxDatosPedido
        '
        Me.gbxDatosPedido.Controls.Add(Me.btnAltaDeCliente)
        Me.gbxDatosPedido.Controls.SetChildIndex(Me.btnAltaDeCliente, 0)
        '
        'btnAltaDeCliente
        '
        Me.btnAltaDeCliente.CausesValidation = False
        Me.btnAltaDeCliente.Image = CType(resources.GetObject("btnAltaDeCliente.Image"), System.Drawing.Image)
        Me.btnAltaDeCliente.Location = New System.Drawing.Point(567, 140)
        Me.btnAltaDeCliente.Name = "btnAltaDeCliente"
        Me.btnAltaDeCliente.Size = New System.Drawing.Size(35, 29)
        Me.btnAltaDeCliente.TabIndex = 20
        Me.ToolTipAltaDeCliente.SetToolTip(Me.btnAltaDeCliente, "Dar de alta un nuevo cliente")
        Me.btnAltaDeCliente.UseVisualStyleBackColor = True
        '
        'ToolTipAltaDeCliente
        '
        Me.ToolTipAltaDeCliente.ToolTipTitle = "Alta de Cliente"
        '
        'FrmPedidoDalvoRo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.Name = "FrmPedidoDalvoRo"
        Me.RootElement.AccessibleDescription = Nothing
        Me.RootElement.AccessibleName = Nothing
        Me.RootElement.ApplyShapeToControl = True
        Me.RootElement.ForeColor = System.Drawing.Color.FromArgb(CType(CType(166, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(45, Byte), Integer))
        Me.RootElement.MaxSize = New System.Drawing.Size(800, 600)
        Me.gbxDatosPedido.ResumeLayout(False)
        Me.gbxDatosPedido.PerformLayout()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
