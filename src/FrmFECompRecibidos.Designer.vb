<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFECompRecibidos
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFECompRecibidos))
        Me.dgvFacturas = New System.Windows.Forms.DataGridView()
        Me.colFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPtoVta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNroDesde = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNroHasta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCodAutorizacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTipoDoc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNroDoc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDenominacionEmisor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTipoCambio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMoneda = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpNetoGravado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpNetoNoGravado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpOpExentas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIVA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCargada = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMotivo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSeleccionar = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.lblCantNoBD = New System.Windows.Forms.Label()
        Me.btnSeleccionarArchivo = New System.Windows.Forms.Button()
        Me.btnEnviarMail = New System.Windows.Forms.Button()
        Me.ckbSeleccionarTodos = New System.Windows.Forms.CheckBox()
        Me.btnInfoFormato = New System.Windows.Forms.Button()
        Me.pnInfoFormato = New System.Windows.Forms.Panel()
        Me.lblInfoFormato = New System.Windows.Forms.Label()
        Me.pbxInfoFormato = New System.Windows.Forms.PictureBox()
        CType(Me.dgvFacturas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnInfoFormato.SuspendLayout()
        CType(Me.pbxInfoFormato, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvFacturas
        '
        Me.dgvFacturas.AllowUserToAddRows = False
        Me.dgvFacturas.AllowUserToDeleteRows = False
        Me.dgvFacturas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvFacturas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvFacturas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFacturas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colFecha, Me.colTipo, Me.colPtoVta, Me.colNroDesde, Me.colNroHasta, Me.colCodAutorizacion, Me.colTipoDoc, Me.colNroDoc, Me.colDenominacionEmisor, Me.colTipoCambio, Me.colMoneda, Me.colImpNetoGravado, Me.colImpNetoNoGravado, Me.colImpOpExentas, Me.colIVA, Me.colImpTotal, Me.colCargada, Me.colMotivo, Me.colSeleccionar})
        Me.dgvFacturas.Location = New System.Drawing.Point(12, 39)
        Me.dgvFacturas.MultiSelect = False
        Me.dgvFacturas.Name = "dgvFacturas"
        Me.dgvFacturas.ReadOnly = True
        Me.dgvFacturas.RowHeadersVisible = False
        Me.dgvFacturas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvFacturas.Size = New System.Drawing.Size(865, 523)
        Me.dgvFacturas.TabIndex = 26
        '
        'colFecha
        '
        Me.colFecha.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colFecha.DataPropertyName = "Fecha"
        Me.colFecha.HeaderText = "Fecha"
        Me.colFecha.Name = "colFecha"
        Me.colFecha.ReadOnly = True
        Me.colFecha.Width = 62
        '
        'colTipo
        '
        Me.colTipo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colTipo.DataPropertyName = "Tipo"
        Me.colTipo.HeaderText = "Tipo"
        Me.colTipo.Name = "colTipo"
        Me.colTipo.ReadOnly = True
        Me.colTipo.Width = 53
        '
        'colPtoVta
        '
        Me.colPtoVta.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPtoVta.DataPropertyName = "Punto de Venta"
        Me.colPtoVta.HeaderText = "Punto de Venta"
        Me.colPtoVta.Name = "colPtoVta"
        Me.colPtoVta.ReadOnly = True
        Me.colPtoVta.Width = 97
        '
        'colNroDesde
        '
        Me.colNroDesde.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colNroDesde.DataPropertyName = "Número Desde"
        Me.colNroDesde.HeaderText = "Número Desde"
        Me.colNroDesde.Name = "colNroDesde"
        Me.colNroDesde.ReadOnly = True
        Me.colNroDesde.Width = 95
        '
        'colNroHasta
        '
        Me.colNroHasta.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colNroHasta.DataPropertyName = "Número Hasta"
        Me.colNroHasta.HeaderText = "Número Hasta"
        Me.colNroHasta.Name = "colNroHasta"
        Me.colNroHasta.ReadOnly = True
        Me.colNroHasta.Width = 92
        '
        'colCodAutorizacion
        '
        Me.colCodAutorizacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCodAutorizacion.DataPropertyName = "Cód# Autorización"
        Me.colCodAutorizacion.HeaderText = "Cód. Autorización"
        Me.colCodAutorizacion.Name = "colCodAutorizacion"
        Me.colCodAutorizacion.ReadOnly = True
        Me.colCodAutorizacion.Width = 105
        '
        'colTipoDoc
        '
        Me.colTipoDoc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colTipoDoc.DataPropertyName = "Tipo Doc# Emisor"
        Me.colTipoDoc.HeaderText = "Tipo Doc. Emisor"
        Me.colTipoDoc.Name = "colTipoDoc"
        Me.colTipoDoc.ReadOnly = True
        Me.colTipoDoc.Width = 104
        '
        'colNroDoc
        '
        Me.colNroDoc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colNroDoc.DataPropertyName = "Nro# Doc# Emisor"
        Me.colNroDoc.HeaderText = "Nro. Doc. Emisor"
        Me.colNroDoc.Name = "colNroDoc"
        Me.colNroDoc.ReadOnly = True
        Me.colNroDoc.Width = 103
        '
        'colDenominacionEmisor
        '
        Me.colDenominacionEmisor.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colDenominacionEmisor.DataPropertyName = "Denominación Emisor"
        Me.colDenominacionEmisor.HeaderText = "Denominación Emisor"
        Me.colDenominacionEmisor.Name = "colDenominacionEmisor"
        Me.colDenominacionEmisor.ReadOnly = True
        Me.colDenominacionEmisor.Width = 123
        '
        'colTipoCambio
        '
        Me.colTipoCambio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colTipoCambio.DataPropertyName = "Tipo Cambio"
        Me.colTipoCambio.HeaderText = "Tipo Cambio"
        Me.colTipoCambio.Name = "colTipoCambio"
        Me.colTipoCambio.ReadOnly = True
        Me.colTipoCambio.Width = 84
        '
        'colMoneda
        '
        Me.colMoneda.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colMoneda.DataPropertyName = "Moneda"
        Me.colMoneda.HeaderText = "Moneda"
        Me.colMoneda.Name = "colMoneda"
        Me.colMoneda.ReadOnly = True
        Me.colMoneda.Width = 71
        '
        'colImpNetoGravado
        '
        Me.colImpNetoGravado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImpNetoGravado.DataPropertyName = "Imp# Neto Gravado"
        Me.colImpNetoGravado.HeaderText = "Imp. Neto Gravado"
        Me.colImpNetoGravado.Name = "colImpNetoGravado"
        Me.colImpNetoGravado.ReadOnly = True
        Me.colImpNetoGravado.Width = 112
        '
        'colImpNetoNoGravado
        '
        Me.colImpNetoNoGravado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImpNetoNoGravado.DataPropertyName = "Imp# Neto No Gravado"
        Me.colImpNetoNoGravado.HeaderText = "Imp. Neto No Gravado"
        Me.colImpNetoNoGravado.Name = "colImpNetoNoGravado"
        Me.colImpNetoNoGravado.ReadOnly = True
        Me.colImpNetoNoGravado.Width = 90
        '
        'colImpOpExentas
        '
        Me.colImpOpExentas.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImpOpExentas.DataPropertyName = "Imp# Op# Exentas"
        Me.colImpOpExentas.HeaderText = "Imp. Op. Exentas"
        Me.colImpOpExentas.Name = "colImpOpExentas"
        Me.colImpOpExentas.ReadOnly = True
        Me.colImpOpExentas.Width = 104
        '
        'colIVA
        '
        Me.colIVA.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colIVA.DataPropertyName = "IVA"
        DataGridViewCellStyle1.Format = "C2"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.colIVA.DefaultCellStyle = DataGridViewCellStyle1
        Me.colIVA.HeaderText = "IVA"
        Me.colIVA.Name = "colIVA"
        Me.colIVA.ReadOnly = True
        Me.colIVA.Width = 49
        '
        'colImpTotal
        '
        Me.colImpTotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colImpTotal.DataPropertyName = "Imp# Total"
        Me.colImpTotal.HeaderText = "Imp. Total"
        Me.colImpTotal.Name = "colImpTotal"
        Me.colImpTotal.ReadOnly = True
        Me.colImpTotal.Width = 73
        '
        'colCargada
        '
        Me.colCargada.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCargada.DataPropertyName = "Factura Cargada"
        Me.colCargada.HeaderText = "Factura Cargada"
        Me.colCargada.Name = "colCargada"
        Me.colCargada.ReadOnly = True
        Me.colCargada.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colCargada.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colCargada.Width = 83
        '
        'colMotivo
        '
        Me.colMotivo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colMotivo.DataPropertyName = "motivo"
        Me.colMotivo.HeaderText = "Motivo"
        Me.colMotivo.Name = "colMotivo"
        Me.colMotivo.ReadOnly = True
        Me.colMotivo.Width = 64
        '
        'colSeleccionar
        '
        Me.colSeleccionar.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colSeleccionar.HeaderText = "Seleccionar"
        Me.colSeleccionar.Name = "colSeleccionar"
        Me.colSeleccionar.ReadOnly = True
        Me.colSeleccionar.Width = 69
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'lblCantNoBD
        '
        Me.lblCantNoBD.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCantNoBD.AutoSize = True
        Me.lblCantNoBD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCantNoBD.ForeColor = System.Drawing.Color.Red
        Me.lblCantNoBD.Location = New System.Drawing.Point(12, 568)
        Me.lblCantNoBD.Name = "lblCantNoBD"
        Me.lblCantNoBD.Size = New System.Drawing.Size(44, 16)
        Me.lblCantNoBD.TabIndex = 33
        Me.lblCantNoBD.Text = "# 100"
        Me.lblCantNoBD.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSeleccionarArchivo
        '
        Me.btnSeleccionarArchivo.Image = CType(resources.GetObject("btnSeleccionarArchivo.Image"), System.Drawing.Image)
        Me.btnSeleccionarArchivo.Location = New System.Drawing.Point(15, 3)
        Me.btnSeleccionarArchivo.Name = "btnSeleccionarArchivo"
        Me.btnSeleccionarArchivo.Size = New System.Drawing.Size(78, 30)
        Me.btnSeleccionarArchivo.TabIndex = 34
        Me.btnSeleccionarArchivo.Text = "Archivo..."
        Me.btnSeleccionarArchivo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSeleccionarArchivo.UseVisualStyleBackColor = True
        '
        'btnEnviarMail
        '
        Me.btnEnviarMail.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEnviarMail.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEnviarMail.ForeColor = System.Drawing.Color.Black
        Me.btnEnviarMail.Location = New System.Drawing.Point(786, 6)
        Me.btnEnviarMail.Name = "btnEnviarMail"
        Me.btnEnviarMail.Size = New System.Drawing.Size(84, 24)
        Me.btnEnviarMail.TabIndex = 36
        Me.btnEnviarMail.Tag = "Se enviará mail a todos los proveedores cuyas facturas no se encuentran en BD"
        Me.btnEnviarMail.Text = "Enviar Mail"
        Me.btnEnviarMail.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEnviarMail.UseVisualStyleBackColor = True
        '
        'ckbSeleccionarTodos
        '
        Me.ckbSeleccionarTodos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ckbSeleccionarTodos.AutoSize = True
        Me.ckbSeleccionarTodos.Location = New System.Drawing.Point(648, 11)
        Me.ckbSeleccionarTodos.Name = "ckbSeleccionarTodos"
        Me.ckbSeleccionarTodos.Size = New System.Drawing.Size(115, 17)
        Me.ckbSeleccionarTodos.TabIndex = 37
        Me.ckbSeleccionarTodos.Tag = "Seleccionar todos los comprobantes que no se encuentren en BD"
        Me.ckbSeleccionarTodos.Text = "Seleccionar Todos"
        Me.ckbSeleccionarTodos.UseVisualStyleBackColor = True
        '
        'btnInfoFormato
        '
        Me.btnInfoFormato.Image = CType(resources.GetObject("btnInfoFormato.Image"), System.Drawing.Image)
        Me.btnInfoFormato.Location = New System.Drawing.Point(99, 6)
        Me.btnInfoFormato.Name = "btnInfoFormato"
        Me.btnInfoFormato.Size = New System.Drawing.Size(25, 25)
        Me.btnInfoFormato.TabIndex = 38
        Me.btnInfoFormato.Tag = "Ver Información del formato del archivo"
        Me.btnInfoFormato.UseVisualStyleBackColor = True
        '
        'pnInfoFormato
        '
        Me.pnInfoFormato.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnInfoFormato.Controls.Add(Me.lblInfoFormato)
        Me.pnInfoFormato.Controls.Add(Me.pbxInfoFormato)
        Me.pnInfoFormato.Location = New System.Drawing.Point(117, 34)
        Me.pnInfoFormato.Name = "pnInfoFormato"
        Me.pnInfoFormato.Size = New System.Drawing.Size(573, 213)
        Me.pnInfoFormato.TabIndex = 39
        Me.pnInfoFormato.Visible = False
        '
        'lblInfoFormato
        '
        Me.lblInfoFormato.AutoSize = True
        Me.lblInfoFormato.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfoFormato.Location = New System.Drawing.Point(3, 6)
        Me.lblInfoFormato.Name = "lblInfoFormato"
        Me.lblInfoFormato.Size = New System.Drawing.Size(425, 26)
        Me.lblInfoFormato.TabIndex = 1
        Me.lblInfoFormato.Text = "Recuerde que debe eliminar la primer fila del archivo descargado de AFIP" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(como se muestra" &
    " en la imagen):"
        '
        'pbxInfoFormato
        '
        Me.pbxInfoFormato.Image = My.Resources.Resources.MisComprobantes
        Me.pbxInfoFormato.Location = New System.Drawing.Point(3, 36)
        Me.pbxInfoFormato.Name = "pbxInfoFormato"
        Me.pbxInfoFormato.Size = New System.Drawing.Size(567, 173)
        Me.pbxInfoFormato.TabIndex = 0
        Me.pbxInfoFormato.TabStop = False
        '
        'FrmFECompRecibidos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(882, 593)
        Me.Controls.Add(Me.pnInfoFormato)
        Me.Controls.Add(Me.btnInfoFormato)
        Me.Controls.Add(Me.ckbSeleccionarTodos)
        Me.Controls.Add(Me.btnEnviarMail)
        Me.Controls.Add(Me.btnSeleccionarArchivo)
        Me.Controls.Add(Me.lblCantNoBD)
        Me.Controls.Add(Me.dgvFacturas)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(898, 632)
        Me.Name = "FrmFECompRecibidos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Consultar Comprobantes Recibidos Afip Web Service"
        CType(Me.dgvFacturas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnInfoFormato.ResumeLayout(False)
        Me.pnInfoFormato.PerformLayout()
        CType(Me.pbxInfoFormato, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvFacturas As DataGridView
    Friend WithEvents ErrorProvider1 As ErrorProvider
    Friend WithEvents lblCantNoBD As Label
    Friend WithEvents btnSeleccionarArchivo As Button
    Friend WithEvents btnEnviarMail As Button
    Friend WithEvents ckbSeleccionarTodos As CheckBox
    Friend WithEvents colFecha As DataGridViewTextBoxColumn
    Friend WithEvents colTipo As DataGridViewTextBoxColumn
    Friend WithEvents colPtoVta As DataGridViewTextBoxColumn
    Friend WithEvents colNroDesde As DataGridViewTextBoxColumn
    Friend WithEvents colNroHasta As DataGridViewTextBoxColumn
    Friend WithEvents colCodAutorizacion As DataGridViewTextBoxColumn
    Friend WithEvents colTipoDoc As DataGridViewTextBoxColumn
    Friend WithEvents colNroDoc As DataGridViewTextBoxColumn
    Friend WithEvents colDenominacionEmisor As DataGridViewTextBoxColumn
    Friend WithEvents colTipoCambio As DataGridViewTextBoxColumn
    Friend WithEvents colMoneda As DataGridViewTextBoxColumn
    Friend WithEvents colImpNetoGravado As DataGridViewTextBoxColumn
    Friend WithEvents colImpNetoNoGravado As DataGridViewTextBoxColumn
    Friend WithEvents colImpOpExentas As DataGridViewTextBoxColumn
    Friend WithEvents colIVA As DataGridViewTextBoxColumn
    Friend WithEvents colImpTotal As DataGridViewTextBoxColumn
    Friend WithEvents colCargada As DataGridViewTextBoxColumn
    Friend WithEvents colMotivo As DataGridViewTextBoxColumn
    Friend WithEvents colSeleccionar As DataGridViewCheckBoxColumn
    Friend WithEvents btnInfoFormato As Button
    Friend WithEvents pnInfoFormato As Panel
    Friend WithEvents lblInfoFormato As Label
    Friend WithEvents pbxInfoFormato As PictureBox
End Class
