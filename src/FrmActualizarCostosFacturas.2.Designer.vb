<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmActualizarCostosFacturas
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
        Me.gbxFiltros = New System.Windows.Forms.GroupBox()
        Me.lblBusqueda = New System.Windows.Forms.Label()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.cbxSinCosto = New System.Windows.Forms.ComboBox()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.lblHasta = New System.Windows.Forms.Label()
        Me.lblConCosto = New System.Windows.Forms.Label()
        Me.lblDesde = New System.Windows.Forms.Label()
        Me.gbxResultados = New System.Windows.Forms.GroupBox()
        Me.btnActualizar = New System.Windows.Forms.Button()
        Me.lblRdoActualizacion = New System.Windows.Forms.Label()
        Me.lblRdoBusqueda = New System.Windows.Forms.Label()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.gbxFiltros.SuspendLayout()
        Me.gbxResultados.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbxFiltros
        '
        Me.gbxFiltros.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxFiltros.Controls.Add(Me.lblBusqueda)
        Me.gbxFiltros.Controls.Add(Me.btnBuscar)
        Me.gbxFiltros.Controls.Add(Me.cbxSinCosto)
        Me.gbxFiltros.Controls.Add(Me.dtpHasta)
        Me.gbxFiltros.Controls.Add(Me.dtpDesde)
        Me.gbxFiltros.Controls.Add(Me.lblHasta)
        Me.gbxFiltros.Controls.Add(Me.lblConCosto)
        Me.gbxFiltros.Controls.Add(Me.lblDesde)
        Me.gbxFiltros.Location = New System.Drawing.Point(12, 12)
        Me.gbxFiltros.Name = "gbxFiltros"
        Me.gbxFiltros.Size = New System.Drawing.Size(525, 122)
        Me.gbxFiltros.TabIndex = 0
        Me.gbxFiltros.TabStop = False
        Me.gbxFiltros.Text = "Búsqueda"
        '
        'lblBusqueda
        '
        Me.lblBusqueda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBusqueda.AutoEllipsis = True
        Me.lblBusqueda.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBusqueda.Location = New System.Drawing.Point(6, 16)
        Me.lblBusqueda.Name = "lblBusqueda"
        Me.lblBusqueda.Size = New System.Drawing.Size(435, 38)
        Me.lblBusqueda.TabIndex = 4
        Me.lblBusqueda.Text = "Indique el período de facturas a buscar y si desea sólo aquellas que aún no tiene" & _
    "n costo, o todas (se reemplazarán los costos ya registrados)."
        Me.lblBusqueda.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnBuscar
        '
        Me.btnBuscar.Location = New System.Drawing.Point(447, 51)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(64, 56)
        Me.btnBuscar.TabIndex = 3
        Me.btnBuscar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'cbxSinCosto
        '
        Me.cbxSinCosto.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSinCosto.FormattingEnabled = True
        Me.cbxSinCosto.Location = New System.Drawing.Point(85, 86)
        Me.cbxSinCosto.Name = "cbxSinCosto"
        Me.cbxSinCosto.Size = New System.Drawing.Size(336, 21)
        Me.cbxSinCosto.TabIndex = 2
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHasta.Location = New System.Drawing.Point(294, 58)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(127, 20)
        Me.dtpHasta.TabIndex = 1
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesde.Location = New System.Drawing.Point(85, 58)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(127, 20)
        Me.dtpDesde.TabIndex = 0
        '
        'lblHasta
        '
        Me.lblHasta.AutoSize = True
        Me.lblHasta.Location = New System.Drawing.Point(240, 62)
        Me.lblHasta.Name = "lblHasta"
        Me.lblHasta.Size = New System.Drawing.Size(38, 13)
        Me.lblHasta.TabIndex = 0
        Me.lblHasta.Text = "Hasta:"
        '
        'lblConCosto
        '
        Me.lblConCosto.AutoSize = True
        Me.lblConCosto.Location = New System.Drawing.Point(18, 89)
        Me.lblConCosto.Name = "lblConCosto"
        Me.lblConCosto.Size = New System.Drawing.Size(51, 13)
        Me.lblConCosto.TabIndex = 0
        Me.lblConCosto.Text = "Facturas:"
        '
        'lblDesde
        '
        Me.lblDesde.AutoSize = True
        Me.lblDesde.Location = New System.Drawing.Point(28, 62)
        Me.lblDesde.Name = "lblDesde"
        Me.lblDesde.Size = New System.Drawing.Size(41, 13)
        Me.lblDesde.TabIndex = 0
        Me.lblDesde.Text = "Desde:"
        '
        'gbxResultados
        '
        Me.gbxResultados.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxResultados.Controls.Add(Me.btnActualizar)
        Me.gbxResultados.Controls.Add(Me.lblRdoActualizacion)
        Me.gbxResultados.Controls.Add(Me.lblRdoBusqueda)
        Me.gbxResultados.Location = New System.Drawing.Point(12, 140)
        Me.gbxResultados.Name = "gbxResultados"
        Me.gbxResultados.Size = New System.Drawing.Size(525, 168)
        Me.gbxResultados.TabIndex = 1
        Me.gbxResultados.TabStop = False
        Me.gbxResultados.Text = "Resultados"
        '
        'btnActualizar
        '
        Me.btnActualizar.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.btnActualizar.Location = New System.Drawing.Point(154, 56)
        Me.btnActualizar.Name = "btnActualizar"
        Me.btnActualizar.Size = New System.Drawing.Size(211, 35)
        Me.btnActualizar.TabIndex = 0
        Me.btnActualizar.Text = "Actualizar Costos"
        Me.btnActualizar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnActualizar.UseVisualStyleBackColor = True
        '
        'lblRdoActualizacion
        '
        Me.lblRdoActualizacion.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRdoActualizacion.AutoEllipsis = True
        Me.lblRdoActualizacion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRdoActualizacion.Location = New System.Drawing.Point(14, 95)
        Me.lblRdoActualizacion.Name = "lblRdoActualizacion"
        Me.lblRdoActualizacion.Size = New System.Drawing.Size(497, 63)
        Me.lblRdoActualizacion.TabIndex = 0
        Me.lblRdoActualizacion.Text = "Se actualizaron 0 facturas."
        '
        'lblRdoBusqueda
        '
        Me.lblRdoBusqueda.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRdoBusqueda.AutoEllipsis = True
        Me.lblRdoBusqueda.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRdoBusqueda.Location = New System.Drawing.Point(14, 28)
        Me.lblRdoBusqueda.Name = "lblRdoBusqueda"
        Me.lblRdoBusqueda.Size = New System.Drawing.Size(497, 24)
        Me.lblRdoBusqueda.TabIndex = 0
        Me.lblRdoBusqueda.Text = "Se encontraron 0 facturas."
        '
        'btnCerrar
        '
        Me.btnCerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCerrar.Location = New System.Drawing.Point(415, 314)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(122, 23)
        Me.btnCerrar.TabIndex = 2
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'FrmActualizarCostosFacturas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(549, 349)
        Me.Controls.Add(Me.btnCerrar)
        Me.Controls.Add(Me.gbxResultados)
        Me.Controls.Add(Me.gbxFiltros)
        Me.KeyPreview = True
        Me.Name = "FrmActualizarCostosFacturas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Actualizar Costos de Facturas"
        Me.gbxFiltros.ResumeLayout(False)
        Me.gbxFiltros.PerformLayout()
        Me.gbxResultados.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
