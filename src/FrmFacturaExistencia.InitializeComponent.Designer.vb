Partial Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFacturaExistencia))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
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
        Me.lblFecha = New System.Windows.Forms.Label()
        Me.cmsLinea = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnDescuento = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRecargo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAgregarAnticipo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAgregarDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarCodBarraServicio = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarImporte = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarCantidad = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarDescuento = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnBonificarPrecio = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnVerUtilidades = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnVerAgrupacion = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnEliminarLinea = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAgregarGarantia = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsObservaciones = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnCopiarPropProductos = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.btnAceptar = New System.Windows.Forms.ToolStripSplitButton()
        Me.btnGenerarOrden = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnGenerarOrdenAgil = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.PrincipalPanel = New System.Windows.Forms.Panel()
        Me.lblInfoRetiroPosterior = New System.Windows.Forms.Label()
        Me.spcGeneral = New System.Windows.Forms.SplitContainer()
        Me.spcLineas = New System.Windows.Forms.SplitContainer()
        Me.gbxTiendaPuntos = New System.Windows.Forms.GroupBox()
        Me.flpTiendaDePuntos = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnEstadoTiendaPuntos = New System.Windows.Forms.Button()
        Me.lblUserTiendaPuntos = New System.Windows.Forms.Label()
        Me.lblIconoTiendaPuntos = New System.Windows.Forms.Label()
        Me.lblScoreTiendaPuntos = New System.Windows.Forms.Label()
        Me.spcAgrLineaGrilla = New System.Windows.Forms.SplitContainer()
        Me.gbxProdPed = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.gbxDeposito = New System.Windows.Forms.GroupBox()
        Me.cbxDeposito = New System.Windows.Forms.ComboBox()
        Me.gbxTrabajo = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtCodigoTrabajo = New System.Windows.Forms.TextBox()
        Me.btnTrabajo2 = New System.Windows.Forms.Button()
        Me.gbxProductoBuscar = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtCodigoProducto = New System.Windows.Forms.TextBox()
        Me.btnBuscarProductoStk = New System.Windows.Forms.Button()
        Me.gbxAgregar = New System.Windows.Forms.GroupBox()
        Me.tsAgregar = New System.Windows.Forms.ToolStrip()
        Me.tsdAgregarMas = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnConcepto = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnTrabajo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnContrato = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRemito = New System.Windows.Forms.ToolStripMenuItem()
        Me.gbxPromocion = New System.Windows.Forms.GroupBox()
        Me.btnPromocion = New System.Windows.Forms.Button()
        Me.gbxLote = New System.Windows.Forms.GroupBox()
        Me.spcProxLote = New System.Windows.Forms.SplitContainer()
        Me.pbxAutorizarTomarUltLote = New System.Windows.Forms.PictureBox()
        Me.chkUltimoLote = New System.Windows.Forms.CheckBox()
        Me.spcLineasOrd = New System.Windows.Forms.SplitContainer()
        Me.pnlLineasOrd = New System.Windows.Forms.Panel()
        Me.btnAbajo = New System.Windows.Forms.Button()
        Me.btnArriba = New System.Windows.Forms.Button()
        Me.gbxLineas = New System.Windows.Forms.GroupBox()
        Me.lblCantLineas = New System.Windows.Forms.Label()
        Me.dgvLineas = New System.Windows.Forms.DataGridView()
        Me.colCantidad = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMagnitud = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFacturaLinea = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.codBarra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.descripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCantPorBulto = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDeposito = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Precio = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bonificacion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colInteres = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IVA = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SubTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.producto_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.trabajo_orden_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.promocion_linea_id = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLstLineas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbxImpuestos = New System.Windows.Forms.GroupBox()
        Me.dgvFacturaImpuesto = New System.Windows.Forms.DataGridView()
        Me.colImpuestoImporte = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblAdvertenciaIVADiferentes = New System.Windows.Forms.Label()
        Me.spcArriba = New System.Windows.Forms.SplitContainer()
        Me.gbxDatosFactura = New System.Windows.Forms.GroupBox()
        Me.pbxAutorizarModifVencimientoPresu = New System.Windows.Forms.PictureBox()
        Me.gbxVendedor = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cbxVendedor = New System.Windows.Forms.ComboBox()
        Me.pbxAutorizarVendedor = New System.Windows.Forms.PictureBox()
        Me.pbxAutorizarNroFactura = New System.Windows.Forms.PictureBox()
        Me.dtpVencimiento = New System.Windows.Forms.DateTimePicker()
        Me.lblVencimiento = New System.Windows.Forms.Label()
        Me.spcPieObs = New System.Windows.Forms.SplitContainer()
        Me.spcPieIzq = New System.Windows.Forms.SplitContainer()
        Me.cbxSucursalCliente = New System.Windows.Forms.ComboBox()
        Me.spcPieDcha = New System.Windows.Forms.SplitContainer()
        Me.cbxCondicionVenta = New System.Windows.Forms.ComboBox()
        Me.cbxPie = New System.Windows.Forms.ComboBox()
        Me.lblObs = New System.Windows.Forms.Label()
        Me.lblObservPie = New System.Windows.Forms.Label()
        Me.chkConsumidorFinal = New System.Windows.Forms.CheckBox()
        Me.lblConsumidorFinal = New System.Windows.Forms.Label()
        Me.txtObservacion = New System.Windows.Forms.TextBox()
        Me.chkObservaciones = New System.Windows.Forms.CheckBox()
        Me.cbxPtoVta = New System.Windows.Forms.ComboBox()
        Me.cbxTipo = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtNroFact = New System.Windows.Forms.TextBox()
        Me.lblTitNro = New System.Windows.Forms.Label()
        Me.spcFecha = New System.Windows.Forms.SplitContainer()
        Me.dtpFecha = New System.Windows.Forms.DateTimePicker()
        Me.pbxAutorizarModFecha = New System.Windows.Forms.PictureBox()
        Me.spcDer = New System.Windows.Forms.SplitContainer()
        Me.gbxDatosVehiculoEquipo = New System.Windows.Forms.GroupBox()
        Me.btnMasOpciones = New System.Windows.Forms.ToolStrip()
        Me.tsdMasOpciones = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnModificarEquipoVehiculo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEstadoEquipo = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnVueltaAuto = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnImagenesEquipoVehiculo = New System.Windows.Forms.ToolStripMenuItem()
        Me.txtEquipoVehiculo = New System.Windows.Forms.TextBox()
        Me.lblEquipoVehiculo = New System.Windows.Forms.Label()
        Me.gbxPagos = New System.Windows.Forms.GroupBox()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.picEstadoCuenta = New System.Windows.Forms.PictureBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblDeudaAVencer = New System.Windows.Forms.Label()
        Me.lblDeudaVencida = New System.Windows.Forms.Label()
        Me.spcListaPagos = New System.Windows.Forms.SplitContainer()
        Me.btnAutorizarLP = New System.Windows.Forms.Button()
        Me.lblListaPrecios = New System.Windows.Forms.Label()
        Me.cbxListaPrecios = New System.Windows.Forms.ComboBox()
        Me.spcPagos = New System.Windows.Forms.SplitContainer()
        Me.btnAgregarPago2 = New System.Windows.Forms.Button()
        Me.dgvPago = New System.Windows.Forms.DataGridView()
        Me.formapagoDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.importeDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ImportePesos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.loteDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cuponDataGridView = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Conciliado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmsPagos = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnAgregarPago = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnModificarPago = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnEliminarPago = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnVuelto = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnAnularCupon = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCheques = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblTotalPago = New System.Windows.Forms.Label()
        Me.lblFormasPagoPres = New System.Windows.Forms.Label()
        Me.cbxFormasPagoPres = New System.Windows.Forms.ComboBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDiferencia = New System.Windows.Forms.Label()
        Me.lblFinanciacion = New System.Windows.Forms.Label()
        Me.lblPromocion = New System.Windows.Forms.Label()
        Me.lblTotalFactura = New System.Windows.Forms.Label()
        Me.erpError = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnModificarCliente = New System.Windows.Forms.Button()
        Me.btnBuscarCliente = New System.Windows.Forms.Button()
        Me.chkOrdenEntrega = New System.Windows.Forms.CheckBox()
        Me.ToolTipValidar = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrAbrir = New System.Windows.Forms.Timer(Me.components)
        Me.erpInfo = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.gbxTipoComprobante = New System.Windows.Forms.GroupBox()
        Me.spcPresupOtros = New System.Windows.Forms.SplitContainer()
        Me.btnPresupuesto = New System.Windows.Forms.Button()
        Me.spcPrefacFac = New System.Windows.Forms.SplitContainer()
        Me.btnPrefactura = New System.Windows.Forms.Button()
        Me.btnFactura = New System.Windows.Forms.Button()
        Me.lblTipoComprobante = New System.Windows.Forms.Label()
        Me.ttpGlobo = New System.Windows.Forms.ToolTip(Me.components)
        Me.erpInfoCliente = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.erpFormasPago = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.erpWarning = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.lblDatosCliente = New System.Windows.Forms.Label()
        Me.tmrMje = New System.Windows.Forms.Timer(Me.components)
        Me.cmsLinea.SuspendLayout()
        Me.cmsObservaciones.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.PrincipalPanel.SuspendLayout()
        CType(Me.spcGeneral, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcGeneral.Panel1.SuspendLayout()
        Me.spcGeneral.Panel2.SuspendLayout()
        Me.spcGeneral.SuspendLayout()
        CType(Me.spcLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcLineas.Panel1.SuspendLayout()
        Me.spcLineas.Panel2.SuspendLayout()
        Me.spcLineas.SuspendLayout()
        Me.gbxTiendaPuntos.SuspendLayout()
        Me.flpTiendaDePuntos.SuspendLayout()
        CType(Me.spcAgrLineaGrilla, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcAgrLineaGrilla.Panel1.SuspendLayout()
        Me.spcAgrLineaGrilla.Panel2.SuspendLayout()
        Me.spcAgrLineaGrilla.SuspendLayout()
        Me.gbxProdPed.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.gbxDeposito.SuspendLayout()
        Me.gbxTrabajo.SuspendLayout()
        Me.gbxProductoBuscar.SuspendLayout()
        Me.gbxAgregar.SuspendLayout()
        Me.tsAgregar.SuspendLayout()
        Me.gbxPromocion.SuspendLayout()
        Me.gbxLote.SuspendLayout()
        CType(Me.spcProxLote, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcProxLote.Panel1.SuspendLayout()
        Me.spcProxLote.Panel2.SuspendLayout()
        Me.spcProxLote.SuspendLayout()
        CType(Me.pbxAutorizarTomarUltLote, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcLineasOrd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcLineasOrd.Panel1.SuspendLayout()
        Me.spcLineasOrd.Panel2.SuspendLayout()
        Me.spcLineasOrd.SuspendLayout()
        Me.pnlLineasOrd.SuspendLayout()
        Me.gbxLineas.SuspendLayout()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxImpuestos.SuspendLayout()
        CType(Me.dgvFacturaImpuesto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcArriba, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcArriba.Panel1.SuspendLayout()
        Me.spcArriba.Panel2.SuspendLayout()
        Me.spcArriba.SuspendLayout()
        Me.gbxDatosFactura.SuspendLayout()
        CType(Me.pbxAutorizarModifVencimientoPresu, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxVendedor.SuspendLayout()
        CType(Me.pbxAutorizarVendedor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxAutorizarNroFactura, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcPieObs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPieObs.Panel1.SuspendLayout()
        Me.spcPieObs.Panel2.SuspendLayout()
        Me.spcPieObs.SuspendLayout()
        CType(Me.spcPieIzq, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPieIzq.Panel1.SuspendLayout()
        Me.spcPieIzq.Panel2.SuspendLayout()
        Me.spcPieIzq.SuspendLayout()
        CType(Me.spcPieDcha, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPieDcha.Panel1.SuspendLayout()
        Me.spcPieDcha.Panel2.SuspendLayout()
        Me.spcPieDcha.SuspendLayout()
        CType(Me.spcFecha, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcFecha.Panel1.SuspendLayout()
        Me.spcFecha.Panel2.SuspendLayout()
        Me.spcFecha.SuspendLayout()
        CType(Me.pbxAutorizarModFecha, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcDer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcDer.Panel1.SuspendLayout()
        Me.spcDer.Panel2.SuspendLayout()
        Me.spcDer.SuspendLayout()
        Me.gbxDatosVehiculoEquipo.SuspendLayout()
        Me.btnMasOpciones.SuspendLayout()
        Me.gbxPagos.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.picEstadoCuenta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spcListaPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcListaPagos.Panel1.SuspendLayout()
        Me.spcListaPagos.Panel2.SuspendLayout()
        Me.spcListaPagos.SuspendLayout()
        CType(Me.spcPagos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPagos.Panel1.SuspendLayout()
        Me.spcPagos.Panel2.SuspendLayout()
        Me.spcPagos.SuspendLayout()
        CType(Me.dgvPago, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsPagos.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxTipoComprobante.SuspendLayout()
        CType(Me.spcPresupOtros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPresupOtros.Panel1.SuspendLayout()
        Me.spcPresupOtros.Panel2.SuspendLayout()
        Me.spcPresupOtros.SuspendLayout()
        CType(Me.spcPrefacFac, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spcPrefacFac.Panel1.SuspendLayout()
        Me.spcPrefacFac.Panel2.SuspendLayout()
        Me.spcPrefacFac.SuspendLayout()
        CType(Me.erpInfoCliente, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpFormasPago, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblFecha
        '
        Me.lblFecha.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFecha.AutoSize = True
        Me.lblFecha.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFecha.ForeColor = System.Drawing.Color.White
        Me.lblFecha.Location = New System.Drawing.Point(3, 6)
        Me.lblFecha.Name = "lblFecha"
        Me.lblFecha.Size = New System.Drawing.Size(45, 13)
        Me.lblFecha.TabIndex = 1
        Me.lblFecha.Text = "Fecha:"
        '
        'cmsLinea
        '
        Me.cmsLinea.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsLinea.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnDescuento, Me.btnRecargo, Me.btnAgregarAnticipo, Me.ToolStripSeparator3, Me.btnAgregarDesc, Me.btnModificarCodBarraServicio, Me.btnModificarImporte, Me.btnModificarCantidad, Me.btnModificarDescuento, Me.btnBonificarPrecio, Me.btnVerUtilidades, Me.ToolStripSeparator2, Me.btnVerAgrupacion, Me.ToolStripSeparator4, Me.btnEliminarLinea, Me.btnAgregarGarantia})
        Me.cmsLinea.Name = "cmsLinea"
        Me.cmsLinea.Size = New System.Drawing.Size(232, 360)
        '
        'btnDescuento
        '
        Me.btnDescuento.Name = "btnDescuento"
        Me.btnDescuento.Size = New System.Drawing.Size(231, 26)
        Me.btnDescuento.Text = "Descuento"
        '
        'btnRecargo
        '
        Me.btnRecargo.Name = "btnRecargo"
        Me.btnRecargo.Size = New System.Drawing.Size(231, 26)
        Me.btnRecargo.Text = "Recargo"
        '
        'btnAgregarAnticipo
        '
        Me.btnAgregarAnticipo.Image = CType(resources.GetObject("btnAgregarAnticipo.Image"), System.Drawing.Image)
        Me.btnAgregarAnticipo.Name = "btnAgregarAnticipo"
        Me.btnAgregarAnticipo.Size = New System.Drawing.Size(231, 26)
        Me.btnAgregarAnticipo.Text = "Buscar Anticipo"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(228, 6)
        '
        'btnAgregarDesc
        '
        Me.btnAgregarDesc.Name = "btnAgregarDesc"
        Me.btnAgregarDesc.Size = New System.Drawing.Size(231, 26)
        Me.btnAgregarDesc.Text = "Modificar Descripción"
        '
        'btnModificarCodBarraServicio
        '
        Me.btnModificarCodBarraServicio.Name = "btnModificarCodBarraServicio"
        Me.btnModificarCodBarraServicio.Size = New System.Drawing.Size(231, 26)
        Me.btnModificarCodBarraServicio.Text = "Modificar Cod. Barra Servicio"
        '
        'btnModificarImporte
        '
        Me.btnModificarImporte.Image = CType(resources.GetObject("btnModificarImporte.Image"), System.Drawing.Image)
        Me.btnModificarImporte.Name = "btnModificarImporte"
        Me.btnModificarImporte.Size = New System.Drawing.Size(231, 26)
        Me.btnModificarImporte.Text = "Modificar Importe"
        '
        'btnModificarCantidad
        '
        Me.btnModificarCantidad.Image = CType(resources.GetObject("btnModificarCantidad.Image"), System.Drawing.Image)
        Me.btnModificarCantidad.Name = "btnModificarCantidad"
        Me.btnModificarCantidad.Size = New System.Drawing.Size(231, 26)
        Me.btnModificarCantidad.Text = "Modificar Cantidad"
        '
        'btnModificarDescuento
        '
        Me.btnModificarDescuento.Name = "btnModificarDescuento"
        Me.btnModificarDescuento.Size = New System.Drawing.Size(231, 26)
        Me.btnModificarDescuento.Text = "Modificar Descuento"
        '
        'btnBonificarPrecio
        '
        Me.btnBonificarPrecio.Name = "btnBonificarPrecio"
        Me.btnBonificarPrecio.Size = New System.Drawing.Size(231, 26)
        Me.btnBonificarPrecio.Text = "Bonificar Precio"
        Me.btnBonificarPrecio.Visible = False
        '
        'btnVerUtilidades
        '
        Me.btnVerUtilidades.AutoToolTip = True
        Me.btnVerUtilidades.Name = "btnVerUtilidades"
        Me.btnVerUtilidades.Size = New System.Drawing.Size(231, 26)
        Me.btnVerUtilidades.Text = "Ver Utilidades"
        Me.btnVerUtilidades.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(228, 6)
        '
        'btnVerAgrupacion
        '
        Me.btnVerAgrupacion.Image = CType(resources.GetObject("btnVerAgrupacion.Image"), System.Drawing.Image)
        Me.btnVerAgrupacion.Name = "btnVerAgrupacion"
        Me.btnVerAgrupacion.Size = New System.Drawing.Size(231, 26)
        Me.btnVerAgrupacion.Text = "Ver Agrupación"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(228, 6)
        '
        'btnEliminarLinea
        '
        Me.btnEliminarLinea.Image = CType(resources.GetObject("btnEliminarLinea.Image"), System.Drawing.Image)
        Me.btnEliminarLinea.Name = "btnEliminarLinea"
        Me.btnEliminarLinea.Size = New System.Drawing.Size(231, 26)
        Me.btnEliminarLinea.Text = "Eliminar"
        '
        'btnAgregarGarantia
        '
        Me.btnAgregarGarantia.Name = "btnAgregarGarantia"
        Me.btnAgregarGarantia.Size = New System.Drawing.Size(231, 26)
        Me.btnAgregarGarantia.Text = "Agregar Garantía"
        '
        'cmsObservaciones
        '
        Me.cmsObservaciones.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsObservaciones.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCopiarPropProductos})
        Me.cmsObservaciones.Name = "cmsObservaciones"
        Me.cmsObservaciones.Size = New System.Drawing.Size(198, 26)
        '
        'btnCopiarPropProductos
        '
        Me.btnCopiarPropProductos.Name = "btnCopiarPropProductos"
        Me.btnCopiarPropProductos.Size = New System.Drawing.Size(197, 22)
        Me.btnCopiarPropProductos.Text = "Copiar Prop. Productos"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.AutoSize = False
        Me.ToolStrip2.BackColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.ToolStrip2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStrip2.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAceptar, Me.ToolStripLabel1})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip2.Size = New System.Drawing.Size(774, 40)
        Me.ToolStrip2.TabIndex = 0
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'btnAceptar
        '
        Me.btnAceptar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnGenerarOrden, Me.btnGenerarOrdenAgil})
        Me.btnAceptar.ForeColor = System.Drawing.Color.White
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(97, 37)
        Me.btnAceptar.Text = "&Guardar"
        '
        'btnGenerarOrden
        '
        Me.btnGenerarOrden.Name = "btnGenerarOrden"
        Me.btnGenerarOrden.Size = New System.Drawing.Size(269, 22)
        Me.btnGenerarOrden.Text = "Aceptar y Generar Orden"
        '
        'btnGenerarOrdenAgil
        '
        Me.btnGenerarOrdenAgil.Name = "btnGenerarOrdenAgil"
        Me.btnGenerarOrdenAgil.Size = New System.Drawing.Size(269, 22)
        Me.btnGenerarOrdenAgil.Text = "Aceptar y Generar Orden Ágil"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Verdana", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripLabel1.Margin = New System.Windows.Forms.Padding(120, 1, 0, 2)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(0, 37)
        '
        'PrincipalPanel
        '
        Me.PrincipalPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrincipalPanel.Controls.Add(Me.lblInfoRetiroPosterior)
        Me.PrincipalPanel.Controls.Add(Me.spcGeneral)
        Me.PrincipalPanel.Controls.Add(Me.lblAdvertenciaIVADiferentes)
        Me.PrincipalPanel.Controls.Add(Me.spcArriba)
        Me.PrincipalPanel.Controls.Add(Me.Panel4)
        Me.PrincipalPanel.Enabled = False
        Me.PrincipalPanel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrincipalPanel.Location = New System.Drawing.Point(0, 44)
        Me.PrincipalPanel.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.PrincipalPanel.Name = "PrincipalPanel"
        Me.PrincipalPanel.Size = New System.Drawing.Size(774, 586)
        Me.PrincipalPanel.TabIndex = 167
        '
        'lblInfoRetiroPosterior
        '
        Me.lblInfoRetiroPosterior.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfoRetiroPosterior.AutoEllipsis = True
        Me.lblInfoRetiroPosterior.Font = New System.Drawing.Font("Verdana", 6.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfoRetiroPosterior.ForeColor = System.Drawing.Color.Red
        Me.lblInfoRetiroPosterior.Location = New System.Drawing.Point(18, 3)
        Me.lblInfoRetiroPosterior.Name = "lblInfoRetiroPosterior"
        Me.lblInfoRetiroPosterior.Size = New System.Drawing.Size(726, 15)
        Me.lblInfoRetiroPosterior.TabIndex = 180
        Me.lblInfoRetiroPosterior.Text = "*Los Productos de la Factura no se van a reservar"
        '
        'spcGeneral
        '
        Me.spcGeneral.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcGeneral.Location = New System.Drawing.Point(2, 241)
        Me.spcGeneral.Name = "spcGeneral"
        Me.spcGeneral.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcGeneral.Panel1
        '
        Me.spcGeneral.Panel1.Controls.Add(Me.spcLineas)
        '
        'spcGeneral.Panel2
        '
        Me.spcGeneral.Panel2.Controls.Add(Me.gbxImpuestos)
        Me.spcGeneral.Size = New System.Drawing.Size(768, 286)
        Me.spcGeneral.SplitterDistance = 226
        Me.spcGeneral.SplitterWidth = 6
        Me.spcGeneral.TabIndex = 179
        '
        'spcLineas
        '
        Me.spcLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcLineas.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcLineas.IsSplitterFixed = True
        Me.spcLineas.Location = New System.Drawing.Point(0, 0)
        Me.spcLineas.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.spcLineas.Name = "spcLineas"
        Me.spcLineas.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcLineas.Panel1
        '
        Me.spcLineas.Panel1.Controls.Add(Me.gbxTiendaPuntos)
        '
        'spcLineas.Panel2
        '
        Me.spcLineas.Panel2.Controls.Add(Me.spcAgrLineaGrilla)
        Me.spcLineas.Size = New System.Drawing.Size(768, 226)
        Me.spcLineas.SplitterDistance = 52
        Me.spcLineas.SplitterWidth = 1
        Me.spcLineas.TabIndex = 176
        '
        'gbxTiendaPuntos
        '
        Me.gbxTiendaPuntos.AccessibleName = "Tienda de Puntos"
        Me.gbxTiendaPuntos.Controls.Add(Me.flpTiendaDePuntos)
        Me.gbxTiendaPuntos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxTiendaPuntos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxTiendaPuntos.Location = New System.Drawing.Point(0, 0)
        Me.gbxTiendaPuntos.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbxTiendaPuntos.Name = "gbxTiendaPuntos"
        Me.gbxTiendaPuntos.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbxTiendaPuntos.Size = New System.Drawing.Size(768, 52)
        Me.gbxTiendaPuntos.TabIndex = 0
        Me.gbxTiendaPuntos.TabStop = False
        Me.gbxTiendaPuntos.Text = "Tienda De Puntos"
        '
        'flpTiendaDePuntos
        '
        Me.flpTiendaDePuntos.Controls.Add(Me.btnEstadoTiendaPuntos)
        Me.flpTiendaDePuntos.Controls.Add(Me.lblUserTiendaPuntos)
        Me.flpTiendaDePuntos.Controls.Add(Me.lblIconoTiendaPuntos)
        Me.flpTiendaDePuntos.Controls.Add(Me.lblScoreTiendaPuntos)
        Me.flpTiendaDePuntos.Location = New System.Drawing.Point(3, 16)
        Me.flpTiendaDePuntos.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.flpTiendaDePuntos.Name = "flpTiendaDePuntos"
        Me.flpTiendaDePuntos.Size = New System.Drawing.Size(759, 29)
        Me.flpTiendaDePuntos.TabIndex = 0
        '
        'btnEstadoTiendaPuntos
        '
        Me.btnEstadoTiendaPuntos.AccessibleName = "Estado conexion tienda de putnos"
        Me.btnEstadoTiendaPuntos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEstadoTiendaPuntos.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEstadoTiendaPuntos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEstadoTiendaPuntos.ForeColor = System.Drawing.Color.Black
        Me.btnEstadoTiendaPuntos.Location = New System.Drawing.Point(3, 3)
        Me.btnEstadoTiendaPuntos.Name = "btnEstadoTiendaPuntos"
        Me.btnEstadoTiendaPuntos.Size = New System.Drawing.Size(24, 24)
        Me.btnEstadoTiendaPuntos.TabIndex = 204
        Me.btnEstadoTiendaPuntos.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEstadoTiendaPuntos.UseVisualStyleBackColor = True
        '
        'lblUserTiendaPuntos
        '
        Me.lblUserTiendaPuntos.AccessibleName = "Usuario"
        Me.lblUserTiendaPuntos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblUserTiendaPuntos.AutoSize = True
        Me.lblUserTiendaPuntos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserTiendaPuntos.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblUserTiendaPuntos.Location = New System.Drawing.Point(33, 3)
        Me.lblUserTiendaPuntos.Margin = New System.Windows.Forms.Padding(3)
        Me.lblUserTiendaPuntos.Name = "lblUserTiendaPuntos"
        Me.lblUserTiendaPuntos.Padding = New System.Windows.Forms.Padding(0, 1, 0, 1)
        Me.lblUserTiendaPuntos.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lblUserTiendaPuntos.Size = New System.Drawing.Size(314, 24)
        Me.lblUserTiendaPuntos.TabIndex = 1
        Me.lblUserTiendaPuntos.Text = "No se encontro un cliente registado con el mail"
        Me.lblUserTiendaPuntos.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblIconoTiendaPuntos
        '
        Me.lblIconoTiendaPuntos.AccessibleName = "Puntos"
        Me.lblIconoTiendaPuntos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblIconoTiendaPuntos.AutoSize = True
        Me.lblIconoTiendaPuntos.BackColor = System.Drawing.Color.SeaGreen
        Me.lblIconoTiendaPuntos.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblIconoTiendaPuntos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIconoTiendaPuntos.ForeColor = System.Drawing.Color.Black
        Me.lblIconoTiendaPuntos.Image = CType(resources.GetObject("lblIconoTiendaPuntos.Image"), System.Drawing.Image)
        Me.lblIconoTiendaPuntos.Location = New System.Drawing.Point(350, 3)
        Me.lblIconoTiendaPuntos.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.lblIconoTiendaPuntos.Name = "lblIconoTiendaPuntos"
        Me.lblIconoTiendaPuntos.Padding = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.lblIconoTiendaPuntos.Size = New System.Drawing.Size(17, 24)
        Me.lblIconoTiendaPuntos.TabIndex = 205
        Me.lblIconoTiendaPuntos.Text = "  "
        Me.lblIconoTiendaPuntos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblScoreTiendaPuntos
        '
        Me.lblScoreTiendaPuntos.AccessibleName = "Puntos"
        Me.lblScoreTiendaPuntos.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblScoreTiendaPuntos.AutoSize = True
        Me.lblScoreTiendaPuntos.BackColor = System.Drawing.Color.SeaGreen
        Me.lblScoreTiendaPuntos.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblScoreTiendaPuntos.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScoreTiendaPuntos.ForeColor = System.Drawing.Color.Black
        Me.lblScoreTiendaPuntos.Location = New System.Drawing.Point(367, 3)
        Me.lblScoreTiendaPuntos.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.lblScoreTiendaPuntos.Name = "lblScoreTiendaPuntos"
        Me.lblScoreTiendaPuntos.Padding = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.lblScoreTiendaPuntos.Size = New System.Drawing.Size(125, 24)
        Me.lblScoreTiendaPuntos.TabIndex = 2
        Me.lblScoreTiendaPuntos.Text = "0 Puntos disponibles"
        Me.lblScoreTiendaPuntos.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'spcAgrLineaGrilla
        '
        Me.spcAgrLineaGrilla.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcAgrLineaGrilla.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcAgrLineaGrilla.IsSplitterFixed = True
        Me.spcAgrLineaGrilla.Location = New System.Drawing.Point(0, 0)
        Me.spcAgrLineaGrilla.Name = "spcAgrLineaGrilla"
        Me.spcAgrLineaGrilla.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcAgrLineaGrilla.Panel1
        '
        Me.spcAgrLineaGrilla.Panel1.Controls.Add(Me.gbxProdPed)
        '
        'spcAgrLineaGrilla.Panel2
        '
        Me.spcAgrLineaGrilla.Panel2.Controls.Add(Me.spcLineasOrd)
        Me.spcAgrLineaGrilla.Size = New System.Drawing.Size(768, 173)
        Me.spcAgrLineaGrilla.SplitterDistance = 71
        Me.spcAgrLineaGrilla.TabIndex = 0
        Me.spcAgrLineaGrilla.TabStop = False
        '
        'gbxProdPed
        '
        Me.gbxProdPed.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxProdPed.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxProdPed.Controls.Add(Me.FlowLayoutPanel1)
        Me.gbxProdPed.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxProdPed.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxProdPed.Location = New System.Drawing.Point(2, 4)
        Me.gbxProdPed.Name = "gbxProdPed"
        Me.gbxProdPed.Size = New System.Drawing.Size(768, 64)
        Me.gbxProdPed.TabIndex = 0
        Me.gbxProdPed.TabStop = False
        Me.gbxProdPed.Text = "Agregar Línea"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbxDeposito)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbxTrabajo)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbxProductoBuscar)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbxAgregar)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbxPromocion)
        Me.FlowLayoutPanel1.Controls.Add(Me.gbxLote)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 14)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(762, 43)
        Me.FlowLayoutPanel1.TabIndex = 158
        '
        'gbxDeposito
        '
        Me.gbxDeposito.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.gbxDeposito.Controls.Add(Me.cbxDeposito)
        Me.gbxDeposito.Location = New System.Drawing.Point(3, 3)
        Me.gbxDeposito.Name = "gbxDeposito"
        Me.gbxDeposito.Size = New System.Drawing.Size(215, 37)
        Me.gbxDeposito.TabIndex = 3
        Me.gbxDeposito.TabStop = False
        Me.gbxDeposito.Visible = False
        '
        'cbxDeposito
        '
        Me.cbxDeposito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxDeposito.DropDownWidth = 240
        Me.cbxDeposito.Enabled = False
        Me.cbxDeposito.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxDeposito.FormattingEnabled = True
        Me.cbxDeposito.Location = New System.Drawing.Point(4, 11)
        Me.cbxDeposito.Name = "cbxDeposito"
        Me.cbxDeposito.Size = New System.Drawing.Size(205, 21)
        Me.cbxDeposito.TabIndex = 1
        '
        'gbxTrabajo
        '
        Me.gbxTrabajo.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.gbxTrabajo.Controls.Add(Me.Label1)
        Me.gbxTrabajo.Controls.Add(Me.txtCodigoTrabajo)
        Me.gbxTrabajo.Controls.Add(Me.btnTrabajo2)
        Me.gbxTrabajo.Location = New System.Drawing.Point(224, 3)
        Me.gbxTrabajo.Name = "gbxTrabajo"
        Me.gbxTrabajo.Size = New System.Drawing.Size(198, 37)
        Me.gbxTrabajo.TabIndex = 214
        Me.gbxTrabajo.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(3, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Trabajo:"
        '
        'txtCodigoTrabajo
        '
        Me.txtCodigoTrabajo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCodigoTrabajo.Location = New System.Drawing.Point(58, 11)
        Me.txtCodigoTrabajo.Name = "txtCodigoTrabajo"
        Me.txtCodigoTrabajo.Size = New System.Drawing.Size(110, 21)
        Me.txtCodigoTrabajo.TabIndex = 1
        '
        'btnTrabajo2
        '
        Me.btnTrabajo2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTrabajo2.ForeColor = System.Drawing.Color.Black
        Me.btnTrabajo2.Image = My.Resources.Resources.buscar
        Me.btnTrabajo2.Location = New System.Drawing.Point(170, 8)
        Me.btnTrabajo2.Name = "btnTrabajo2"
        Me.btnTrabajo2.Size = New System.Drawing.Size(24, 26)
        Me.btnTrabajo2.TabIndex = 2
        Me.btnTrabajo2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnTrabajo2, "Buscar Trabajos")
        Me.btnTrabajo2.UseVisualStyleBackColor = True
        '
        'gbxProductoBuscar
        '
        Me.gbxProductoBuscar.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.gbxProductoBuscar.Controls.Add(Me.Label13)
        Me.gbxProductoBuscar.Controls.Add(Me.txtCodigoProducto)
        Me.gbxProductoBuscar.Controls.Add(Me.btnBuscarProductoStk)
        Me.gbxProductoBuscar.Location = New System.Drawing.Point(428, 3)
        Me.gbxProductoBuscar.Name = "gbxProductoBuscar"
        Me.gbxProductoBuscar.Size = New System.Drawing.Size(205, 37)
        Me.gbxProductoBuscar.TabIndex = 2
        Me.gbxProductoBuscar.TabStop = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.White
        Me.Label13.Location = New System.Drawing.Point(3, 15)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(62, 13)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Producto:"
        '
        'txtCodigoProducto
        '
        Me.txtCodigoProducto.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCodigoProducto.Location = New System.Drawing.Point(65, 11)
        Me.txtCodigoProducto.Name = "txtCodigoProducto"
        Me.txtCodigoProducto.Size = New System.Drawing.Size(110, 21)
        Me.txtCodigoProducto.TabIndex = 1
        '
        'btnBuscarProductoStk
        '
        Me.btnBuscarProductoStk.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarProductoStk.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarProductoStk.Image = My.Resources.Resources.buscar
        Me.btnBuscarProductoStk.Location = New System.Drawing.Point(177, 8)
        Me.btnBuscarProductoStk.Name = "btnBuscarProductoStk"
        Me.btnBuscarProductoStk.Size = New System.Drawing.Size(24, 26)
        Me.btnBuscarProductoStk.TabIndex = 2
        Me.btnBuscarProductoStk.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnBuscarProductoStk, "Buscar Producto en Stock")
        Me.btnBuscarProductoStk.UseVisualStyleBackColor = True
        '
        'gbxAgregar
        '
        Me.gbxAgregar.Controls.Add(Me.tsAgregar)
        Me.gbxAgregar.Location = New System.Drawing.Point(639, 3)
        Me.gbxAgregar.Name = "gbxAgregar"
        Me.gbxAgregar.Size = New System.Drawing.Size(102, 37)
        Me.gbxAgregar.TabIndex = 213
        Me.gbxAgregar.TabStop = False
        '
        'tsAgregar
        '
        Me.tsAgregar.Dock = System.Windows.Forms.DockStyle.None
        Me.tsAgregar.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsAgregar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsdAgregarMas})
        Me.tsAgregar.Location = New System.Drawing.Point(3, 8)
        Me.tsAgregar.Name = "tsAgregar"
        Me.tsAgregar.Size = New System.Drawing.Size(94, 27)
        Me.tsAgregar.TabIndex = 211
        '
        'tsdAgregarMas
        '
        Me.tsdAgregarMas.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnConcepto, Me.btnTrabajo, Me.btnContrato, Me.btnRemito})
        Me.tsdAgregarMas.ForeColor = System.Drawing.Color.Black
        Me.tsdAgregarMas.Image = My.Resources.Resources.buscar
        Me.tsdAgregarMas.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsdAgregarMas.Name = "tsdAgregarMas"
        Me.tsdAgregarMas.Size = New System.Drawing.Size(82, 24)
        Me.tsdAgregarMas.Text = "Agregar"
        '
        'btnConcepto
        '
        Me.btnConcepto.Name = "btnConcepto"
        Me.btnConcepto.Size = New System.Drawing.Size(126, 22)
        Me.btnConcepto.Text = "Concepto"
        '
        'btnTrabajo
        '
        Me.btnTrabajo.Name = "btnTrabajo"
        Me.btnTrabajo.Size = New System.Drawing.Size(126, 22)
        Me.btnTrabajo.Text = "Trabajo"
        '
        'btnContrato
        '
        Me.btnContrato.Name = "btnContrato"
        Me.btnContrato.Size = New System.Drawing.Size(126, 22)
        Me.btnContrato.Text = "Contrato"
        '
        'btnRemito
        '
        Me.btnRemito.Name = "btnRemito"
        Me.btnRemito.Size = New System.Drawing.Size(126, 22)
        Me.btnRemito.Text = "Remito"
        '
        'gbxPromocion
        '
        Me.gbxPromocion.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.gbxPromocion.Controls.Add(Me.btnPromocion)
        Me.gbxPromocion.Location = New System.Drawing.Point(3, 46)
        Me.gbxPromocion.Name = "gbxPromocion"
        Me.gbxPromocion.Size = New System.Drawing.Size(98, 37)
        Me.gbxPromocion.TabIndex = 3
        Me.gbxPromocion.TabStop = False
        '
        'btnPromocion
        '
        Me.btnPromocion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPromocion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPromocion.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnPromocion.Image = My.Resources.Resources.add
        Me.btnPromocion.Location = New System.Drawing.Point(3, 9)
        Me.btnPromocion.Name = "btnPromocion"
        Me.btnPromocion.Size = New System.Drawing.Size(92, 25)
        Me.btnPromocion.TabIndex = 154
        Me.btnPromocion.Text = "Promoción"
        Me.btnPromocion.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnPromocion, "Seleccione las líneas de la factura para calcular la promoción")
        Me.btnPromocion.UseVisualStyleBackColor = True
        '
        'gbxLote
        '
        Me.gbxLote.Controls.Add(Me.spcProxLote)
        Me.gbxLote.Location = New System.Drawing.Point(107, 46)
        Me.gbxLote.Name = "gbxLote"
        Me.gbxLote.Size = New System.Drawing.Size(185, 37)
        Me.gbxLote.TabIndex = 6
        Me.gbxLote.TabStop = False
        '
        'spcProxLote
        '
        Me.spcProxLote.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcProxLote.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcProxLote.IsSplitterFixed = True
        Me.spcProxLote.Location = New System.Drawing.Point(4, 9)
        Me.spcProxLote.Name = "spcProxLote"
        '
        'spcProxLote.Panel1
        '
        Me.spcProxLote.Panel1.Controls.Add(Me.pbxAutorizarTomarUltLote)
        '
        'spcProxLote.Panel2
        '
        Me.spcProxLote.Panel2.Controls.Add(Me.chkUltimoLote)
        Me.spcProxLote.Size = New System.Drawing.Size(177, 25)
        Me.spcProxLote.SplitterDistance = 25
        Me.spcProxLote.SplitterWidth = 6
        Me.spcProxLote.TabIndex = 5
        '
        'pbxAutorizarTomarUltLote
        '
        Me.pbxAutorizarTomarUltLote.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxAutorizarTomarUltLote.Image = CType(resources.GetObject("pbxAutorizarTomarUltLote.Image"), System.Drawing.Image)
        Me.pbxAutorizarTomarUltLote.Location = New System.Drawing.Point(4, 3)
        Me.pbxAutorizarTomarUltLote.Name = "pbxAutorizarTomarUltLote"
        Me.pbxAutorizarTomarUltLote.Size = New System.Drawing.Size(15, 17)
        Me.pbxAutorizarTomarUltLote.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxAutorizarTomarUltLote.TabIndex = 203
        Me.pbxAutorizarTomarUltLote.TabStop = False
        '
        'chkUltimoLote
        '
        Me.chkUltimoLote.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkUltimoLote.AutoSize = True
        Me.chkUltimoLote.Enabled = False
        Me.chkUltimoLote.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUltimoLote.ForeColor = System.Drawing.Color.White
        Me.chkUltimoLote.Location = New System.Drawing.Point(4, 3)
        Me.chkUltimoLote.Name = "chkUltimoLote"
        Me.chkUltimoLote.Size = New System.Drawing.Size(138, 17)
        Me.chkUltimoLote.TabIndex = 202
        Me.chkUltimoLote.Text = "Lote prox. a vencer"
        Me.ToolTip1.SetToolTip(Me.chkUltimoLote, "Seleccionar el prox. Lote  a vencer")
        Me.chkUltimoLote.UseVisualStyleBackColor = True
        '
        'spcLineasOrd
        '
        Me.spcLineasOrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcLineasOrd.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcLineasOrd.IsSplitterFixed = True
        Me.spcLineasOrd.Location = New System.Drawing.Point(0, 0)
        Me.spcLineasOrd.Name = "spcLineasOrd"
        '
        'spcLineasOrd.Panel1
        '
        Me.spcLineasOrd.Panel1.Controls.Add(Me.pnlLineasOrd)
        '
        'spcLineasOrd.Panel2
        '
        Me.spcLineasOrd.Panel2.Controls.Add(Me.gbxLineas)
        Me.spcLineasOrd.Size = New System.Drawing.Size(768, 98)
        Me.spcLineasOrd.SplitterDistance = 38
        Me.spcLineasOrd.SplitterWidth = 6
        Me.spcLineasOrd.TabIndex = 1
        '
        'pnlLineasOrd
        '
        Me.pnlLineasOrd.Controls.Add(Me.btnAbajo)
        Me.pnlLineasOrd.Controls.Add(Me.btnArriba)
        Me.pnlLineasOrd.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLineasOrd.Location = New System.Drawing.Point(0, 0)
        Me.pnlLineasOrd.Name = "pnlLineasOrd"
        Me.pnlLineasOrd.Size = New System.Drawing.Size(38, 98)
        Me.pnlLineasOrd.TabIndex = 1
        '
        'btnAbajo
        '
        Me.btnAbajo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbajo.Image = CType(resources.GetObject("btnAbajo.Image"), System.Drawing.Image)
        Me.btnAbajo.Location = New System.Drawing.Point(7, 52)
        Me.btnAbajo.Name = "btnAbajo"
        Me.btnAbajo.Size = New System.Drawing.Size(25, 30)
        Me.btnAbajo.TabIndex = 44
        Me.btnAbajo.UseVisualStyleBackColor = True
        '
        'btnArriba
        '
        Me.btnArriba.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnArriba.Image = CType(resources.GetObject("btnArriba.Image"), System.Drawing.Image)
        Me.btnArriba.Location = New System.Drawing.Point(7, 22)
        Me.btnArriba.Name = "btnArriba"
        Me.btnArriba.Size = New System.Drawing.Size(25, 30)
        Me.btnArriba.TabIndex = 43
        Me.btnArriba.UseVisualStyleBackColor = True
        '
        'gbxLineas
        '
        Me.gbxLineas.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxLineas.Controls.Add(Me.lblCantLineas)
        Me.gbxLineas.Controls.Add(Me.dgvLineas)
        Me.gbxLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxLineas.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxLineas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxLineas.Location = New System.Drawing.Point(0, 0)
        Me.gbxLineas.Name = "gbxLineas"
        Me.gbxLineas.Size = New System.Drawing.Size(724, 98)
        Me.gbxLineas.TabIndex = 0
        Me.gbxLineas.TabStop = False
        Me.gbxLineas.Text = "Items"
        '
        'lblCantLineas
        '
        Me.lblCantLineas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCantLineas.AutoSize = True
        Me.lblCantLineas.Location = New System.Drawing.Point(360, 0)
        Me.lblCantLineas.Name = "lblCantLineas"
        Me.lblCantLineas.Size = New System.Drawing.Size(86, 14)
        Me.lblCantLineas.TabIndex = 43
        Me.lblCantLineas.Text = "Cant. Líneas"
        '
        'dgvLineas
        '
        Me.dgvLineas.AllowUserToAddRows = False
        Me.dgvLineas.AllowUserToDeleteRows = False
        Me.dgvLineas.AllowUserToOrderColumns = True
        Me.dgvLineas.AllowUserToResizeRows = False
        Me.dgvLineas.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.dgvLineas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvLineas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colCantidad, Me.colMagnitud, Me.colFacturaLinea, Me.codBarra, Me.descripcion, Me.colCantPorBulto, Me.colDeposito, Me.Precio, Me.bonificacion, Me.colInteres, Me.IVA, Me.SubTotal, Me.producto_id, Me.trabajo_orden_id, Me.promocion_linea_id, Me.colLstLineas})
        Me.dgvLineas.ContextMenuStrip = Me.cmsLinea
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvLineas.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvLineas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLineas.Location = New System.Drawing.Point(3, 18)
        Me.dgvLineas.Name = "dgvLineas"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvLineas.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvLineas.RowHeadersVisible = False
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.dgvLineas.RowsDefaultCellStyle = DataGridViewCellStyle4
        Me.dgvLineas.RowTemplate.Height = 24
        Me.dgvLineas.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLineas.Size = New System.Drawing.Size(718, 77)
        Me.dgvLineas.TabIndex = 42
        '
        'colCantidad
        '
        Me.colCantidad.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colCantidad.DataPropertyName = "cant"
        Me.colCantidad.HeaderText = "#"
        Me.colCantidad.Name = "colCantidad"
        Me.colCantidad.Width = 42
        '
        'colMagnitud
        '
        Me.colMagnitud.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colMagnitud.DataPropertyName = "vUnidad"
        Me.colMagnitud.HeaderText = ""
        Me.colMagnitud.Name = "colMagnitud"
        Me.colMagnitud.Width = 19
        '
        'colFacturaLinea
        '
        Me.colFacturaLinea.DataPropertyName = "FacturaLinea"
        Me.colFacturaLinea.HeaderText = "factura_linea"
        Me.colFacturaLinea.Name = "colFacturaLinea"
        Me.colFacturaLinea.Visible = False
        '
        'codBarra
        '
        Me.codBarra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.codBarra.DataPropertyName = "cod_bar"
        Me.codBarra.HeaderText = "Código"
        Me.codBarra.Name = "codBarra"
        Me.codBarra.Width = 76
        '
        'descripcion
        '
        Me.descripcion.DataPropertyName = "descrip"
        Me.descripcion.HeaderText = "Descripción"
        Me.descripcion.Name = "descripcion"
        Me.descripcion.Width = 200
        '
        'colCantPorBulto
        '
        Me.colCantPorBulto.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colCantPorBulto.DataPropertyName = "vCantBultos"
        Me.colCantPorBulto.HeaderText = "Bultos"
        Me.colCantPorBulto.Name = "colCantPorBulto"
        Me.colCantPorBulto.Width = 71
        '
        'colDeposito
        '
        Me.colDeposito.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colDeposito.DataPropertyName = "vDepositoLinea"
        Me.colDeposito.HeaderText = "Depósito"
        Me.colDeposito.Name = "colDeposito"
        Me.colDeposito.Width = 88
        '
        'Precio
        '
        Me.Precio.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Precio.DataPropertyName = "precio"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle5.Format = "N2"
        DataGridViewCellStyle5.NullValue = Nothing
        Me.Precio.DefaultCellStyle = DataGridViewCellStyle5
        Me.Precio.HeaderText = "P.U. c/IVA"
        Me.Precio.Name = "Precio"
        Me.Precio.Width = 91
        '
        'bonificacion
        '
        Me.bonificacion.DataPropertyName = "vBonificacionUnitaria"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.Format = "N2"
        DataGridViewCellStyle6.NullValue = Nothing
        Me.bonificacion.DefaultCellStyle = DataGridViewCellStyle6
        Me.bonificacion.HeaderText = "Desc/Rec"
        Me.bonificacion.Name = "bonificacion"
        Me.bonificacion.Width = 80
        '
        'colInteres
        '
        Me.colInteres.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colInteres.DataPropertyName = "interes"
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle7.Format = "N2"
        DataGridViewCellStyle7.NullValue = Nothing
        Me.colInteres.DefaultCellStyle = DataGridViewCellStyle7
        Me.colInteres.HeaderText = "Interés"
        Me.colInteres.Name = "colInteres"
        Me.colInteres.Width = 78
        '
        'IVA
        '
        Me.IVA.DataPropertyName = "vImporteIva"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle8.Format = "N2"
        Me.IVA.DefaultCellStyle = DataGridViewCellStyle8
        Me.IVA.HeaderText = "I.V.A."
        Me.IVA.Name = "IVA"
        Me.IVA.Width = 70
        '
        'SubTotal
        '
        Me.SubTotal.DataPropertyName = "v_Subtotal"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle9.Format = "N2"
        Me.SubTotal.DefaultCellStyle = DataGridViewCellStyle9
        Me.SubTotal.HeaderText = "Sub Total"
        Me.SubTotal.Name = "SubTotal"
        Me.SubTotal.Width = 80
        '
        'producto_id
        '
        Me.producto_id.DataPropertyName = "producto_id"
        Me.producto_id.HeaderText = "producto_id"
        Me.producto_id.Name = "producto_id"
        Me.producto_id.Visible = False
        '
        'trabajo_orden_id
        '
        Me.trabajo_orden_id.DataPropertyName = "trabajo_orden_id"
        Me.trabajo_orden_id.HeaderText = "trabajo_orden_id"
        Me.trabajo_orden_id.Name = "trabajo_orden_id"
        Me.trabajo_orden_id.Visible = False
        '
        'promocion_linea_id
        '
        Me.promocion_linea_id.DataPropertyName = "promocion_linea_id"
        Me.promocion_linea_id.HeaderText = "promocion_linea_id"
        Me.promocion_linea_id.Name = "promocion_linea_id"
        Me.promocion_linea_id.Visible = False
        '
        'colLstLineas
        '
        Me.colLstLineas.DataPropertyName = "lstLineas"
        Me.colLstLineas.HeaderText = "Lineas"
        Me.colLstLineas.Name = "colLstLineas"
        Me.colLstLineas.Visible = False
        '
        'gbxImpuestos
        '
        Me.gbxImpuestos.Controls.Add(Me.dgvFacturaImpuesto)
        Me.gbxImpuestos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxImpuestos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxImpuestos.Location = New System.Drawing.Point(0, 0)
        Me.gbxImpuestos.Name = "gbxImpuestos"
        Me.gbxImpuestos.Size = New System.Drawing.Size(768, 54)
        Me.gbxImpuestos.TabIndex = 3
        Me.gbxImpuestos.TabStop = False
        Me.gbxImpuestos.Text = "Impuestos"
        '
        'dgvFacturaImpuesto
        '
        Me.dgvFacturaImpuesto.AllowUserToAddRows = False
        Me.dgvFacturaImpuesto.AllowUserToDeleteRows = False
        Me.dgvFacturaImpuesto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvFacturaImpuesto.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFacturaImpuesto.ColumnHeadersVisible = False
        Me.dgvFacturaImpuesto.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colImpuestoImporte})
        Me.dgvFacturaImpuesto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFacturaImpuesto.Location = New System.Drawing.Point(3, 17)
        Me.dgvFacturaImpuesto.MultiSelect = False
        Me.dgvFacturaImpuesto.Name = "dgvFacturaImpuesto"
        Me.dgvFacturaImpuesto.ReadOnly = True
        Me.dgvFacturaImpuesto.RowHeadersVisible = False
        Me.dgvFacturaImpuesto.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvFacturaImpuesto.Size = New System.Drawing.Size(762, 34)
        Me.dgvFacturaImpuesto.TabIndex = 0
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
        'lblAdvertenciaIVADiferentes
        '
        Me.lblAdvertenciaIVADiferentes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAdvertenciaIVADiferentes.AutoEllipsis = True
        Me.lblAdvertenciaIVADiferentes.Font = New System.Drawing.Font("Verdana", 6.5!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdvertenciaIVADiferentes.ForeColor = System.Drawing.Color.Red
        Me.lblAdvertenciaIVADiferentes.Location = New System.Drawing.Point(16, 530)
        Me.lblAdvertenciaIVADiferentes.Name = "lblAdvertenciaIVADiferentes"
        Me.lblAdvertenciaIVADiferentes.Size = New System.Drawing.Size(752, 14)
        Me.lblAdvertenciaIVADiferentes.TabIndex = 177
        Me.lblAdvertenciaIVADiferentes.Text = "*La suma de los campos positivos debe ser igual a la suma de los campos negativos" &
    ", con el mismo IVA."
        '
        'spcArriba
        '
        Me.spcArriba.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcArriba.Location = New System.Drawing.Point(2, 21)
        Me.spcArriba.Name = "spcArriba"
        '
        'spcArriba.Panel1
        '
        Me.spcArriba.Panel1.Controls.Add(Me.gbxDatosFactura)
        '
        'spcArriba.Panel2
        '
        Me.spcArriba.Panel2.Controls.Add(Me.spcDer)
        Me.spcArriba.Size = New System.Drawing.Size(769, 214)
        Me.spcArriba.SplitterDistance = 380
        Me.spcArriba.SplitterWidth = 8
        Me.spcArriba.TabIndex = 0
        '
        'gbxDatosFactura
        '
        Me.gbxDatosFactura.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxDatosFactura.Controls.Add(Me.pbxAutorizarModifVencimientoPresu)
        Me.gbxDatosFactura.Controls.Add(Me.gbxVendedor)
        Me.gbxDatosFactura.Controls.Add(Me.pbxAutorizarNroFactura)
        Me.gbxDatosFactura.Controls.Add(Me.dtpVencimiento)
        Me.gbxDatosFactura.Controls.Add(Me.lblVencimiento)
        Me.gbxDatosFactura.Controls.Add(Me.spcPieObs)
        Me.gbxDatosFactura.Controls.Add(Me.cbxPtoVta)
        Me.gbxDatosFactura.Controls.Add(Me.cbxTipo)
        Me.gbxDatosFactura.Controls.Add(Me.Label5)
        Me.gbxDatosFactura.Controls.Add(Me.txtNroFact)
        Me.gbxDatosFactura.Controls.Add(Me.lblTitNro)
        Me.gbxDatosFactura.Controls.Add(Me.spcFecha)
        Me.gbxDatosFactura.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxDatosFactura.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxDatosFactura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxDatosFactura.Location = New System.Drawing.Point(0, 0)
        Me.gbxDatosFactura.Name = "gbxDatosFactura"
        Me.gbxDatosFactura.Size = New System.Drawing.Size(380, 214)
        Me.gbxDatosFactura.TabIndex = 0
        Me.gbxDatosFactura.TabStop = False
        Me.gbxDatosFactura.Text = "Datos Factura"
        '
        'pbxAutorizarModifVencimientoPresu
        '
        Me.pbxAutorizarModifVencimientoPresu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxAutorizarModifVencimientoPresu.Image = CType(resources.GetObject("pbxAutorizarModifVencimientoPresu.Image"), System.Drawing.Image)
        Me.pbxAutorizarModifVencimientoPresu.Location = New System.Drawing.Point(350, 15)
        Me.pbxAutorizarModifVencimientoPresu.Name = "pbxAutorizarModifVencimientoPresu"
        Me.pbxAutorizarModifVencimientoPresu.Size = New System.Drawing.Size(20, 20)
        Me.pbxAutorizarModifVencimientoPresu.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxAutorizarModifVencimientoPresu.TabIndex = 197
        Me.pbxAutorizarModifVencimientoPresu.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbxAutorizarModifVencimientoPresu, "Autorizar modificar vencimento presupuesto")
        '
        'gbxVendedor
        '
        Me.gbxVendedor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxVendedor.Controls.Add(Me.Label4)
        Me.gbxVendedor.Controls.Add(Me.cbxVendedor)
        Me.gbxVendedor.Controls.Add(Me.pbxAutorizarVendedor)
        Me.gbxVendedor.Location = New System.Drawing.Point(1, 171)
        Me.gbxVendedor.Name = "gbxVendedor"
        Me.gbxVendedor.Size = New System.Drawing.Size(375, 35)
        Me.gbxVendedor.TabIndex = 179
        Me.gbxVendedor.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(9, 14)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Vendedor:"
        '
        'cbxVendedor
        '
        Me.cbxVendedor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxVendedor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxVendedor.DropDownWidth = 240
        Me.cbxVendedor.Enabled = False
        Me.cbxVendedor.FormattingEnabled = True
        Me.cbxVendedor.Location = New System.Drawing.Point(81, 9)
        Me.cbxVendedor.Name = "cbxVendedor"
        Me.cbxVendedor.Size = New System.Drawing.Size(261, 22)
        Me.cbxVendedor.TabIndex = 9
        '
        'pbxAutorizarVendedor
        '
        Me.pbxAutorizarVendedor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxAutorizarVendedor.Image = CType(resources.GetObject("pbxAutorizarVendedor.Image"), System.Drawing.Image)
        Me.pbxAutorizarVendedor.Location = New System.Drawing.Point(350, 10)
        Me.pbxAutorizarVendedor.Name = "pbxAutorizarVendedor"
        Me.pbxAutorizarVendedor.Size = New System.Drawing.Size(20, 20)
        Me.pbxAutorizarVendedor.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxAutorizarVendedor.TabIndex = 191
        Me.pbxAutorizarVendedor.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbxAutorizarVendedor, "Autorizar cambio de vendedor")
        '
        'pbxAutorizarNroFactura
        '
        Me.pbxAutorizarNroFactura.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxAutorizarNroFactura.Image = CType(resources.GetObject("pbxAutorizarNroFactura.Image"), System.Drawing.Image)
        Me.pbxAutorizarNroFactura.Location = New System.Drawing.Point(350, 38)
        Me.pbxAutorizarNroFactura.Name = "pbxAutorizarNroFactura"
        Me.pbxAutorizarNroFactura.Size = New System.Drawing.Size(20, 20)
        Me.pbxAutorizarNroFactura.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxAutorizarNroFactura.TabIndex = 196
        Me.pbxAutorizarNroFactura.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbxAutorizarNroFactura, "Autorizar cambio de vendedor")
        '
        'dtpVencimiento
        '
        Me.dtpVencimiento.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpVencimiento.Location = New System.Drawing.Point(231, 15)
        Me.dtpVencimiento.Name = "dtpVencimiento"
        Me.dtpVencimiento.Size = New System.Drawing.Size(105, 22)
        Me.dtpVencimiento.TabIndex = 3
        '
        'lblVencimiento
        '
        Me.lblVencimiento.AutoSize = True
        Me.lblVencimiento.ForeColor = System.Drawing.Color.White
        Me.lblVencimiento.Location = New System.Drawing.Point(184, 17)
        Me.lblVencimiento.Name = "lblVencimiento"
        Me.lblVencimiento.Size = New System.Drawing.Size(37, 14)
        Me.lblVencimiento.TabIndex = 195
        Me.lblVencimiento.Text = "Vto.:"
        '
        'spcPieObs
        '
        Me.spcPieObs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spcPieObs.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcPieObs.Location = New System.Drawing.Point(4, 62)
        Me.spcPieObs.Name = "spcPieObs"
        Me.spcPieObs.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcPieObs.Panel1
        '
        Me.spcPieObs.Panel1.Controls.Add(Me.spcPieIzq)
        '
        'spcPieObs.Panel2
        '
        Me.spcPieObs.Panel2.Controls.Add(Me.lblObs)
        Me.spcPieObs.Panel2.Controls.Add(Me.lblObservPie)
        Me.spcPieObs.Panel2.Controls.Add(Me.chkConsumidorFinal)
        Me.spcPieObs.Panel2.Controls.Add(Me.lblConsumidorFinal)
        Me.spcPieObs.Panel2.Controls.Add(Me.txtObservacion)
        Me.spcPieObs.Panel2.Controls.Add(Me.chkObservaciones)
        Me.spcPieObs.Size = New System.Drawing.Size(371, 117)
        Me.spcPieObs.SplitterDistance = 26
        Me.spcPieObs.TabIndex = 43
        '
        'spcPieIzq
        '
        Me.spcPieIzq.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPieIzq.Location = New System.Drawing.Point(0, 0)
        Me.spcPieIzq.Name = "spcPieIzq"
        '
        'spcPieIzq.Panel1
        '
        Me.spcPieIzq.Panel1.Controls.Add(Me.cbxSucursalCliente)
        '
        'spcPieIzq.Panel2
        '
        Me.spcPieIzq.Panel2.Controls.Add(Me.spcPieDcha)
        Me.spcPieIzq.Size = New System.Drawing.Size(371, 26)
        Me.spcPieIzq.SplitterDistance = 143
        Me.spcPieIzq.TabIndex = 8
        '
        'cbxSucursalCliente
        '
        Me.cbxSucursalCliente.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxSucursalCliente.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSucursalCliente.DropDownWidth = 240
        Me.cbxSucursalCliente.FormattingEnabled = True
        Me.cbxSucursalCliente.Location = New System.Drawing.Point(6, 2)
        Me.cbxSucursalCliente.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.cbxSucursalCliente.Name = "cbxSucursalCliente"
        Me.cbxSucursalCliente.Size = New System.Drawing.Size(137, 22)
        Me.cbxSucursalCliente.TabIndex = 197
        '
        'spcPieDcha
        '
        Me.spcPieDcha.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPieDcha.Location = New System.Drawing.Point(0, 0)
        Me.spcPieDcha.Name = "spcPieDcha"
        '
        'spcPieDcha.Panel1
        '
        Me.spcPieDcha.Panel1.Controls.Add(Me.cbxCondicionVenta)
        '
        'spcPieDcha.Panel2
        '
        Me.spcPieDcha.Panel2.Controls.Add(Me.cbxPie)
        Me.spcPieDcha.Size = New System.Drawing.Size(224, 26)
        Me.spcPieDcha.SplitterDistance = 108
        Me.spcPieDcha.TabIndex = 0
        '
        'cbxCondicionVenta
        '
        Me.cbxCondicionVenta.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxCondicionVenta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCondicionVenta.DropDownWidth = 240
        Me.cbxCondicionVenta.FormattingEnabled = True
        Me.cbxCondicionVenta.Location = New System.Drawing.Point(6, 2)
        Me.cbxCondicionVenta.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.cbxCondicionVenta.Name = "cbxCondicionVenta"
        Me.cbxCondicionVenta.Size = New System.Drawing.Size(102, 22)
        Me.cbxCondicionVenta.TabIndex = 197
        '
        'cbxPie
        '
        Me.cbxPie.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxPie.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPie.DropDownWidth = 240
        Me.cbxPie.FormattingEnabled = True
        Me.cbxPie.Location = New System.Drawing.Point(6, 2)
        Me.cbxPie.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.cbxPie.Name = "cbxPie"
        Me.cbxPie.Size = New System.Drawing.Size(101, 22)
        Me.cbxPie.TabIndex = 197
        '
        'lblObs
        '
        Me.lblObs.AutoSize = True
        Me.lblObs.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblObs.ForeColor = System.Drawing.Color.White
        Me.lblObs.Location = New System.Drawing.Point(8, 3)
        Me.lblObs.Name = "lblObs"
        Me.lblObs.Size = New System.Drawing.Size(78, 13)
        Me.lblObs.TabIndex = 9
        Me.lblObs.Text = "Observación"
        '
        'lblObservPie
        '
        Me.lblObservPie.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblObservPie.AutoEllipsis = True
        Me.lblObservPie.Font = New System.Drawing.Font("Verdana", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblObservPie.ForeColor = System.Drawing.Color.White
        Me.lblObservPie.Location = New System.Drawing.Point(6, 66)
        Me.lblObservPie.Name = "lblObservPie"
        Me.lblObservPie.Size = New System.Drawing.Size(355, 13)
        Me.lblObservPie.TabIndex = 9
        Me.lblObservPie.Text = "Las observaciones saldrán impresas en el comprobante."
        '
        'chkConsumidorFinal
        '
        Me.chkConsumidorFinal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkConsumidorFinal.AutoSize = True
        Me.chkConsumidorFinal.Checked = True
        Me.chkConsumidorFinal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkConsumidorFinal.Location = New System.Drawing.Point(397, 1)
        Me.chkConsumidorFinal.Name = "chkConsumidorFinal"
        Me.chkConsumidorFinal.Size = New System.Drawing.Size(15, 14)
        Me.chkConsumidorFinal.TabIndex = 192
        Me.chkConsumidorFinal.UseVisualStyleBackColor = True
        '
        'lblConsumidorFinal
        '
        Me.lblConsumidorFinal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblConsumidorFinal.AutoSize = True
        Me.lblConsumidorFinal.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConsumidorFinal.Location = New System.Drawing.Point(413, 1)
        Me.lblConsumidorFinal.Name = "lblConsumidorFinal"
        Me.lblConsumidorFinal.Size = New System.Drawing.Size(106, 13)
        Me.lblConsumidorFinal.TabIndex = 10
        Me.lblConsumidorFinal.Text = "Consumidor Final"
        '
        'txtObservacion
        '
        Me.txtObservacion.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtObservacion.ContextMenuStrip = Me.cmsObservaciones
        Me.txtObservacion.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObservacion.Location = New System.Drawing.Point(6, 20)
        Me.txtObservacion.Multiline = True
        Me.txtObservacion.Name = "txtObservacion"
        Me.txtObservacion.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtObservacion.Size = New System.Drawing.Size(362, 42)
        Me.txtObservacion.TabIndex = 11
        '
        'chkObservaciones
        '
        Me.chkObservaciones.AutoSize = True
        Me.chkObservaciones.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkObservaciones.Location = New System.Drawing.Point(92, 2)
        Me.chkObservaciones.Name = "chkObservaciones"
        Me.chkObservaciones.Size = New System.Drawing.Size(76, 17)
        Me.chkObservaciones.TabIndex = 9
        Me.chkObservaciones.Text = "Imprimir"
        Me.ToolTip1.SetToolTip(Me.chkObservaciones, "Imprimir las observaciones en la factura")
        Me.chkObservaciones.UseVisualStyleBackColor = True
        '
        'cbxPtoVta
        '
        Me.cbxPtoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPtoVta.Font = New System.Drawing.Font("Verdana", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxPtoVta.FormattingEnabled = True
        Me.cbxPtoVta.Location = New System.Drawing.Point(160, 38)
        Me.cbxPtoVta.Name = "cbxPtoVta"
        Me.cbxPtoVta.Size = New System.Drawing.Size(66, 20)
        Me.cbxPtoVta.TabIndex = 5
        '
        'cbxTipo
        '
        Me.cbxTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxTipo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxTipo.FormattingEnabled = True
        Me.cbxTipo.Location = New System.Drawing.Point(99, 37)
        Me.cbxTipo.Name = "cbxTipo"
        Me.cbxTipo.Size = New System.Drawing.Size(55, 21)
        Me.cbxTipo.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(229, 41)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "-"
        '
        'txtNroFact
        '
        Me.txtNroFact.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNroFact.Location = New System.Drawing.Point(245, 38)
        Me.txtNroFact.MaxLength = 8
        Me.txtNroFact.Name = "txtNroFact"
        Me.txtNroFact.Size = New System.Drawing.Size(90, 21)
        Me.txtNroFact.TabIndex = 6
        Me.txtNroFact.Text = "00000000"
        '
        'lblTitNro
        '
        Me.lblTitNro.AutoEllipsis = True
        Me.lblTitNro.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitNro.ForeColor = System.Drawing.Color.White
        Me.lblTitNro.Location = New System.Drawing.Point(2, 41)
        Me.lblTitNro.Name = "lblTitNro"
        Me.lblTitNro.Size = New System.Drawing.Size(92, 13)
        Me.lblTitNro.TabIndex = 3
        Me.lblTitNro.Text = "Nro. Factura:"
        Me.lblTitNro.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'spcFecha
        '
        Me.spcFecha.IsSplitterFixed = True
        Me.spcFecha.Location = New System.Drawing.Point(6, 12)
        Me.spcFecha.Name = "spcFecha"
        '
        'spcFecha.Panel1
        '
        Me.spcFecha.Panel1.Controls.Add(Me.lblFecha)
        Me.spcFecha.Panel1.Controls.Add(Me.dtpFecha)
        '
        'spcFecha.Panel2
        '
        Me.spcFecha.Panel2.Controls.Add(Me.pbxAutorizarModFecha)
        Me.spcFecha.Panel2MinSize = 22
        Me.spcFecha.Size = New System.Drawing.Size(175, 26)
        Me.spcFecha.SplitterDistance = 146
        Me.spcFecha.SplitterWidth = 1
        Me.spcFecha.TabIndex = 0
        '
        'dtpFecha
        '
        Me.dtpFecha.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpFecha.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFecha.Location = New System.Drawing.Point(47, 3)
        Me.dtpFecha.Name = "dtpFecha"
        Me.dtpFecha.Size = New System.Drawing.Size(99, 21)
        Me.dtpFecha.TabIndex = 2
        '
        'pbxAutorizarModFecha
        '
        Me.pbxAutorizarModFecha.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxAutorizarModFecha.Location = New System.Drawing.Point(383, 3)
        Me.pbxAutorizarModFecha.Name = "pbxAutorizarModFecha"
        Me.pbxAutorizarModFecha.Size = New System.Drawing.Size(20, 20)
        Me.pbxAutorizarModFecha.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbxAutorizarModFecha.TabIndex = 192
        Me.pbxAutorizarModFecha.TabStop = False
        Me.ToolTip1.SetToolTip(Me.pbxAutorizarModFecha, "Autorizar modificar la fecha del presupuesto (sin restricciones)")
        '
        'spcDer
        '
        Me.spcDer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcDer.Location = New System.Drawing.Point(0, 0)
        Me.spcDer.Name = "spcDer"
        Me.spcDer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcDer.Panel1
        '
        Me.spcDer.Panel1.Controls.Add(Me.gbxDatosVehiculoEquipo)
        '
        'spcDer.Panel2
        '
        Me.spcDer.Panel2.Controls.Add(Me.gbxPagos)
        Me.spcDer.Size = New System.Drawing.Size(381, 214)
        Me.spcDer.SplitterDistance = 60
        Me.spcDer.TabIndex = 183
        '
        'gbxDatosVehiculoEquipo
        '
        Me.gbxDatosVehiculoEquipo.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxDatosVehiculoEquipo.Controls.Add(Me.btnMasOpciones)
        Me.gbxDatosVehiculoEquipo.Controls.Add(Me.txtEquipoVehiculo)
        Me.gbxDatosVehiculoEquipo.Controls.Add(Me.lblEquipoVehiculo)
        Me.gbxDatosVehiculoEquipo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxDatosVehiculoEquipo.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxDatosVehiculoEquipo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxDatosVehiculoEquipo.Location = New System.Drawing.Point(0, 0)
        Me.gbxDatosVehiculoEquipo.Name = "gbxDatosVehiculoEquipo"
        Me.gbxDatosVehiculoEquipo.Size = New System.Drawing.Size(381, 60)
        Me.gbxDatosVehiculoEquipo.TabIndex = 0
        Me.gbxDatosVehiculoEquipo.TabStop = False
        Me.gbxDatosVehiculoEquipo.Text = "Datos"
        '
        'btnMasOpciones
        '
        Me.btnMasOpciones.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMasOpciones.Dock = System.Windows.Forms.DockStyle.None
        Me.btnMasOpciones.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.btnMasOpciones.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsdMasOpciones})
        Me.btnMasOpciones.Location = New System.Drawing.Point(325, 18)
        Me.btnMasOpciones.Name = "btnMasOpciones"
        Me.btnMasOpciones.Size = New System.Drawing.Size(45, 27)
        Me.btnMasOpciones.TabIndex = 212
        '
        'tsdMasOpciones
        '
        Me.tsdMasOpciones.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnModificarEquipoVehiculo, Me.btnEstadoEquipo, Me.btnVueltaAuto, Me.btnImagenesEquipoVehiculo})
        Me.tsdMasOpciones.ForeColor = System.Drawing.Color.Black
        Me.tsdMasOpciones.Image = My.Resources.Resources.add
        Me.tsdMasOpciones.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsdMasOpciones.Name = "tsdMasOpciones"
        Me.tsdMasOpciones.Size = New System.Drawing.Size(33, 24)
        '
        'btnModificarEquipoVehiculo
        '
        Me.btnModificarEquipoVehiculo.Image = My.Resources.Resources.modif
        Me.btnModificarEquipoVehiculo.Name = "btnModificarEquipoVehiculo"
        Me.btnModificarEquipoVehiculo.Size = New System.Drawing.Size(153, 26)
        Me.btnModificarEquipoVehiculo.Tag = "ACTUALIZAR VEHICULO"
        Me.btnModificarEquipoVehiculo.Text = "Modificar"
        Me.btnModificarEquipoVehiculo.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        '
        'btnEstadoEquipo
        '
        Me.btnEstadoEquipo.Image = CType(resources.GetObject("btnEstadoEquipo.Image"), System.Drawing.Image)
        Me.btnEstadoEquipo.Name = "btnEstadoEquipo"
        Me.btnEstadoEquipo.Size = New System.Drawing.Size(153, 26)
        Me.btnEstadoEquipo.Text = "Estado Equipo"
        '
        'btnVueltaAuto
        '
        Me.btnVueltaAuto.Image = CType(resources.GetObject("btnVueltaAuto.Image"), System.Drawing.Image)
        Me.btnVueltaAuto.Name = "btnVueltaAuto"
        Me.btnVueltaAuto.Size = New System.Drawing.Size(153, 26)
        Me.btnVueltaAuto.Text = "Vuelta al Auto"
        '
        'btnImagenesEquipoVehiculo
        '
        Me.btnImagenesEquipoVehiculo.Image = My.Resources.Resources.eye
        Me.btnImagenesEquipoVehiculo.Name = "btnImagenesEquipoVehiculo"
        Me.btnImagenesEquipoVehiculo.Size = New System.Drawing.Size(153, 26)
        Me.btnImagenesEquipoVehiculo.Text = "Imágenes"
        '
        'txtEquipoVehiculo
        '
        Me.txtEquipoVehiculo.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtEquipoVehiculo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEquipoVehiculo.Location = New System.Drawing.Point(6, 21)
        Me.txtEquipoVehiculo.Name = "txtEquipoVehiculo"
        Me.txtEquipoVehiculo.Size = New System.Drawing.Size(148, 22)
        Me.txtEquipoVehiculo.TabIndex = 12
        '
        'lblEquipoVehiculo
        '
        Me.lblEquipoVehiculo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEquipoVehiculo.AutoEllipsis = True
        Me.lblEquipoVehiculo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEquipoVehiculo.Location = New System.Drawing.Point(160, 14)
        Me.lblEquipoVehiculo.Name = "lblEquipoVehiculo"
        Me.lblEquipoVehiculo.Size = New System.Drawing.Size(156, 36)
        Me.lblEquipoVehiculo.TabIndex = 9
        Me.lblEquipoVehiculo.Text = "Info."
        '
        'gbxPagos
        '
        Me.gbxPagos.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.gbxPagos.Controls.Add(Me.SplitContainer1)
        Me.gbxPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxPagos.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxPagos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gbxPagos.Location = New System.Drawing.Point(0, 0)
        Me.gbxPagos.Name = "gbxPagos"
        Me.gbxPagos.Size = New System.Drawing.Size(381, 150)
        Me.gbxPagos.TabIndex = 178
        Me.gbxPagos.TabStop = False
        Me.gbxPagos.Text = "Forma de Pago"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 18)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.spcListaPagos)
        Me.SplitContainer1.Size = New System.Drawing.Size(375, 129)
        Me.SplitContainer1.SplitterDistance = 25
        Me.SplitContainer1.TabIndex = 44
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.picEstadoCuenta)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.lblDeudaAVencer)
        Me.Panel1.Controls.Add(Me.lblDeudaVencida)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(375, 25)
        Me.Panel1.TabIndex = 178
        '
        'picEstadoCuenta
        '
        Me.picEstadoCuenta.Location = New System.Drawing.Point(3, 2)
        Me.picEstadoCuenta.Name = "picEstadoCuenta"
        Me.picEstadoCuenta.Size = New System.Drawing.Size(19, 18)
        Me.picEstadoCuenta.TabIndex = 4
        Me.picEstadoCuenta.TabStop = False
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label8.Location = New System.Drawing.Point(187, 1)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(10, 22)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "|"
        '
        'lblDeudaAVencer
        '
        Me.lblDeudaAVencer.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeudaAVencer.ForeColor = System.Drawing.Color.Red
        Me.lblDeudaAVencer.Location = New System.Drawing.Point(207, 3)
        Me.lblDeudaAVencer.Name = "lblDeudaAVencer"
        Me.lblDeudaAVencer.Size = New System.Drawing.Size(150, 18)
        Me.lblDeudaAVencer.TabIndex = 2
        Me.lblDeudaAVencer.Text = "10.116.948,00"
        Me.lblDeudaAVencer.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ToolTip1.SetToolTip(Me.lblDeudaAVencer, "Deuda a Vencer")
        '
        'lblDeudaVencida
        '
        Me.lblDeudaVencida.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDeudaVencida.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDeudaVencida.Location = New System.Drawing.Point(45, 3)
        Me.lblDeudaVencida.Name = "lblDeudaVencida"
        Me.lblDeudaVencida.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDeudaVencida.Size = New System.Drawing.Size(134, 18)
        Me.lblDeudaVencida.TabIndex = 1
        Me.lblDeudaVencida.Text = "0,00"
        Me.lblDeudaVencida.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'spcListaPagos
        '
        Me.spcListaPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcListaPagos.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.spcListaPagos.IsSplitterFixed = True
        Me.spcListaPagos.Location = New System.Drawing.Point(0, 0)
        Me.spcListaPagos.Name = "spcListaPagos"
        Me.spcListaPagos.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'spcListaPagos.Panel1
        '
        Me.spcListaPagos.Panel1.Controls.Add(Me.btnAutorizarLP)
        Me.spcListaPagos.Panel1.Controls.Add(Me.lblListaPrecios)
        Me.spcListaPagos.Panel1.Controls.Add(Me.cbxListaPrecios)
        '
        'spcListaPagos.Panel2
        '
        Me.spcListaPagos.Panel2.Controls.Add(Me.spcPagos)
        Me.spcListaPagos.Size = New System.Drawing.Size(375, 100)
        Me.spcListaPagos.SplitterDistance = 36
        Me.spcListaPagos.TabIndex = 43
        '
        'btnAutorizarLP
        '
        Me.btnAutorizarLP.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAutorizarLP.Image = CType(resources.GetObject("btnAutorizarLP.Image"), System.Drawing.Image)
        Me.btnAutorizarLP.Location = New System.Drawing.Point(344, 3)
        Me.btnAutorizarLP.Name = "btnAutorizarLP"
        Me.btnAutorizarLP.Size = New System.Drawing.Size(28, 28)
        Me.btnAutorizarLP.TabIndex = 10
        Me.btnAutorizarLP.UseVisualStyleBackColor = True
        '
        'lblListaPrecios
        '
        Me.lblListaPrecios.AutoSize = True
        Me.lblListaPrecios.Location = New System.Drawing.Point(2, 10)
        Me.lblListaPrecios.Name = "lblListaPrecios"
        Me.lblListaPrecios.Size = New System.Drawing.Size(118, 14)
        Me.lblListaPrecios.TabIndex = 8
        Me.lblListaPrecios.Text = "Listas de Precios:"
        '
        'cbxListaPrecios
        '
        Me.cbxListaPrecios.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxListaPrecios.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxListaPrecios.FormattingEnabled = True
        Me.cbxListaPrecios.Location = New System.Drawing.Point(126, 6)
        Me.cbxListaPrecios.Name = "cbxListaPrecios"
        Me.cbxListaPrecios.Size = New System.Drawing.Size(212, 22)
        Me.cbxListaPrecios.TabIndex = 9
        '
        'spcPagos
        '
        Me.spcPagos.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPagos.Location = New System.Drawing.Point(0, 0)
        Me.spcPagos.Name = "spcPagos"
        '
        'spcPagos.Panel1
        '
        Me.spcPagos.Panel1.Controls.Add(Me.btnAgregarPago2)
        Me.spcPagos.Panel1.Controls.Add(Me.dgvPago)
        Me.spcPagos.Panel1.Controls.Add(Me.lblTotalPago)
        '
        'spcPagos.Panel2
        '
        Me.spcPagos.Panel2.Controls.Add(Me.lblFormasPagoPres)
        Me.spcPagos.Panel2.Controls.Add(Me.cbxFormasPagoPres)
        Me.spcPagos.Size = New System.Drawing.Size(375, 60)
        Me.spcPagos.SplitterDistance = 184
        Me.spcPagos.SplitterWidth = 8
        Me.spcPagos.TabIndex = 7
        '
        'btnAgregarPago2
        '
        Me.btnAgregarPago2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregarPago2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAgregarPago2.ForeColor = System.Drawing.Color.Black
        Me.btnAgregarPago2.Image = My.Resources.Resources.add
        Me.btnAgregarPago2.Location = New System.Drawing.Point(157, 3)
        Me.btnAgregarPago2.Name = "btnAgregarPago2"
        Me.btnAgregarPago2.Size = New System.Drawing.Size(24, 24)
        Me.btnAgregarPago2.TabIndex = 202
        Me.btnAgregarPago2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnAgregarPago2, "Buscar Cliente")
        Me.btnAgregarPago2.UseVisualStyleBackColor = True
        '
        'dgvPago
        '
        Me.dgvPago.AllowUserToAddRows = False
        Me.dgvPago.AllowUserToDeleteRows = False
        Me.dgvPago.AllowUserToOrderColumns = True
        Me.dgvPago.AllowUserToResizeRows = False
        Me.dgvPago.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPago.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvPago.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.dgvPago.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvPago.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.formapagoDataGridView, Me.importeDataGridView, Me.ImportePesos, Me.loteDataGridView, Me.cuponDataGridView, Me.Conciliado})
        Me.dgvPago.ContextMenuStrip = Me.cmsPagos
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvPago.DefaultCellStyle = DataGridViewCellStyle10
        Me.dgvPago.Location = New System.Drawing.Point(3, 3)
        Me.dgvPago.Name = "dgvPago"
        Me.dgvPago.ReadOnly = True
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.Color.White
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer), CType(CType(84, Byte), Integer))
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvPago.RowHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.dgvPago.RowHeadersVisible = False
        Me.dgvPago.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvPago.Size = New System.Drawing.Size(176, 38)
        Me.dgvPago.TabIndex = 5
        '
        'formapagoDataGridView
        '
        Me.formapagoDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.formapagoDataGridView.DataPropertyName = "vFormaPago"
        Me.formapagoDataGridView.HeaderText = "Forma de Pago"
        Me.formapagoDataGridView.Name = "formapagoDataGridView"
        Me.formapagoDataGridView.ReadOnly = True
        Me.formapagoDataGridView.Width = 127
        '
        'importeDataGridView
        '
        Me.importeDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.importeDataGridView.DataPropertyName = "Importe"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle12.Format = "N2"
        DataGridViewCellStyle12.NullValue = Nothing
        Me.importeDataGridView.DefaultCellStyle = DataGridViewCellStyle12
        Me.importeDataGridView.HeaderText = "Subtotal"
        Me.importeDataGridView.Name = "importeDataGridView"
        Me.importeDataGridView.ReadOnly = True
        Me.importeDataGridView.Width = 85
        '
        'ImportePesos
        '
        Me.ImportePesos.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.ImportePesos.DataPropertyName = "v_total"
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle13.Format = "C2"
        DataGridViewCellStyle13.NullValue = Nothing
        Me.ImportePesos.DefaultCellStyle = DataGridViewCellStyle13
        Me.ImportePesos.HeaderText = "Total $"
        Me.ImportePesos.Name = "ImportePesos"
        Me.ImportePesos.ReadOnly = True
        Me.ImportePesos.Width = 74
        '
        'loteDataGridView
        '
        Me.loteDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.loteDataGridView.DataPropertyName = "lote"
        Me.loteDataGridView.HeaderText = "Lote"
        Me.loteDataGridView.Name = "loteDataGridView"
        Me.loteDataGridView.ReadOnly = True
        Me.loteDataGridView.Visible = False
        '
        'cuponDataGridView
        '
        Me.cuponDataGridView.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.cuponDataGridView.DataPropertyName = "cupon"
        Me.cuponDataGridView.HeaderText = "Cupon"
        Me.cuponDataGridView.Name = "cuponDataGridView"
        Me.cuponDataGridView.ReadOnly = True
        Me.cuponDataGridView.Visible = False
        '
        'Conciliado
        '
        Me.Conciliado.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Conciliado.DataPropertyName = "conciliado"
        Me.Conciliado.HeaderText = "Conciliado"
        Me.Conciliado.Name = "Conciliado"
        Me.Conciliado.ReadOnly = True
        Me.Conciliado.Visible = False
        '
        'cmsPagos
        '
        Me.cmsPagos.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.cmsPagos.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnAgregarPago, Me.btnModificarPago, Me.btnEliminarPago, Me.btnVuelto, Me.btnAnularCupon, Me.ToolStripSeparator1, Me.btnCheques})
        Me.cmsPagos.Name = "cmsLinea"
        Me.cmsPagos.Size = New System.Drawing.Size(173, 142)
        '
        'btnAgregarPago
        '
        Me.btnAgregarPago.Name = "btnAgregarPago"
        Me.btnAgregarPago.Size = New System.Drawing.Size(172, 22)
        Me.btnAgregarPago.Text = "Agregar"
        '
        'btnModificarPago
        '
        Me.btnModificarPago.Name = "btnModificarPago"
        Me.btnModificarPago.Size = New System.Drawing.Size(172, 22)
        Me.btnModificarPago.Text = "Modificar"
        '
        'btnEliminarPago
        '
        Me.btnEliminarPago.Name = "btnEliminarPago"
        Me.btnEliminarPago.Size = New System.Drawing.Size(172, 22)
        Me.btnEliminarPago.Text = "Eliminar"
        '
        'btnVuelto
        '
        Me.btnVuelto.Name = "btnVuelto"
        Me.btnVuelto.Size = New System.Drawing.Size(172, 22)
        Me.btnVuelto.Text = "Vuelto"
        '
        'btnAnularCupon
        '
        Me.btnAnularCupon.Name = "btnAnularCupon"
        Me.btnAnularCupon.Size = New System.Drawing.Size(172, 22)
        Me.btnAnularCupon.Text = "Anular Cupón"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(169, 6)
        '
        'btnCheques
        '
        Me.btnCheques.Name = "btnCheques"
        Me.btnCheques.Size = New System.Drawing.Size(172, 22)
        Me.btnCheques.Text = "Cheques Múltiples"
        '
        'lblTotalPago
        '
        Me.lblTotalPago.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTotalPago.AutoEllipsis = True
        Me.erpInfo.SetError(Me.lblTotalPago, "Agregue o modifique las formas de pago que necesite. Se agrega automáticamente Cr" &
        "édito a Favor por la diferencia")
        Me.lblTotalPago.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalPago.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.erpInfo.SetIconAlignment(Me.lblTotalPago, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.lblTotalPago.Location = New System.Drawing.Point(24, 43)
        Me.lblTotalPago.Name = "lblTotalPago"
        Me.lblTotalPago.Size = New System.Drawing.Size(157, 20)
        Me.lblTotalPago.TabIndex = 6
        Me.lblTotalPago.Text = "Total Pesos: $0"
        Me.lblTotalPago.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblFormasPagoPres
        '
        Me.lblFormasPagoPres.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFormasPagoPres.AutoEllipsis = True
        Me.lblFormasPagoPres.Font = New System.Drawing.Font("Verdana", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormasPagoPres.Location = New System.Drawing.Point(3, 7)
        Me.lblFormasPagoPres.Name = "lblFormasPagoPres"
        Me.lblFormasPagoPres.Size = New System.Drawing.Size(149, 18)
        Me.lblFormasPagoPres.TabIndex = 0
        Me.lblFormasPagoPres.Text = "Formas de Pago:"
        Me.lblFormasPagoPres.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cbxFormasPagoPres
        '
        Me.cbxFormasPagoPres.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxFormasPagoPres.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxFormasPagoPres.FormattingEnabled = True
        Me.cbxFormasPagoPres.Location = New System.Drawing.Point(24, 32)
        Me.cbxFormasPagoPres.Name = "cbxFormasPagoPres"
        Me.cbxFormasPagoPres.Size = New System.Drawing.Size(114, 22)
        Me.cbxFormasPagoPres.TabIndex = 1
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.TableLayoutPanel1)
        Me.Panel4.Location = New System.Drawing.Point(3, 548)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(768, 34)
        Me.Panel4.TabIndex = 170
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblDiferencia, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblFinanciacion, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblPromocion, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTotalFactura, 3, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, -5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(766, 32)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'lblDiferencia
        '
        Me.lblDiferencia.AutoEllipsis = True
        Me.lblDiferencia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblDiferencia.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDiferencia.ForeColor = System.Drawing.Color.IndianRed
        Me.lblDiferencia.Location = New System.Drawing.Point(3, 0)
        Me.lblDiferencia.Name = "lblDiferencia"
        Me.lblDiferencia.Size = New System.Drawing.Size(185, 32)
        Me.lblDiferencia.TabIndex = 170
        Me.lblDiferencia.Text = "Diferencia: $0"
        Me.lblDiferencia.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFinanciacion
        '
        Me.lblFinanciacion.AutoEllipsis = True
        Me.lblFinanciacion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblFinanciacion.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFinanciacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblFinanciacion.Location = New System.Drawing.Point(385, 0)
        Me.lblFinanciacion.Name = "lblFinanciacion"
        Me.lblFinanciacion.Size = New System.Drawing.Size(185, 32)
        Me.lblFinanciacion.TabIndex = 176
        Me.lblFinanciacion.Text = "Financiación: $0"
        Me.lblFinanciacion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPromocion
        '
        Me.lblPromocion.AutoEllipsis = True
        Me.lblPromocion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPromocion.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPromocion.ForeColor = System.Drawing.Color.SeaGreen
        Me.lblPromocion.Location = New System.Drawing.Point(194, 0)
        Me.lblPromocion.Name = "lblPromocion"
        Me.lblPromocion.Size = New System.Drawing.Size(185, 32)
        Me.lblPromocion.TabIndex = 175
        Me.lblPromocion.Text = "Promoción: $0"
        Me.lblPromocion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTotalFactura
        '
        Me.lblTotalFactura.AutoEllipsis = True
        Me.lblTotalFactura.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTotalFactura.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalFactura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTotalFactura.Location = New System.Drawing.Point(576, 0)
        Me.lblTotalFactura.Name = "lblTotalFactura"
        Me.lblTotalFactura.Size = New System.Drawing.Size(187, 32)
        Me.lblTotalFactura.TabIndex = 168
        Me.lblTotalFactura.Text = "Total: $0"
        Me.lblTotalFactura.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'erpError
        '
        Me.erpError.ContainerControl = Me
        '
        'btnModificarCliente
        '
        Me.btnModificarCliente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnModificarCliente.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnModificarCliente.ForeColor = System.Drawing.Color.Black
        Me.btnModificarCliente.Image = CType(resources.GetObject("btnModificarCliente.Image"), System.Drawing.Image)
        Me.btnModificarCliente.Location = New System.Drawing.Point(548, 3)
        Me.btnModificarCliente.Name = "btnModificarCliente"
        Me.btnModificarCliente.Size = New System.Drawing.Size(34, 32)
        Me.btnModificarCliente.TabIndex = 197
        Me.btnModificarCliente.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ToolTip1.SetToolTip(Me.btnModificarCliente, "Modificar Cliente")
        Me.btnModificarCliente.UseVisualStyleBackColor = True
        '
        'btnBuscarCliente
        '
        Me.btnBuscarCliente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBuscarCliente.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBuscarCliente.ForeColor = System.Drawing.Color.Black
        Me.btnBuscarCliente.Image = My.Resources.Resources.buscar
        Me.btnBuscarCliente.Location = New System.Drawing.Point(586, 8)
        Me.btnBuscarCliente.Name = "btnBuscarCliente"
        Me.btnBuscarCliente.Size = New System.Drawing.Size(24, 24)
        Me.btnBuscarCliente.TabIndex = 201
        Me.btnBuscarCliente.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnBuscarCliente, "Buscar Cliente")
        Me.btnBuscarCliente.UseVisualStyleBackColor = True
        '
        'chkOrdenEntrega
        '
        Me.chkOrdenEntrega.AutoSize = True
        Me.chkOrdenEntrega.BackColor = System.Drawing.Color.Silver
        Me.chkOrdenEntrega.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkOrdenEntrega.ForeColor = System.Drawing.Color.Transparent
        Me.chkOrdenEntrega.Location = New System.Drawing.Point(129, 3)
        Me.chkOrdenEntrega.Name = "chkOrdenEntrega"
        Me.chkOrdenEntrega.Size = New System.Drawing.Size(77, 30)
        Me.chkOrdenEntrega.TabIndex = 196
        Me.chkOrdenEntrega.Text = "Retiro" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Posterior"
        Me.chkOrdenEntrega.UseVisualStyleBackColor = False
        Me.chkOrdenEntrega.Visible = False
        '
        'ToolTipValidar
        '
        Me.ToolTipValidar.AutomaticDelay = 1
        Me.ToolTipValidar.AutoPopDelay = 50000
        Me.ToolTipValidar.ForeColor = System.Drawing.Color.Red
        Me.ToolTipValidar.InitialDelay = 1
        Me.ToolTipValidar.IsBalloon = True
        Me.ToolTipValidar.OwnerDraw = True
        Me.ToolTipValidar.ReshowDelay = 1
        Me.ToolTipValidar.ToolTipTitle = "Confirmar"
        '
        'tmrAbrir
        '
        Me.tmrAbrir.Interval = 500
        '
        'erpInfo
        '
        Me.erpInfo.ContainerControl = Me
        '
        'gbxTipoComprobante
        '
        Me.gbxTipoComprobante.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.gbxTipoComprobante.Controls.Add(Me.spcPresupOtros)
        Me.gbxTipoComprobante.Controls.Add(Me.lblTipoComprobante)
        Me.gbxTipoComprobante.Location = New System.Drawing.Point(241, -5)
        Me.gbxTipoComprobante.Name = "gbxTipoComprobante"
        Me.gbxTipoComprobante.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.gbxTipoComprobante.Size = New System.Drawing.Size(298, 41)
        Me.gbxTipoComprobante.TabIndex = 200
        Me.gbxTipoComprobante.TabStop = False
        '
        'spcPresupOtros
        '
        Me.spcPresupOtros.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPresupOtros.Location = New System.Drawing.Point(3, 13)
        Me.spcPresupOtros.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.spcPresupOtros.Name = "spcPresupOtros"
        '
        'spcPresupOtros.Panel1
        '
        Me.spcPresupOtros.Panel1.Controls.Add(Me.btnPresupuesto)
        '
        'spcPresupOtros.Panel2
        '
        Me.spcPresupOtros.Panel2.Controls.Add(Me.spcPrefacFac)
        Me.spcPresupOtros.Size = New System.Drawing.Size(292, 28)
        Me.spcPresupOtros.SplitterDistance = 95
        Me.spcPresupOtros.TabIndex = 43
        '
        'btnPresupuesto
        '
        Me.btnPresupuesto.BackColor = System.Drawing.Color.SeaGreen
        Me.btnPresupuesto.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnPresupuesto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPresupuesto.Location = New System.Drawing.Point(0, 0)
        Me.btnPresupuesto.Name = "btnPresupuesto"
        Me.btnPresupuesto.Size = New System.Drawing.Size(95, 28)
        Me.btnPresupuesto.TabIndex = 0
        Me.btnPresupuesto.Text = "Presupuesto"
        Me.btnPresupuesto.UseVisualStyleBackColor = False
        '
        'spcPrefacFac
        '
        Me.spcPrefacFac.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spcPrefacFac.Location = New System.Drawing.Point(0, 0)
        Me.spcPrefacFac.Name = "spcPrefacFac"
        '
        'spcPrefacFac.Panel1
        '
        Me.spcPrefacFac.Panel1.Controls.Add(Me.btnPrefactura)
        '
        'spcPrefacFac.Panel2
        '
        Me.spcPrefacFac.Panel2.Controls.Add(Me.btnFactura)
        Me.spcPrefacFac.Size = New System.Drawing.Size(193, 28)
        Me.spcPrefacFac.SplitterDistance = 94
        Me.spcPrefacFac.TabIndex = 0
        '
        'btnPrefactura
        '
        Me.btnPrefactura.BackColor = System.Drawing.SystemColors.Control
        Me.btnPrefactura.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnPrefactura.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrefactura.Location = New System.Drawing.Point(0, 0)
        Me.btnPrefactura.Name = "btnPrefactura"
        Me.btnPrefactura.Size = New System.Drawing.Size(94, 28)
        Me.btnPrefactura.TabIndex = 1
        Me.btnPrefactura.Text = "Prefactura"
        Me.btnPrefactura.UseVisualStyleBackColor = False
        '
        'btnFactura
        '
        Me.btnFactura.BackColor = System.Drawing.SystemColors.Control
        Me.btnFactura.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnFactura.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFactura.Location = New System.Drawing.Point(0, 0)
        Me.btnFactura.Name = "btnFactura"
        Me.btnFactura.Size = New System.Drawing.Size(95, 28)
        Me.btnFactura.TabIndex = 1
        Me.btnFactura.Text = "Factura"
        Me.btnFactura.UseVisualStyleBackColor = False
        '
        'lblTipoComprobante
        '
        Me.lblTipoComprobante.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.lblTipoComprobante.AutoSize = True
        Me.lblTipoComprobante.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipoComprobante.Location = New System.Drawing.Point(115, 7)
        Me.lblTipoComprobante.Name = "lblTipoComprobante"
        Me.lblTipoComprobante.Size = New System.Drawing.Size(71, 25)
        Me.lblTipoComprobante.TabIndex = 3
        Me.lblTipoComprobante.Text = "Label8"
        '
        'ttpGlobo
        '
        Me.ttpGlobo.AutomaticDelay = 1
        Me.ttpGlobo.AutoPopDelay = 50000
        Me.ttpGlobo.InitialDelay = 1
        Me.ttpGlobo.IsBalloon = True
        Me.ttpGlobo.OwnerDraw = True
        Me.ttpGlobo.ReshowDelay = 1
        '
        'erpInfoCliente
        '
        Me.erpInfoCliente.ContainerControl = Me
        Me.erpInfoCliente.Icon = CType(resources.GetObject("erpInfoCliente.Icon"), System.Drawing.Icon)
        '
        'erpFormasPago
        '
        Me.erpFormasPago.ContainerControl = Me
        '
        'erpWarning
        '
        Me.erpWarning.ContainerControl = Me
        Me.erpWarning.Icon = CType(resources.GetObject("erpWarning.Icon"), System.Drawing.Icon)
        '
        'lblDatosCliente
        '
        Me.lblDatosCliente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDatosCliente.AutoEllipsis = True
        Me.lblDatosCliente.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatosCliente.Location = New System.Drawing.Point(616, 4)
        Me.lblDatosCliente.Name = "lblDatosCliente"
        Me.lblDatosCliente.Size = New System.Drawing.Size(155, 32)
        Me.lblDatosCliente.TabIndex = 202
        Me.lblDatosCliente.Text = "ApeyNom + Cuil"
        Me.lblDatosCliente.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tmrMje
        '
        Me.tmrMje.Interval = 1500
        '
        'FrmFacturaExistencia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnableAllowFocusChange
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer), CType(CType(48, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(774, 648)
        Me.Controls.Add(Me.lblDatosCliente)
        Me.Controls.Add(Me.btnBuscarCliente)
        Me.Controls.Add(Me.gbxTipoComprobante)
        Me.Controls.Add(Me.btnModificarCliente)
        Me.Controls.Add(Me.chkOrdenEntrega)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.PrincipalPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(780, 580)
        Me.Name = "FrmFacturaExistencia"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.cmsLinea.ResumeLayout(False)
        Me.cmsObservaciones.ResumeLayout(False)
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.PrincipalPanel.ResumeLayout(False)
        Me.spcGeneral.Panel1.ResumeLayout(False)
        Me.spcGeneral.Panel2.ResumeLayout(False)
        CType(Me.spcGeneral, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcGeneral.ResumeLayout(False)
        Me.spcLineas.Panel1.ResumeLayout(False)
        Me.spcLineas.Panel2.ResumeLayout(False)
        CType(Me.spcLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcLineas.ResumeLayout(False)
        Me.gbxTiendaPuntos.ResumeLayout(False)
        Me.flpTiendaDePuntos.ResumeLayout(False)
        Me.flpTiendaDePuntos.PerformLayout()
        Me.spcAgrLineaGrilla.Panel1.ResumeLayout(False)
        Me.spcAgrLineaGrilla.Panel2.ResumeLayout(False)
        CType(Me.spcAgrLineaGrilla, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcAgrLineaGrilla.ResumeLayout(False)
        Me.gbxProdPed.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.gbxDeposito.ResumeLayout(False)
        Me.gbxTrabajo.ResumeLayout(False)
        Me.gbxTrabajo.PerformLayout()
        Me.gbxProductoBuscar.ResumeLayout(False)
        Me.gbxProductoBuscar.PerformLayout()
        Me.gbxAgregar.ResumeLayout(False)
        Me.gbxAgregar.PerformLayout()
        Me.tsAgregar.ResumeLayout(False)
        Me.tsAgregar.PerformLayout()
        Me.gbxPromocion.ResumeLayout(False)
        Me.gbxLote.ResumeLayout(False)
        Me.spcProxLote.Panel1.ResumeLayout(False)
        Me.spcProxLote.Panel2.ResumeLayout(False)
        Me.spcProxLote.Panel2.PerformLayout()
        CType(Me.spcProxLote, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcProxLote.ResumeLayout(False)
        CType(Me.pbxAutorizarTomarUltLote, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcLineasOrd.Panel1.ResumeLayout(False)
        Me.spcLineasOrd.Panel2.ResumeLayout(False)
        CType(Me.spcLineasOrd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcLineasOrd.ResumeLayout(False)
        Me.pnlLineasOrd.ResumeLayout(False)
        Me.gbxLineas.ResumeLayout(False)
        Me.gbxLineas.PerformLayout()
        CType(Me.dgvLineas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxImpuestos.ResumeLayout(False)
        CType(Me.dgvFacturaImpuesto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcArriba.Panel1.ResumeLayout(False)
        Me.spcArriba.Panel2.ResumeLayout(False)
        CType(Me.spcArriba, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcArriba.ResumeLayout(False)
        Me.gbxDatosFactura.ResumeLayout(False)
        Me.gbxDatosFactura.PerformLayout()
        CType(Me.pbxAutorizarModifVencimientoPresu, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxVendedor.ResumeLayout(False)
        Me.gbxVendedor.PerformLayout()
        CType(Me.pbxAutorizarVendedor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxAutorizarNroFactura, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPieObs.Panel1.ResumeLayout(False)
        Me.spcPieObs.Panel2.ResumeLayout(False)
        Me.spcPieObs.Panel2.PerformLayout()
        CType(Me.spcPieObs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPieObs.ResumeLayout(False)
        Me.spcPieIzq.Panel1.ResumeLayout(False)
        Me.spcPieIzq.Panel2.ResumeLayout(False)
        CType(Me.spcPieIzq, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPieIzq.ResumeLayout(False)
        Me.spcPieDcha.Panel1.ResumeLayout(False)
        Me.spcPieDcha.Panel2.ResumeLayout(False)
        CType(Me.spcPieDcha, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPieDcha.ResumeLayout(False)
        Me.spcFecha.Panel1.ResumeLayout(False)
        Me.spcFecha.Panel1.PerformLayout()
        Me.spcFecha.Panel2.ResumeLayout(False)
        CType(Me.spcFecha, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcFecha.ResumeLayout(False)
        CType(Me.pbxAutorizarModFecha, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDer.Panel1.ResumeLayout(False)
        Me.spcDer.Panel2.ResumeLayout(False)
        CType(Me.spcDer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcDer.ResumeLayout(False)
        Me.gbxDatosVehiculoEquipo.ResumeLayout(False)
        Me.gbxDatosVehiculoEquipo.PerformLayout()
        Me.btnMasOpciones.ResumeLayout(False)
        Me.btnMasOpciones.PerformLayout()
        Me.gbxPagos.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.picEstadoCuenta, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcListaPagos.Panel1.ResumeLayout(False)
        Me.spcListaPagos.Panel1.PerformLayout()
        Me.spcListaPagos.Panel2.ResumeLayout(False)
        CType(Me.spcListaPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcListaPagos.ResumeLayout(False)
        Me.spcPagos.Panel1.ResumeLayout(False)
        Me.spcPagos.Panel2.ResumeLayout(False)
        CType(Me.spcPagos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPagos.ResumeLayout(False)
        CType(Me.dgvPago, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsPagos.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.erpError, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxTipoComprobante.ResumeLayout(False)
        Me.gbxTipoComprobante.PerformLayout()
        Me.spcPresupOtros.Panel1.ResumeLayout(False)
        Me.spcPresupOtros.Panel2.ResumeLayout(False)
        CType(Me.spcPresupOtros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPresupOtros.ResumeLayout(False)
        Me.spcPrefacFac.Panel1.ResumeLayout(False)
        Me.spcPrefacFac.Panel2.ResumeLayout(False)
        CType(Me.spcPrefacFac, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spcPrefacFac.ResumeLayout(False)
        CType(Me.erpInfoCliente, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpFormasPago, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpWarning, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
