Partial Public Class FrmAdmFacturasVta
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAdmFacturasVta))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tbcPestanias = New System.Windows.Forms.TabControl()
        Me.tbpFacturas = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chbActivarFiltros = New System.Windows.Forms.CheckBox()
        Me.pnlFiltros = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbxSucursal = New System.Windows.Forms.ComboBox()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tsFactura = New System.Windows.Forms.ToolStrip()
        Me.tsdFactura = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnNuevaFac = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacturaPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacturaAzul = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsSeparadorCheques = New System.Windows.Forms.ToolStripSeparator()
        Me.btnDevolverChequeRechazado = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnNotaDeCreditoPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.spcInfoFacturas = New System.Windows.Forms.SplitContainer()
        Me.lblTextoInformativo = New System.Windows.Forms.Label()
        Me.spcFacturas = New System.Windows.Forms.SplitContainer()
        Me.gbxFacturas = New System.Windows.Forms.GroupBox()
        Me.dgvFacturas = New System.Windows.Forms.DataGridView()
        Me.colImg = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Tipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFacNro = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCliente = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colClienteSucursal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.totalDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colListaPrecios = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCondicionVenta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTicketProforma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCuotas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCuotaImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDeuda = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFechaUltCobro = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUltLiq = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLegajo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SucursalNombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UsuarioNombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFacSucursal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.observacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFacturaRelacionada = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCae = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsFacturas = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnFacNotaCredDevol = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPreNotaDeCreditoPorDevolucion = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacNotaCredConc = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnNotaDeCreditoPorConceptoPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacNotaDebito = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnNotaDeDebitoPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSepFac2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnImprimirSinGarantia = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImprimirFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImprimirSinPrecios = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImprimirFacturaA4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImprimirGiftCard = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacImprimirCopia = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImprimirContratoCredito = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFirmarFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEnviarMailFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImprimirComanda = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsSepOrdenEntrega = New System.Windows.Forms.ToolStripSeparator()
        Me.btnGenerarOrdenEntrega = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSepFacSuperUsu = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacModificarVendedor = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModifFormaPago = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarNro = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarVencimiento = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarObservacion = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEnviarFiscal = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnConvertirAFacturaElect = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSuperUsuario = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFacReasiento = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnComanda = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnConciliarPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAnularFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminarFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnActualizarElvafen = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnVerVencimientos = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnActualizarPrecios = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCargarFacturaFicticia = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnDistBelvitix = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCzImprimirChequera = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCzImprimirRemito = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCzImprimirRemitoSinValor = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCzImprimirRemitoFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCzModificarLegajo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCzModificarFecha = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnFiscal = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxLineas = New System.Windows.Forms.GroupBox()
        Me.chkFoto = New System.Windows.Forms.CheckBox()
        Me.spcFacAbajo = New System.Windows.Forms.SplitContainer()
        Me.spcDetalleLineas = New System.Windows.Forms.SplitContainer()
        Me.pbxFoto = New System.Windows.Forms.PictureBox()
        Me.dgvFacturaLineas = New System.Windows.Forms.DataGridView()
        Me.Cantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.codBarra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Precio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bonificacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFacLinInteres = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IVA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SubTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.producto_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trabajo_orden_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.promocion_linea_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.producto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLinFacturaLinea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsFacturaLinea = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnVerVencimientosFL = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxImpuestos = New System.Windows.Forms.GroupBox()
        Me.dgvFacturaImpuesto = New System.Windows.Forms.DataGridView()
        Me.colImpuestoImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvPagos = New System.Windows.Forms.DataGridView()
        Me.formapagoDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.importeDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImportePesos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmsFormaPago = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CambiarVencimientoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbcPestanias.SuspendLayout()
        Me.tbpFacturas.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.pnlFiltros.SuspendLayout()
        Me.tsFactura.SuspendLayout()
        CType(Me.spcInfoFacturas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcInfoFacturas.Panel1.SuspendLayout()
        Me.spcInfoFacturas.Panel2.SuspendLayout()
        Me.spcInfoFacturas.SuspendLayout()
        CType(Me.spcFacturas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcFacturas.Panel1.SuspendLayout()
        Me.spcFacturas.Panel2.SuspendLayout()
        Me.spcFacturas.SuspendLayout()
        Me.gbxFacturas.SuspendLayout()
        CType(Me.dgvFacturas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsFacturas.SuspendLayout()
        Me.gbxLineas.SuspendLayout()
        CType(Me.spcFacAbajo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcFacAbajo.Panel1.SuspendLayout()
        Me.spcFacAbajo.Panel2.SuspendLayout()
        Me.spcFacAbajo.SuspendLayout()
        CType(Me.spcDetalleLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcDetalleLineas.Panel1.SuspendLayout()
        Me.spcDetalleLineas.Panel2.SuspendLayout()
        Me.spcDetalleLineas.SuspendLayout()
        CType(Me.pbxFoto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvFacturaLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsFacturaLinea.SuspendLayout()
        Me.gbxImpuestos.SuspendLayout()
        CType(Me.dgvFacturaImpuesto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsFormaPago.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbcPestanias
        '
        Me.tbcPestanias.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbcPestanias.Controls.Add(Me.tbpFacturas)
        Me.tbcPestanias.Location = New System.Drawing.Point(0, 0)
        Me.tbcPestanias.Name = "tbcPestanias"
        Me.tbcPestanias.SelectedIndex = 0
        Me.tbcPestanias.Size = New System.Drawing.Size(884, 669)
        Me.tbcPestanias.TabIndex = 0
        '
        'tbpFacturas
        '
        Me.tbpFacturas.Controls.Add(Me.GroupBox1)
        Me.tbpFacturas.Controls.Add(Me.spcInfoFacturas)
        Me.tbpFacturas.Location = New System.Drawing.Point(4, 22)
        Me.tbpFacturas.Name = "tbpFacturas"
        Me.tbpFacturas.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpFacturas.Size = New System.Drawing.Size(876, 643)
        Me.tbpFacturas.TabIndex = 0
        Me.tbpFacturas.Text = "Facturas"
        Me.tbpFacturas.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.chbActivarFiltros)
        Me.GroupBox1.Controls.Add(Me.pnlFiltros)
        Me.GroupBox1.Controls.Add(Me.tsFactura)
        Me.GroupBox1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(870, 46)
        Me.GroupBox1.TabIndex = 65
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Buscar"
        '
        'chbActivarFiltros
        '
        Me.chbActivarFiltros.AutoSize = True
        Me.chbActivarFiltros.Location = New System.Drawing.Point(616, 20)
        Me.chbActivarFiltros.Name = "chbActivarFiltros"
        Me.chbActivarFiltros.Size = New System.Drawing.Size(104, 17)
        Me.chbActivarFiltros.TabIndex = 177
        Me.chbActivarFiltros.Text = "Activar Filtros"
        Me.chbActivarFiltros.UseVisualStyleBackColor = True
        Me.chbActivarFiltros.Visible = False
        '
        'pnlFiltros
        '
        Me.pnlFiltros.Controls.Add(Me.Label2)
        Me.pnlFiltros.Controls.Add(Me.cbxSucursal)
        Me.pnlFiltros.Controls.Add(Me.dtpDesde)
        Me.pnlFiltros.Controls.Add(Me.dtpHasta)
        Me.pnlFiltros.Controls.Add(Me.btnBuscar)
        Me.pnlFiltros.Controls.Add(Me.Label1)
        Me.pnlFiltros.Controls.Add(Me.Label3)
        Me.pnlFiltros.Location = New System.Drawing.Point(3, 13)
        Me.pnlFiltros.Name = "pnlFiltros"
        Me.pnlFiltros.Size = New System.Drawing.Size(587, 30)
        Me.pnlFiltros.TabIndex = 178
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(3, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 13)
        Me.Label2.TabIndex = 170
        Me.Label2.Text = "Desde:"
        '
        'cbxSucursal
        '
        Me.cbxSucursal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSucursal.FormattingEnabled = True
        Me.cbxSucursal.Location = New System.Drawing.Point(380, 5)
        Me.cbxSucursal.Name = "cbxSucursal"
        Me.cbxSucursal.Size = New System.Drawing.Size(152, 21)
        Me.cbxSucursal.TabIndex = 176
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpDesde.Location = New System.Drawing.Point(54, 5)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(98, 21)
        Me.dtpDesde.TabIndex = 169
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpHasta.Location = New System.Drawing.Point(205, 5)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(98, 21)
        Me.dtpHasta.TabIndex = 171
        '
        'btnBuscar
        '
        Me.btnBuscar.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscar.ForeColor = System.Drawing.Color.Black
        Me.btnBuscar.Image = CType(resources.GetObject("btnBuscar.Image"), System.Drawing.Image)
        Me.btnBuscar.Location = New System.Drawing.Point(547, 1)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(28, 28)
        Me.btnBuscar.TabIndex = 174
        Me.btnBuscar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnBuscar, "Refrescar (F3)")
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(158, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 172
        Me.Label1.Text = "Hasta:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(315, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 172
        Me.Label3.Text = "Sucursal:"
        '
        'tsFactura
        '
        Me.tsFactura.Dock = System.Windows.Forms.DockStyle.None
        Me.tsFactura.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsFactura.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsdFactura})
        Me.tsFactura.Location = New System.Drawing.Point(740, 15)
        Me.tsFactura.Name = "tsFactura"
        Me.tsFactura.Size = New System.Drawing.Size(94, 27)
        Me.tsFactura.TabIndex = 175
        Me.tsFactura.Text = "ToolStrip1"
        '
        'tsdFactura
        '
        Me.tsdFactura.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnNuevaFac, Me.btnFacturaPrueba, Me.btnFacturaAzul, Me.tsSeparadorCheques, Me.btnDevolverChequeRechazado, Me.btnNotaDeCreditoPrueba})
        Me.tsdFactura.Image = CType(resources.GetObject("tsdFactura.Image"), System.Drawing.Image)
        Me.tsdFactura.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsdFactura.Name = "tsdFactura"
        Me.tsdFactura.Size = New System.Drawing.Size(82, 24)
        Me.tsdFactura.Text = "Agregar"
        '
        'btnNuevaFac
        '
        Me.btnNuevaFac.Name = "btnNuevaFac"
        Me.btnNuevaFac.Size = New System.Drawing.Size(198, 22)
        Me.btnNuevaFac.Text = "Factura"
        '
        'btnFacturaPrueba
        '
        Me.btnFacturaPrueba.Name = "btnFacturaPrueba"
        Me.btnFacturaPrueba.Size = New System.Drawing.Size(198, 22)
        Me.btnFacturaPrueba.Text = "Factura Prueba"
        '
        'btnFacturaAzul
        '
        Me.btnFacturaAzul.Name = "btnFacturaAzul"
        Me.btnFacturaAzul.Size = New System.Drawing.Size(198, 22)
        Me.btnFacturaAzul.Text = "Factura Azul"
        '
        'tsSeparadorCheques
        '
        Me.tsSeparadorCheques.Name = "tsSeparadorCheques"
        Me.tsSeparadorCheques.Size = New System.Drawing.Size(195, 6)
        '
        'btnDevolverChequeRechazado
        '
        Me.btnDevolverChequeRechazado.Name = "btnDevolverChequeRechazado"
        Me.btnDevolverChequeRechazado.Size = New System.Drawing.Size(198, 22)
        Me.btnDevolverChequeRechazado.Text = "Devolver Cheque"
        '
        'btnNotaDeCreditoPrueba
        '
        Me.btnNotaDeCreditoPrueba.Name = "btnNotaDeCreditoPrueba"
        Me.btnNotaDeCreditoPrueba.Size = New System.Drawing.Size(198, 22)
        Me.btnNotaDeCreditoPrueba.Text = "Nota de Crédito Prueba"
        '
        'spcInfoFacturas
        '
        Me.spcInfoFacturas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcInfoFacturas.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcInfoFacturas.IsSplitterFixed = True
        Me.spcInfoFacturas.Location = New System.Drawing.Point(2, 52)
        Me.spcInfoFacturas.Name = "spcInfoFacturas"
        Me.spcInfoFacturas.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcInfoFacturas.Panel1
        '
        Me.spcInfoFacturas.Panel1.Controls.Add(Me.lblTextoInformativo)
        Me.spcInfoFacturas.Panel1Collapsed = True
        '
        'spcInfoFacturas.Panel2
        '
        Me.spcInfoFacturas.Panel2.Controls.Add(Me.spcFacturas)
        Me.spcInfoFacturas.Size = New System.Drawing.Size(871, 588)
        Me.spcInfoFacturas.SplitterDistance = 25
        Me.spcInfoFacturas.TabIndex = 67
        '
        'lblTextoInformativo
        '
        Me.lblTextoInformativo.AutoSize = True
        Me.lblTextoInformativo.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTextoInformativo.ForeColor = System.Drawing.Color.Red
        Me.lblTextoInformativo.Location = New System.Drawing.Point(38, 4)
        Me.lblTextoInformativo.Name = "lblTextoInformativo"
        Me.lblTextoInformativo.Size = New System.Drawing.Size(57, 17)
        Me.lblTextoInformativo.TabIndex = 1
        Me.lblTextoInformativo.Text = "Label4"
        '
        'spcFacturas
        '
        Me.spcFacturas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcFacturas.Location = New System.Drawing.Point(0, 0)
        Me.spcFacturas.Name = "spcFacturas"
        Me.spcFacturas.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcFacturas.Panel1
        '
        Me.spcFacturas.Panel1.Controls.Add(Me.gbxFacturas)
        '
        'spcFacturas.Panel2
        '
        Me.spcFacturas.Panel2.Controls.Add(Me.gbxLineas)
        Me.spcFacturas.Size = New System.Drawing.Size(871, 588)
        Me.spcFacturas.SplitterDistance = 239
        Me.spcFacturas.SplitterWidth = 8
        Me.spcFacturas.TabIndex = 66
        '
        'gbxFacturas
        '
        Me.gbxFacturas.Controls.Add(Me.dgvFacturas)
        Me.gbxFacturas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxFacturas.Location = New System.Drawing.Point(0, 0)
        Me.gbxFacturas.Name = "gbxFacturas"
        Me.gbxFacturas.Size = New System.Drawing.Size(871, 239)
        Me.gbxFacturas.TabIndex = 1
        Me.gbxFacturas.TabStop = False
        Me.gbxFacturas.Text = "Facturas"
        '
        'dgvFacturas
        '
        Me.dgvFacturas.AllowUserToAddRows = False
        Me.dgvFacturas.AllowUserToDeleteRows = False
        Me.dgvFacturas.AllowUserToOrderColumns = True
        Me.dgvFacturas.AllowUserToResizeRows = False
        Me.dgvFacturas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvFacturas.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvFacturas.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvFacturas.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvFacturas.ColumnHeadersHeight = 29
        Me.dgvFacturas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colImg, Me.Tipo, Me.DataGridViewTextBoxColumn5, Me.colFacNro, Me.colCliente, Me.colClienteSucursal, Me.totalDataGridView, Me.colListaPrecios, Me.colCondicionVenta, Me.colTicketProforma, Me.colEstado, Me.colPago, Me.colCuotas, Me.colCuotaImporte, Me.colDeuda, Me.colFechaUltCobro, Me.colUltLiq, Me.colLegajo, Me.SucursalNombre, Me.UsuarioNombre, Me.colFacSucursal, Me.observacion, Me.colOE, Me.colFacturaRelacionada, Me.colCae})
        Me.dgvFacturas.ContextMenuStrip = Me.cmsFacturas
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvFacturas.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgvFacturas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFacturas.Location = New System.Drawing.Point(3, 16)
        Me.dgvFacturas.MultiSelect = False
        Me.dgvFacturas.Name = "dgvFacturas"
        Me.dgvFacturas.ReadOnly = True
        Me.dgvFacturas.RowHeadersVisible = False
        Me.dgvFacturas.RowHeadersWidth = 51
        Me.dgvFacturas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvFacturas.Size = New System.Drawing.Size(865, 220)
        Me.dgvFacturas.TabIndex = 14
        '
        'colImg
        '
        Me.colImg.HeaderText = ""
        Me.colImg.Name = "colImg"
        Me.colImg.ReadOnly = True
        Me.colImg.Width = 5
        '
        'Tipo
        '
        Me.Tipo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Tipo.DataPropertyName = "v_PrefijoTipo"
        Me.Tipo.HeaderText = "Tipo"
        Me.Tipo.MinimumWidth = 6
        Me.Tipo.Name = "Tipo"
        Me.Tipo.ReadOnly = True
        Me.Tipo.Visible = False
        Me.Tipo.Width = 53
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.DataGridViewTextBoxColumn5.DataPropertyName = "fecha"
        Me.DataGridViewTextBoxColumn5.HeaderText = "Fecha"
        Me.DataGridViewTextBoxColumn5.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Width = 62
        '
        'colFacNro
        '
        Me.colFacNro.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colFacNro.DataPropertyName = "v_PrefijoTipoNro"
        Me.colFacNro.HeaderText = "Número"
        Me.colFacNro.MinimumWidth = 6
        Me.colFacNro.Name = "colFacNro"
        Me.colFacNro.ReadOnly = True
        Me.colFacNro.Width = 69
        '
        'colCliente
        '
        Me.colCliente.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCliente.DataPropertyName = "vEntidadApeYNom"
        Me.colCliente.HeaderText = "Cliente"
        Me.colCliente.MinimumWidth = 6
        Me.colCliente.Name = "colCliente"
        Me.colCliente.ReadOnly = True
        Me.colCliente.Width = 64
        '
        'colClienteSucursal
        '
        Me.colClienteSucursal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colClienteSucursal.DataPropertyName = "vClienteSucNombDirecc"
        Me.colClienteSucursal.HeaderText = "Cliente Sucursal"
        Me.colClienteSucursal.Name = "colClienteSucursal"
        Me.colClienteSucursal.ReadOnly = True
        Me.colClienteSucursal.Width = 108
        '
        'totalDataGridView
        '
        Me.totalDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.totalDataGridView.DataPropertyName = "v_TotalFactura"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle3.Format = "C2"
        DataGridViewCellStyle3.NullValue = Nothing
        Me.totalDataGridView.DefaultCellStyle = DataGridViewCellStyle3
        Me.totalDataGridView.HeaderText = "Total"
        Me.totalDataGridView.MinimumWidth = 6
        Me.totalDataGridView.Name = "totalDataGridView"
        Me.totalDataGridView.ReadOnly = True
        Me.totalDataGridView.Width = 56
        '
        'colListaPrecios
        '
        Me.colListaPrecios.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colListaPrecios.DataPropertyName = "vListaPrecioNombre"
        Me.colListaPrecios.HeaderText = "Lista de Precios"
        Me.colListaPrecios.Name = "colListaPrecios"
        Me.colListaPrecios.ReadOnly = True
        Me.colListaPrecios.Width = 107
        '
        'colCondicionVenta
        '
        Me.colCondicionVenta.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCondicionVenta.DataPropertyName = "vCondicionVentaAdic"
        Me.colCondicionVenta.HeaderText = "Cond. Venta"
        Me.colCondicionVenta.Name = "colCondicionVenta"
        Me.colCondicionVenta.ReadOnly = True
        Me.colCondicionVenta.Width = 91
        '
        'colTicketProforma
        '
        Me.colTicketProforma.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colTicketProforma.DataPropertyName = "ticket_proforma"
        Me.colTicketProforma.HeaderText = "Nro. Pedido"
        Me.colTicketProforma.MinimumWidth = 6
        Me.colTicketProforma.Name = "colTicketProforma"
        Me.colTicketProforma.ReadOnly = True
        Me.colTicketProforma.Width = 88
        '
        'colEstado
        '
        Me.colEstado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colEstado.DataPropertyName = "v_Estado"
        Me.colEstado.HeaderText = "Estado"
        Me.colEstado.MinimumWidth = 6
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        Me.colEstado.Visible = False
        Me.colEstado.Width = 65
        '
        'colPago
        '
        Me.colPago.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colPago.DataPropertyName = "v_MostrarUnPago"
        Me.colPago.HeaderText = "Pago"
        Me.colPago.MinimumWidth = 6
        Me.colPago.Name = "colPago"
        Me.colPago.ReadOnly = True
        Me.colPago.Visible = False
        Me.colPago.Width = 57
        '
        'colCuotas
        '
        Me.colCuotas.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCuotas.DataPropertyName = "v_Cuotas"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colCuotas.DefaultCellStyle = DataGridViewCellStyle4
        Me.colCuotas.HeaderText = "Cuotas"
        Me.colCuotas.MinimumWidth = 6
        Me.colCuotas.Name = "colCuotas"
        Me.colCuotas.ReadOnly = True
        Me.colCuotas.Visible = False
        Me.colCuotas.Width = 65
        '
        'colCuotaImporte
        '
        Me.colCuotaImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCuotaImporte.DataPropertyName = "v_CuotaImporte"
        DataGridViewCellStyle5.Format = "C2"
        Me.colCuotaImporte.DefaultCellStyle = DataGridViewCellStyle5
        Me.colCuotaImporte.HeaderText = "Cuota"
        Me.colCuotaImporte.MinimumWidth = 6
        Me.colCuotaImporte.Name = "colCuotaImporte"
        Me.colCuotaImporte.ReadOnly = True
        Me.colCuotaImporte.Visible = False
        Me.colCuotaImporte.Width = 60
        '
        'colDeuda
        '
        Me.colDeuda.DataPropertyName = "v_DeudaTotal"
        DataGridViewCellStyle6.Format = "C2"
        Me.colDeuda.DefaultCellStyle = DataGridViewCellStyle6
        Me.colDeuda.HeaderText = "Deuda"
        Me.colDeuda.MinimumWidth = 6
        Me.colDeuda.Name = "colDeuda"
        Me.colDeuda.ReadOnly = True
        Me.colDeuda.Visible = False
        Me.colDeuda.Width = 64
        '
        'colFechaUltCobro
        '
        Me.colFechaUltCobro.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colFechaUltCobro.DataPropertyName = "v_UltCobro"
        Me.colFechaUltCobro.HeaderText = "Ult.Cuota"
        Me.colFechaUltCobro.MinimumWidth = 6
        Me.colFechaUltCobro.Name = "colFechaUltCobro"
        Me.colFechaUltCobro.ReadOnly = True
        Me.colFechaUltCobro.Visible = False
        Me.colFechaUltCobro.Width = 76
        '
        'colUltLiq
        '
        Me.colUltLiq.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colUltLiq.DataPropertyName = "v_UltLiquidacion"
        Me.colUltLiq.HeaderText = "Ult.Liq."
        Me.colUltLiq.MinimumWidth = 6
        Me.colUltLiq.Name = "colUltLiq"
        Me.colUltLiq.ReadOnly = True
        Me.colUltLiq.Visible = False
        Me.colUltLiq.Width = 65
        '
        'colLegajo
        '
        Me.colLegajo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colLegajo.DataPropertyName = "ticket_proforma"
        Me.colLegajo.HeaderText = "Legajo"
        Me.colLegajo.MinimumWidth = 6
        Me.colLegajo.Name = "colLegajo"
        Me.colLegajo.ReadOnly = True
        Me.colLegajo.Visible = False
        Me.colLegajo.Width = 64
        '
        'SucursalNombre
        '
        Me.SucursalNombre.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.SucursalNombre.DataPropertyName = "v_SucursalNombre"
        Me.SucursalNombre.HeaderText = "Sucursal"
        Me.SucursalNombre.MinimumWidth = 6
        Me.SucursalNombre.Name = "SucursalNombre"
        Me.SucursalNombre.ReadOnly = True
        Me.SucursalNombre.Visible = False
        Me.SucursalNombre.Width = 73
        '
        'UsuarioNombre
        '
        Me.UsuarioNombre.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.UsuarioNombre.DataPropertyName = "v_ApeyNom"
        Me.UsuarioNombre.HeaderText = "Vendedor"
        Me.UsuarioNombre.MinimumWidth = 6
        Me.UsuarioNombre.Name = "UsuarioNombre"
        Me.UsuarioNombre.ReadOnly = True
        Me.UsuarioNombre.Width = 78
        '
        'colFacSucursal
        '
        Me.colFacSucursal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colFacSucursal.DataPropertyName = "v_SucursalNombreSimple"
        Me.colFacSucursal.HeaderText = "Sucursal"
        Me.colFacSucursal.MinimumWidth = 6
        Me.colFacSucursal.Name = "colFacSucursal"
        Me.colFacSucursal.ReadOnly = True
        Me.colFacSucursal.Width = 73
        '
        'observacion
        '
        Me.observacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.observacion.DataPropertyName = "observacion"
        Me.observacion.HeaderText = "Observación"
        Me.observacion.MinimumWidth = 6
        Me.observacion.Name = "observacion"
        Me.observacion.ReadOnly = True
        Me.observacion.Width = 92
        '
        'colOE
        '
        Me.colOE.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colOE.DataPropertyName = "v_NroDeOrdenDeEntrega"
        Me.colOE.HeaderText = "O.E."
        Me.colOE.MinimumWidth = 6
        Me.colOE.Name = "colOE"
        Me.colOE.ReadOnly = True
        Me.colOE.Width = 53
        '
        'colFacturaRelacionada
        '
        Me.colFacturaRelacionada.DataPropertyName = "vNroFactRelacionada"
        Me.colFacturaRelacionada.HeaderText = "Fact. Relacionada"
        Me.colFacturaRelacionada.Name = "colFacturaRelacionada"
        Me.colFacturaRelacionada.ReadOnly = True
        Me.colFacturaRelacionada.Width = 119
        '
        'colCae
        '
        Me.colCae.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCae.DataPropertyName = "v_CAE"
        Me.colCae.HeaderText = "CAE"
        Me.colCae.MinimumWidth = 6
        Me.colCae.Name = "colCae"
        Me.colCae.ReadOnly = True
        Me.colCae.Width = 53
        '
        'cmsFacturas
        '
        Me.cmsFacturas.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsFacturas.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnFacNotaCredDevol, Me.btnPreNotaDeCreditoPorDevolucion, Me.btnFacNotaCredConc, Me.btnNotaDeCreditoPorConceptoPrueba, Me.btnFacNotaDebito, Me.btnNotaDeDebitoPrueba, Me.btnSepFac2, Me.btnImprimirSinGarantia, Me.btnImprimirFactura, Me.btnFacImprimirCopia, Me.btnImprimirContratoCredito, Me.btnFirmarFactura, Me.btnEnviarMailFactura, Me.btnImprimirComanda, Me.btnDistBelvitix, Me.tsSepOrdenEntrega, Me.btnGenerarOrdenEntrega, Me.btnSepFacSuperUsu, Me.ToolStripMenuItem1, Me.btnSuperUsuario, Me.btnConciliarPrueba, Me.btnAnularFactura, Me.btnEliminarFactura, Me.btnActualizarElvafen, Me.btnVerVencimientos, Me.btnActualizarPrecios, Me.btnCargarFacturaFicticia})
        Me.cmsFacturas.Name = "cmsGestionCliente"
        Me.cmsFacturas.Size = New System.Drawing.Size(287, 620)
        '
        'btnFacNotaCredDevol
        '
        Me.btnFacNotaCredDevol.Image = CType(resources.GetObject("btnFacNotaCredDevol.Image"), System.Drawing.Image)
        Me.btnFacNotaCredDevol.Name = "btnFacNotaCredDevol"
        Me.btnFacNotaCredDevol.Size = New System.Drawing.Size(286, 26)
        Me.btnFacNotaCredDevol.Text = "Nota de Crédito por Devolución"
        '
        'btnPreNotaDeCreditoPorDevolucion
        '
        Me.btnPreNotaDeCreditoPorDevolucion.Name = "btnPreNotaDeCreditoPorDevolucion"
        Me.btnPreNotaDeCreditoPorDevolucion.Size = New System.Drawing.Size(286, 26)
        Me.btnPreNotaDeCreditoPorDevolucion.Text = "Pre Nota de Crédito por Devolución"
        '
        'btnFacNotaCredConc
        '
        Me.btnFacNotaCredConc.Name = "btnFacNotaCredConc"
        Me.btnFacNotaCredConc.Size = New System.Drawing.Size(286, 26)
        Me.btnFacNotaCredConc.Text = "Nota de Crédito por Concepto"
        '
        'btnNotaDeCreditoPorConceptoPrueba
        '
        Me.btnNotaDeCreditoPorConceptoPrueba.Name = "btnNotaDeCreditoPorConceptoPrueba"
        Me.btnNotaDeCreditoPorConceptoPrueba.Size = New System.Drawing.Size(286, 26)
        Me.btnNotaDeCreditoPorConceptoPrueba.Text = "Nota de Crédito por Concepto (Prueba)"
        '
        'btnFacNotaDebito
        '
        Me.btnFacNotaDebito.Name = "btnFacNotaDebito"
        Me.btnFacNotaDebito.Size = New System.Drawing.Size(286, 26)
        Me.btnFacNotaDebito.Text = "Nota de Débito"
        '
        'btnNotaDeDebitoPrueba
        '
        Me.btnNotaDeDebitoPrueba.Name = "btnNotaDeDebitoPrueba"
        Me.btnNotaDeDebitoPrueba.Size = New System.Drawing.Size(286, 26)
        Me.btnNotaDeDebitoPrueba.Text = "Nota de Débito (Prueba)"
        '
        'btnSepFac2
        '
        Me.btnSepFac2.Name = "btnSepFac2"
        Me.btnSepFac2.Size = New System.Drawing.Size(283, 6)
        '
        'btnImprimirSinGarantia
        '
        Me.btnImprimirSinGarantia.Name = "btnImprimirSinGarantia"
        Me.btnImprimirSinGarantia.Size = New System.Drawing.Size(286, 26)
        Me.btnImprimirSinGarantia.Text = "Imprimir Sin Garantía"
        '
        'btnImprimirFactura
        '
        Me.btnImprimirFactura.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnImprimirSinPrecios, Me.btnImprimirFacturaA4, Me.btnImprimirGiftCard})
        Me.btnImprimirFactura.Image = CType(resources.GetObject("btnImprimirFactura.Image"), System.Drawing.Image)
        Me.btnImprimirFactura.Name = "btnImprimirFactura"
        Me.btnImprimirFactura.Size = New System.Drawing.Size(286, 26)
        Me.btnImprimirFactura.Text = "Imprimir"
        '
        'btnImprimirSinPrecios
        '
        Me.btnImprimirSinPrecios.Name = "btnImprimirSinPrecios"
        Me.btnImprimirSinPrecios.Size = New System.Drawing.Size(180, 22)
        Me.btnImprimirSinPrecios.Text = "Imprimir Sin Precios"
        '
        'btnImprimirFacturaA4
        '
        Me.btnImprimirFacturaA4.Name = "btnImprimirFacturaA4"
        Me.btnImprimirFacturaA4.Size = New System.Drawing.Size(180, 22)
        Me.btnImprimirFacturaA4.Text = "Imprimir En Hoja (A4)"
        Me.btnImprimirFacturaA4.ToolTipText = "Imprime el comprobante en hoja, aunque el punto de venta imprima en ticket."
        '
        'btnImprimirGiftCard
        '
        Me.btnImprimirGiftCard.Name = "btnImprimirGiftCard"
        Me.btnImprimirGiftCard.Size = New System.Drawing.Size(180, 22)
        Me.btnImprimirGiftCard.Text = "Imprimir Gift Card"
        Me.btnImprimirGiftCard.ToolTipText = "Muestra e imprime los códigos de las gift cards que emitió este comprobante."
        '
        'btnFacImprimirCopia
        '
        Me.btnFacImprimirCopia.Name = "btnFacImprimirCopia"
        Me.btnFacImprimirCopia.Size = New System.Drawing.Size(286, 26)
        Me.btnFacImprimirCopia.Text = "Imprimir Copia"
        '
        'btnImprimirContratoCredito
        '
        Me.btnImprimirContratoCredito.Image = CType(resources.GetObject("btnImprimirContratoCredito.Image"), System.Drawing.Image)
        Me.btnImprimirContratoCredito.Name = "btnImprimirContratoCredito"
        Me.btnImprimirContratoCredito.Size = New System.Drawing.Size(286, 26)
        Me.btnImprimirContratoCredito.Text = "Imprimir Contrato de Crédito"
        Me.btnImprimirContratoCredito.ToolTipText = "Imprimir contrato de adhesión y/o  apertura a crédito "
        '
        'btnFirmarFactura
        '
        Me.btnFirmarFactura.Name = "btnFirmarFactura"
        Me.btnFirmarFactura.Size = New System.Drawing.Size(286, 26)
        Me.btnFirmarFactura.Text = "Firmar Factura"
        '
        'btnEnviarMailFactura
        '
        Me.btnEnviarMailFactura.Name = "btnEnviarMailFactura"
        Me.btnEnviarMailFactura.Size = New System.Drawing.Size(286, 26)
        Me.btnEnviarMailFactura.Text = "Enviar por Mail"
        '
        'btnImprimirComanda
        '
        Me.btnImprimirComanda.Name = "btnImprimirComanda"
        Me.btnImprimirComanda.Size = New System.Drawing.Size(286, 26)
        Me.btnImprimirComanda.Text = "Reimprimir Comanda"
        '
        'btnDistBelvitix
        '
        Me.btnDistBelvitix.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCzImprimirChequera, Me.btnCzImprimirRemito, Me.btnCzImprimirRemitoSinValor, Me.btnCzImprimirRemitoFactura, Me.btnCzModificarLegajo, Me.btnCzModificarFecha})
        Me.btnDistBelvitix.Name = "btnDistBelvitix"
        Me.btnDistBelvitix.Size = New System.Drawing.Size(286, 26)
        Me.btnDistBelvitix.Text = "Dist. Curuzú"
        Me.btnDistBelvitix.Visible = False
        '
        'btnCzImprimirChequera
        '
        Me.btnCzImprimirChequera.Name = "btnCzImprimirChequera"
        Me.btnCzImprimirChequera.Size = New System.Drawing.Size(235, 22)
        Me.btnCzImprimirChequera.Text = "Imprimir Chequera"
        '
        'btnCzImprimirRemito
        '
        Me.btnCzImprimirRemito.Name = "btnCzImprimirRemito"
        Me.btnCzImprimirRemito.Size = New System.Drawing.Size(235, 22)
        Me.btnCzImprimirRemito.Text = "Imprimir Remito"
        '
        'btnCzImprimirRemitoSinValor
        '
        Me.btnCzImprimirRemitoSinValor.Name = "btnCzImprimirRemitoSinValor"
        Me.btnCzImprimirRemitoSinValor.Size = New System.Drawing.Size(235, 22)
        Me.btnCzImprimirRemitoSinValor.Text = "Imprimir Remito s/Valor"
        '
        'btnCzImprimirRemitoFactura
        '
        Me.btnCzImprimirRemitoFactura.Name = "btnCzImprimirRemitoFactura"
        Me.btnCzImprimirRemitoFactura.Size = New System.Drawing.Size(235, 22)
        Me.btnCzImprimirRemitoFactura.Text = "Imprimir Remito Factura"
        '
        'btnCzModificarLegajo
        '
        Me.btnCzModificarLegajo.Name = "btnCzModificarLegajo"
        Me.btnCzModificarLegajo.Size = New System.Drawing.Size(235, 22)
        Me.btnCzModificarLegajo.Text = "Modificar Legajo"
        '
        'btnCzModificarFecha
        '
        Me.btnCzModificarFecha.Name = "btnCzModificarFecha"
        Me.btnCzModificarFecha.Size = New System.Drawing.Size(235, 22)
        Me.btnCzModificarFecha.Text = "Modificar Fecha"
        '
        'tsSepOrdenEntrega
        '
        Me.tsSepOrdenEntrega.Name = "tsSepOrdenEntrega"
        Me.tsSepOrdenEntrega.Size = New System.Drawing.Size(283, 6)
        '
        'btnGenerarOrdenEntrega
        '
        Me.btnGenerarOrdenEntrega.Name = "btnGenerarOrdenEntrega"
        Me.btnGenerarOrdenEntrega.Size = New System.Drawing.Size(286, 26)
        Me.btnGenerarOrdenEntrega.Text = "Generar O. Entrega"
        Me.btnGenerarOrdenEntrega.Visible = False
        '
        'btnSepFacSuperUsu
        '
        Me.btnSepFacSuperUsu.Name = "btnSepFacSuperUsu"
        Me.btnSepFacSuperUsu.Size = New System.Drawing.Size(283, 6)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnFacModificarVendedor, Me.btnModifFormaPago, Me.btnModificarNro, Me.btnModificarVencimiento, Me.btnModificarObservacion, Me.btnEnviarFiscal, Me.btnConvertirAFacturaElect})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(286, 26)
        Me.ToolStripMenuItem1.Text = "Modificar "
        '
        'btnFacModificarVendedor
        '
        Me.btnFacModificarVendedor.Name = "btnFacModificarVendedor"
        Me.btnFacModificarVendedor.Size = New System.Drawing.Size(235, 22)
        Me.btnFacModificarVendedor.Text = "Vendedor"
        '
        'btnModifFormaPago
        '
        Me.btnModifFormaPago.Image = CType(resources.GetObject("btnModifFormaPago.Image"), System.Drawing.Image)
        Me.btnModifFormaPago.Name = "btnModifFormaPago"
        Me.btnModifFormaPago.Size = New System.Drawing.Size(235, 22)
        Me.btnModifFormaPago.Text = "Formas de Pago"
        '
        'btnModificarNro
        '
        Me.btnModificarNro.Name = "btnModificarNro"
        Me.btnModificarNro.Size = New System.Drawing.Size(235, 22)
        Me.btnModificarNro.Text = "Nro. de Factura"
        Me.btnModificarNro.ToolTipText = "Modifica el numero de factura, tiene en cuenta si el punto de venta es fiscal o no"
        '
        'btnModificarVencimiento
        '
        Me.btnModificarVencimiento.Name = "btnModificarVencimiento"
        Me.btnModificarVencimiento.Size = New System.Drawing.Size(235, 22)
        Me.btnModificarVencimiento.Text = "Vencimiento"
        '
        'btnModificarObservacion
        '
        Me.btnModificarObservacion.Name = "btnModificarObservacion"
        Me.btnModificarObservacion.Size = New System.Drawing.Size(235, 22)
        Me.btnModificarObservacion.Text = "Observación"
        '
        'btnEnviarFiscal
        '
        Me.btnEnviarFiscal.Name = "btnEnviarFiscal"
        Me.btnEnviarFiscal.Size = New System.Drawing.Size(235, 22)
        Me.btnEnviarFiscal.Text = "Enviar a Fiscal"
        '
        'btnConvertirAFacturaElect
        '
        Me.btnConvertirAFacturaElect.Name = "btnConvertirAFacturaElect"
        Me.btnConvertirAFacturaElect.Size = New System.Drawing.Size(235, 22)
        Me.btnConvertirAFacturaElect.Text = "Convertir a Factura Electrónica"
        Me.btnConvertirAFacturaElect.ToolTipText = "Convertir una Factura Manual a Electrónica"
        '
        'btnSuperUsuario
        '
        Me.btnSuperUsuario.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnFacReasiento, Me.btnComanda})
        Me.btnSuperUsuario.Name = "btnSuperUsuario"
        Me.btnSuperUsuario.Size = New System.Drawing.Size(286, 26)
        Me.btnSuperUsuario.Text = "Funciones Restringidas"
        '
        'btnFacReasiento
        '
        Me.btnFacReasiento.Name = "btnFacReasiento"
        Me.btnFacReasiento.Size = New System.Drawing.Size(126, 22)
        Me.btnFacReasiento.Text = "Reasiento"
        '
        'btnComanda
        '
        Me.btnComanda.Name = "btnComanda"
        Me.btnComanda.Size = New System.Drawing.Size(126, 22)
        Me.btnComanda.Text = "Comanda"
        '
        'btnConciliarPrueba
        '
        Me.btnConciliarPrueba.Name = "btnConciliarPrueba"
        Me.btnConciliarPrueba.Size = New System.Drawing.Size(286, 26)
        Me.btnConciliarPrueba.Text = "Conciliar"
        '
        'btnAnularFactura
        '
        Me.btnAnularFactura.Image = CType(resources.GetObject("btnAnularFactura.Image"), System.Drawing.Image)
        Me.btnAnularFactura.Name = "btnAnularFactura"
        Me.btnAnularFactura.Size = New System.Drawing.Size(286, 26)
        Me.btnAnularFactura.Text = "Anular Factura"
        '
        'btnEliminarFactura
        '
        Me.btnEliminarFactura.Name = "btnEliminarFactura"
        Me.btnEliminarFactura.Size = New System.Drawing.Size(286, 26)
        Me.btnEliminarFactura.Text = "Eliminar Factura"
        '
        'btnActualizarElvafen
        '
        Me.btnActualizarElvafen.Name = "btnActualizarElvafen"
        Me.btnActualizarElvafen.Size = New System.Drawing.Size(286, 26)
        Me.btnActualizarElvafen.Text = "Actualizar Elvafen"
        '
        'btnVerVencimientos
        '
        Me.btnVerVencimientos.Name = "btnVerVencimientos"
        Me.btnVerVencimientos.Size = New System.Drawing.Size(286, 26)
        Me.btnVerVencimientos.Text = "Ver Detalle Vencimiento Lotes"
        '
        'btnActualizarPrecios
        '
        Me.btnActualizarPrecios.Image = CType(resources.GetObject("btnActualizarPrecios.Image"), System.Drawing.Image)
        Me.btnActualizarPrecios.Name = "btnActualizarPrecios"
        Me.btnActualizarPrecios.Size = New System.Drawing.Size(286, 26)
        Me.btnActualizarPrecios.Text = "Actualizar Precios"
        '
        'btnCargarFacturaFicticia
        '
        Me.btnCargarFacturaFicticia.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnFiscal, Me.btnPrueba})
        Me.btnCargarFacturaFicticia.Name = "btnCargarFacturaFicticia"
        Me.btnCargarFacturaFicticia.Size = New System.Drawing.Size(286, 26)
        Me.btnCargarFacturaFicticia.Text = "Cargar Factura Ficticia"
        '
        'btnFiscal
        '
        Me.btnFiscal.Name = "btnFiscal"
        Me.btnFiscal.Size = New System.Drawing.Size(111, 22)
        Me.btnFiscal.Text = "Fiscal"
        '
        'btnPrueba
        '
        Me.btnPrueba.Name = "btnPrueba"
        Me.btnPrueba.Size = New System.Drawing.Size(111, 22)
        Me.btnPrueba.Text = "Prueba"
        '
        'gbxLineas
        '
        Me.gbxLineas.Controls.Add(Me.chkFoto)
        Me.gbxLineas.Controls.Add(Me.spcFacAbajo)
        Me.gbxLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxLineas.Location = New System.Drawing.Point(0, 0)
        Me.gbxLineas.Name = "gbxLineas"
        Me.gbxLineas.Size = New System.Drawing.Size(871, 341)
        Me.gbxLineas.TabIndex = 1
        Me.gbxLineas.TabStop = False
        Me.gbxLineas.Text = "Detalle de la Factura"
        '
        'chkFoto
        '
        Me.chkFoto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkFoto.AutoSize = True
        Me.chkFoto.BackColor = System.Drawing.Color.Transparent
        Me.chkFoto.Location = New System.Drawing.Point(272, 0)
        Me.chkFoto.Name = "chkFoto"
        Me.chkFoto.Size = New System.Drawing.Size(99, 17)
        Me.chkFoto.TabIndex = 180
        Me.chkFoto.Text = "Mostrar Imagen"
        Me.chkFoto.UseVisualStyleBackColor = False
        '
        'spcFacAbajo
        '
        Me.spcFacAbajo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcFacAbajo.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.spcFacAbajo.Location = New System.Drawing.Point(3, 16)
        Me.spcFacAbajo.Name = "spcFacAbajo"
        '
        'spcFacAbajo.Panel1
        '
        Me.spcFacAbajo.Panel1.Controls.Add(Me.spcDetalleLineas)
        '
        'spcFacAbajo.Panel2
        '
        Me.spcFacAbajo.Panel2.Controls.Add(Me.dgvPagos)
        Me.spcFacAbajo.Size = New System.Drawing.Size(865, 322)
        Me.spcFacAbajo.SplitterDistance = 399
        Me.spcFacAbajo.SplitterWidth = 8
        Me.spcFacAbajo.TabIndex = 179
        '
        'spcDetalleLineas
        '
        Me.spcDetalleLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcDetalleLineas.Location = New System.Drawing.Point(0, 0)
        Me.spcDetalleLineas.Name = "spcDetalleLineas"
        Me.spcDetalleLineas.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcDetalleLineas.Panel1
        '
        Me.spcDetalleLineas.Panel1.Controls.Add(Me.pbxFoto)
        Me.spcDetalleLineas.Panel1.Controls.Add(Me.dgvFacturaLineas)
        '
        'spcDetalleLineas.Panel2
        '
        Me.spcDetalleLineas.Panel2.Controls.Add(Me.gbxImpuestos)
        Me.spcDetalleLineas.Size = New System.Drawing.Size(399, 322)
        Me.spcDetalleLineas.SplitterDistance = 227
        Me.spcDetalleLineas.SplitterWidth = 8
        Me.spcDetalleLineas.TabIndex = 60
        '
        'pbxFoto
        '
        Me.pbxFoto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxFoto.Location = New System.Drawing.Point(233, 28)
        Me.pbxFoto.Name = "pbxFoto"
        Me.pbxFoto.Size = New System.Drawing.Size(173, 127)
        Me.pbxFoto.TabIndex = 177
        Me.pbxFoto.TabStop = False
        '
        'dgvFacturaLineas
        '
        Me.dgvFacturaLineas.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.dgvFacturaLineas.AllowUserToAddRows = False
        Me.dgvFacturaLineas.AllowUserToDeleteRows = False
        Me.dgvFacturaLineas.AllowUserToOrderColumns = True
        Me.dgvFacturaLineas.AllowUserToResizeRows = False
        Me.dgvFacturaLineas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvFacturaLineas.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvFacturaLineas.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvFacturaLineas.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.dgvFacturaLineas.ColumnHeadersHeight = 29
        Me.dgvFacturaLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Cantidad, Me.codBarra, Me.descripcion, Me.Precio, Me.bonificacion, Me.colFacLinInteres, Me.IVA, Me.SubTotal, Me.producto_id, Me.trabajo_orden_id, Me.promocion_linea_id, Me.producto, Me.colLinFacturaLinea})
        Me.dgvFacturaLineas.ContextMenuStrip = Me.cmsFacturaLinea
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvFacturaLineas.DefaultCellStyle = DataGridViewCellStyle8
        Me.dgvFacturaLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFacturaLineas.Location = New System.Drawing.Point(0, 0)
        Me.dgvFacturaLineas.MultiSelect = False
        Me.dgvFacturaLineas.Name = "dgvFacturaLineas"
        Me.dgvFacturaLineas.ReadOnly = True
        Me.dgvFacturaLineas.RowHeadersVisible = False
        Me.dgvFacturaLineas.RowHeadersWidth = 51
        Me.dgvFacturaLineas.RowTemplate.Height = 24
        Me.dgvFacturaLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvFacturaLineas.Size = New System.Drawing.Size(399, 227)
        Me.dgvFacturaLineas.TabIndex = 43
        '
        'Cantidad
        '
        Me.Cantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.Cantidad.DataPropertyName = "cant"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle9.Format = "N3"
        DataGridViewCellStyle9.NullValue = Nothing
        Me.Cantidad.DefaultCellStyle = DataGridViewCellStyle9
        Me.Cantidad.HeaderText = "#"
        Me.Cantidad.MinimumWidth = 6
        Me.Cantidad.Name = "Cantidad"
        Me.Cantidad.ReadOnly = True
        Me.Cantidad.Width = 39
        '
        'codBarra
        '
        Me.codBarra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.codBarra.DataPropertyName = "cod_bar"
        Me.codBarra.HeaderText = "Código"
        Me.codBarra.MinimumWidth = 6
        Me.codBarra.Name = "codBarra"
        Me.codBarra.ReadOnly = True
        Me.codBarra.Width = 65
        '
        'descripcion
        '
        Me.descripcion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.descripcion.DataPropertyName = "descrip"
        Me.descripcion.HeaderText = "Descripción"
        Me.descripcion.MinimumWidth = 6
        Me.descripcion.Name = "descripcion"
        Me.descripcion.ReadOnly = True
        Me.descripcion.Width = 88
        '
        'Precio
        '
        Me.Precio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Precio.DataPropertyName = "precio"
        DataGridViewCellStyle10.Format = "C2"
        Me.Precio.DefaultCellStyle = DataGridViewCellStyle10
        Me.Precio.HeaderText = "P.U. c/IVA"
        Me.Precio.MinimumWidth = 6
        Me.Precio.Name = "Precio"
        Me.Precio.ReadOnly = True
        Me.Precio.Width = 84
        '
        'bonificacion
        '
        Me.bonificacion.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.bonificacion.DataPropertyName = "vBonificacionUnitaria"
        Me.bonificacion.HeaderText = "Desc/Rec"
        Me.bonificacion.MinimumWidth = 6
        Me.bonificacion.Name = "bonificacion"
        Me.bonificacion.ReadOnly = True
        Me.bonificacion.Width = 82
        '
        'colFacLinInteres
        '
        Me.colFacLinInteres.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colFacLinInteres.DataPropertyName = "interes"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle11.Format = "N2"
        DataGridViewCellStyle11.NullValue = Nothing
        Me.colFacLinInteres.DefaultCellStyle = DataGridViewCellStyle11
        Me.colFacLinInteres.HeaderText = "Interés"
        Me.colFacLinInteres.MinimumWidth = 6
        Me.colFacLinInteres.Name = "colFacLinInteres"
        Me.colFacLinInteres.ReadOnly = True
        Me.colFacLinInteres.Width = 64
        '
        'IVA
        '
        Me.IVA.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.IVA.DataPropertyName = "vImporteIva"
        Me.IVA.HeaderText = "I.V.A."
        Me.IVA.MinimumWidth = 6
        Me.IVA.Name = "IVA"
        Me.IVA.ReadOnly = True
        Me.IVA.Width = 58
        '
        'SubTotal
        '
        Me.SubTotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.SubTotal.DataPropertyName = "v_Subtotal"
        DataGridViewCellStyle12.Format = "C2"
        Me.SubTotal.DefaultCellStyle = DataGridViewCellStyle12
        Me.SubTotal.HeaderText = "Sub Total"
        Me.SubTotal.MinimumWidth = 6
        Me.SubTotal.Name = "SubTotal"
        Me.SubTotal.ReadOnly = True
        Me.SubTotal.Width = 78
        '
        'producto_id
        '
        Me.producto_id.DataPropertyName = "producto_id"
        Me.producto_id.HeaderText = "producto_id"
        Me.producto_id.MinimumWidth = 6
        Me.producto_id.Name = "producto_id"
        Me.producto_id.ReadOnly = True
        Me.producto_id.Visible = False
        Me.producto_id.Width = 88
        '
        'trabajo_orden_id
        '
        Me.trabajo_orden_id.DataPropertyName = "trabajo_orden_id"
        Me.trabajo_orden_id.HeaderText = "trabajo_orden_id"
        Me.trabajo_orden_id.MinimumWidth = 6
        Me.trabajo_orden_id.Name = "trabajo_orden_id"
        Me.trabajo_orden_id.ReadOnly = True
        Me.trabajo_orden_id.Visible = False
        Me.trabajo_orden_id.Width = 111
        '
        'promocion_linea_id
        '
        Me.promocion_linea_id.DataPropertyName = "promocion_linea_id"
        Me.promocion_linea_id.HeaderText = "promocion_linea_id"
        Me.promocion_linea_id.MinimumWidth = 6
        Me.promocion_linea_id.Name = "promocion_linea_id"
        Me.promocion_linea_id.ReadOnly = True
        Me.promocion_linea_id.Visible = False
        Me.promocion_linea_id.Width = 123
        '
        'producto
        '
        Me.producto.DataPropertyName = "Producto"
        Me.producto.HeaderText = "producto"
        Me.producto.MinimumWidth = 6
        Me.producto.Name = "producto"
        Me.producto.ReadOnly = True
        Me.producto.Visible = False
        Me.producto.Width = 74
        '
        'colLinFacturaLinea
        '
        Me.colLinFacturaLinea.DataPropertyName = "FacturaLinea"
        Me.colLinFacturaLinea.HeaderText = "FacturaLinea"
        Me.colLinFacturaLinea.MinimumWidth = 6
        Me.colLinFacturaLinea.Name = "colLinFacturaLinea"
        Me.colLinFacturaLinea.ReadOnly = True
        Me.colLinFacturaLinea.Visible = False
        Me.colLinFacturaLinea.Width = 94
        '
        'cmsFacturaLinea
        '
        Me.cmsFacturaLinea.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnVerVencimientosFL})
        Me.cmsFacturaLinea.Name = "cmsFacturaLinea"
        Me.cmsFacturaLinea.Size = New System.Drawing.Size(230, 26)
        '
        'btnVerVencimientosFL
        '
        Me.btnVerVencimientosFL.Name = "btnVerVencimientosFL"
        Me.btnVerVencimientosFL.Size = New System.Drawing.Size(229, 22)
        Me.btnVerVencimientosFL.Text = "Ver Detalle Vencimiento Lotes"
        '
        'gbxImpuestos
        '
        Me.gbxImpuestos.Controls.Add(Me.dgvFacturaImpuesto)
        Me.gbxImpuestos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxImpuestos.Location = New System.Drawing.Point(0, 0)
        Me.gbxImpuestos.Name = "gbxImpuestos"
        Me.gbxImpuestos.Size = New System.Drawing.Size(399, 87)
        Me.gbxImpuestos.TabIndex = 0
        Me.gbxImpuestos.TabStop = False
        Me.gbxImpuestos.Text = "Otros Impuestos"
        '
        'dgvFacturaImpuesto
        '
        Me.dgvFacturaImpuesto.AllowUserToAddRows = False
        Me.dgvFacturaImpuesto.AllowUserToDeleteRows = False
        Me.dgvFacturaImpuesto.AllowUserToOrderColumns = True
        Me.dgvFacturaImpuesto.AllowUserToResizeRows = False
        Me.dgvFacturaImpuesto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvFacturaImpuesto.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFacturaImpuesto.ColumnHeadersVisible = False
        Me.dgvFacturaImpuesto.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colImpuestoImporte})
        Me.dgvFacturaImpuesto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFacturaImpuesto.Location = New System.Drawing.Point(3, 16)
        Me.dgvFacturaImpuesto.Name = "dgvFacturaImpuesto"
        Me.dgvFacturaImpuesto.ReadOnly = True
        Me.dgvFacturaImpuesto.RowHeadersVisible = False
        Me.dgvFacturaImpuesto.Size = New System.Drawing.Size(393, 68)
        Me.dgvFacturaImpuesto.TabIndex = 2
        '
        'colImpuestoImporte
        '
        Me.colImpuestoImporte.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colImpuestoImporte.DataPropertyName = "v_ImpuestoImporte"
        Me.colImpuestoImporte.HeaderText = "Impuesto"
        Me.colImpuestoImporte.Name = "colImpuestoImporte"
        Me.colImpuestoImporte.ReadOnly = True
        Me.colImpuestoImporte.Visible = False
        '
        'dgvPagos
        '
        Me.dgvPagos.AllowUserToAddRows = False
        Me.dgvPagos.AllowUserToDeleteRows = False
        Me.dgvPagos.AllowUserToOrderColumns = True
        Me.dgvPagos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPagos.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(131, Byte), Integer), CType(CType(130, Byte), Integer), CType(CType(129, Byte), Integer))
        Me.dgvPagos.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPagos.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.dgvPagos.ColumnHeadersHeight = 29
        Me.dgvPagos.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.formapagoDataGridView, Me.importeDataGridView, Me.ImportePesos})
        Me.dgvPagos.ContextMenuStrip = Me.cmsFormaPago
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle14.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle14.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle14.ForeColor = System.Drawing.Color.FromArgb(CType(CType(156, Byte), Integer), CType(CType(38, Byte), Integer), CType(CType(36, Byte), Integer))
        DataGridViewCellStyle14.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle14.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPagos.DefaultCellStyle = DataGridViewCellStyle14
        Me.dgvPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPagos.Location = New System.Drawing.Point(0, 0)
        Me.dgvPagos.Name = "dgvPagos"
        Me.dgvPagos.ReadOnly = True
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle15.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle15.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle15.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle15.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle15.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPagos.RowHeadersDefaultCellStyle = DataGridViewCellStyle15
        Me.dgvPagos.RowHeadersVisible = False
        Me.dgvPagos.RowHeadersWidth = 51
        Me.dgvPagos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPagos.Size = New System.Drawing.Size(458, 322)
        Me.dgvPagos.TabIndex = 59
        '
        'formapagoDataGridView
        '
        Me.formapagoDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.formapagoDataGridView.DataPropertyName = "vFormaPago"
        Me.formapagoDataGridView.HeaderText = "Forma de Pago"
        Me.formapagoDataGridView.MinimumWidth = 6
        Me.formapagoDataGridView.Name = "formapagoDataGridView"
        Me.formapagoDataGridView.ReadOnly = True
        Me.formapagoDataGridView.Width = 104
        '
        'importeDataGridView
        '
        Me.importeDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.importeDataGridView.DataPropertyName = "importe"
        DataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle16.Format = "N2"
        Me.importeDataGridView.DefaultCellStyle = DataGridViewCellStyle16
        Me.importeDataGridView.HeaderText = "Subtotal"
        Me.importeDataGridView.MinimumWidth = 6
        Me.importeDataGridView.Name = "importeDataGridView"
        Me.importeDataGridView.ReadOnly = True
        Me.importeDataGridView.Width = 71
        '
        'ImportePesos
        '
        Me.ImportePesos.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ImportePesos.DataPropertyName = "v_total"
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle17.Format = "C2"
        Me.ImportePesos.DefaultCellStyle = DataGridViewCellStyle17
        Me.ImportePesos.HeaderText = "Total $"
        Me.ImportePesos.MinimumWidth = 6
        Me.ImportePesos.Name = "ImportePesos"
        Me.ImportePesos.ReadOnly = True
        Me.ImportePesos.Width = 65
        '
        'cmsFormaPago
        '
        Me.cmsFormaPago.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CambiarVencimientoToolStripMenuItem})
        Me.cmsFormaPago.Name = "cmsFormaPago"
        Me.cmsFormaPago.Size = New System.Drawing.Size(189, 26)
        '
        'CambiarVencimientoToolStripMenuItem
        '
        Me.CambiarVencimientoToolStripMenuItem.Name = "CambiarVencimientoToolStripMenuItem"
        Me.CambiarVencimientoToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.CambiarVencimientoToolStripMenuItem.Text = "Cambiar Vencimiento"
        '
        'FrmAdmFacturasVta
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.ClientSize = New System.Drawing.Size(884, 669)
        Me.Controls.Add(Me.tbcPestanias)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(900, 670)
        Me.Name = "FrmAdmFacturasVta"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Facturas"
        Me.tbcPestanias.ResumeLayout(False)
        Me.tbpFacturas.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnlFiltros.ResumeLayout(False)
        Me.pnlFiltros.PerformLayout()
        Me.tsFactura.ResumeLayout(False)
        Me.tsFactura.PerformLayout()
        Me.spcInfoFacturas.Panel1.ResumeLayout(False)
        Me.spcInfoFacturas.Panel1.PerformLayout()
        Me.spcInfoFacturas.Panel2.ResumeLayout(False)
        CType(Me.spcInfoFacturas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcInfoFacturas.ResumeLayout(False)
        Me.spcFacturas.Panel1.ResumeLayout(False)
        Me.spcFacturas.Panel2.ResumeLayout(False)
        CType(Me.spcFacturas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcFacturas.ResumeLayout(False)
        Me.gbxFacturas.ResumeLayout(False)
        CType(Me.dgvFacturas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsFacturas.ResumeLayout(False)
        Me.gbxLineas.ResumeLayout(False)
        Me.gbxLineas.PerformLayout()
        Me.spcFacAbajo.Panel1.ResumeLayout(False)
        Me.spcFacAbajo.Panel2.ResumeLayout(False)
        CType(Me.spcFacAbajo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcFacAbajo.ResumeLayout(False)
        Me.spcDetalleLineas.Panel1.ResumeLayout(False)
        Me.spcDetalleLineas.Panel2.ResumeLayout(False)
        CType(Me.spcDetalleLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDetalleLineas.ResumeLayout(False)
        CType(Me.pbxFoto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvFacturaLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsFacturaLinea.ResumeLayout(False)
        Me.gbxImpuestos.ResumeLayout(False)
        CType(Me.dgvFacturaImpuesto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsFormaPago.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
