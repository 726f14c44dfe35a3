Imports modEntidad
Imports modEntities
Imports modFunciones
Imports modRecursos
Imports modWeb

Partial Public Class FrmFacturaClienteCantidad
    Inherits System.Windows.Forms.Form

#Region "Declaraciones"

    ''' <summary>
    ''' Holds the invoice being edited, plus the pro-forma, the current payment and the database
    ''' transaction. Every handler reads and changes Cls.Factura, so what the grids show and what
    ''' btnGuardar_Click saves is this one object.
    ''' </summary>
    Dim Cls As New ClsFacturaVta
    ''' <summary>
    ''' Wraps Cls.Factura.lst_Pago once Load binds it. Handlers change the list itself and then call
    ''' Refrescar so the grid picks up the change.
    ''' </summary>
    Private bgsPagos As New BindingSource
    ''' <summary>
    ''' Wraps Cls.Factura.lst_FacturaLinea. Its Current item is the selected line that LineaActual
    ''' returns to every line action.
    ''' </summary>
    Private bgsFacturaLinea As New BindingSource
    ''' <summary>
    ''' Wraps Cls.Factura.lst_FacturaImpuesto. btnQuitarImpuesto_Click removes its Current item from
    ''' the list.
    ''' </summary>
    Private bgsFacturaImpuesto As New BindingSource
    Private tieneFiscal As Boolean = False
    Private esPrefactura As Boolean = False
    Private FacturarOrden As Boolean = False
    Private NoHacerOE As Boolean = False

    Private min As Int32 = 26
    Private max As Int32 = 110
#End Region
    ''' <summary>
    ''' Designer constructor. It sets no session and fills no invoice fields, so Load runs on
    ''' whatever Cls.Factura and the shared ClsVariablesSesion.Instancia already hold. If entidad_id
    ''' is 0 there, Load asks for a customer first.
    ''' </summary>
    Public Sub New()
        ' Llamada obligatoria por el diseñador.
        InitializeComponent()
        ' Agregue cualquier inicialización después de InitializeComponent().
    End Sub

    ''' <summary>
    ''' Builds a sales invoice from a delivery order. Customer, user and branch come from the order.
    ''' Each order line becomes an invoice line priced at that customer's sale price.
    ''' </summary>
    Public Sub New(ByVal OrdenEntrega As orden_entrega, ByVal conciliado As Boolean, ByVal VariableSesion As ClsVariablesSesion)
        ' Llamada obligatoria por el diseñador.
        InitializeComponent()
        ' This sets the shared session instance, so it must run before anything here reads
        ' ClsVariablesSesion.Instancia.
        ClsVariablesSesion.Instancia = VariableSesion
        With Cls.Factura
            .tipo_factura = "VENTA"
            .Entidad = OrdenEntrega.Entidad
            .entidad_id = OrdenEntrega.entidad_id
            .Usuario = OrdenEntrega.Usuario
            .usuario_id = OrdenEntrega.usuario_id
            .conciliado = conciliado
            .Sucursal = OrdenEntrega.Sucursal
            .sucursal_id = OrdenEntrega.sucursal_id

            ' One invoice line is created per delivery line, in the order's own order. An order
            ' with no lines gives an invoice with no lines, and btnGuardar_Click refuses to save
            ' that.
            For Each Linea As orden_entrega_linea In OrdenEntrega.lstOrdenEntregaLinea
                Dim fl As New factura_linea
                fl.producto_id = Linea.producto_id
                ' The price is looked up again from the product's price data for this customer.
                ' Any price stored on the delivery line is not used.
                fl.precio = Linea.Producto.ObtenerPrecioVtaCliente(Linea.Producto.lstProductoCalculo, OrdenEntrega.Entidad.Cliente)
                fl.cantidad = Linea.cantidad
                fl.descripcion = Linea.descripcion
                fl.cod_bar = Linea.cod_bar
                ' Every line built here is in pesos, the same as lines added later from the
                ' screen.
                fl.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                ' IVA is only computed when the invoice is conciliado. Otherwise every line
                ' carries zero IVA.
                If conciliado Then
                    ' This is the same IVA call btnBuscarProducto_Click makes for products added
                    ' by hand, so order lines and manual lines get IVA the same way.
                    fl.iva = Linea.Producto.ObtenerIVA(Linea.Producto.lstProductoCalculo, True, 0, Date.MinValue, 0, 0)
                Else
                    fl.iva = 0
                End If
                ' Each invoice line receives only its own delivery line of the order.
                fl.lst_OrdenEntregaLinea.Add(Linea)
                .lst_FacturaLinea.Add(fl)
            Next
        End With
        ' Marks this form as started from a delivery order. The other constructors leave it False.
        FacturarOrden = True
    End Sub

    ''' <summary>
    ''' Builds a sales invoice from a pro-forma invoice. Lines, payments, taxes and pending
    ''' deliveries are copied over. The branch is taken from the session, not from the pro-forma.
    ''' </summary>
    Public Sub New(ByVal prefactura As prefactura, ByVal VariableSesion As ClsVariablesSesion, ByVal conciliado As Boolean, Optional ByVal FacturarSinOE As Boolean = False)
        ' Llamada obligatoria por el diseñador.
        InitializeComponent()
        ClsVariablesSesion.Instancia = VariableSesion
        ' Kept so that btnGuardar_Click can test Cls.Prefactura.id when it decides the flag passed
        ' to PersistirFacturaVentaCantidad. The tax loop below also reads the pro-forma through
        ' this field.
        Cls.Prefactura = prefactura
        With Cls.Factura
            .tipo_factura = "VENTA"
            .Entidad = prefactura.Entidad
            .entidad_id = prefactura.entidad_id
            .Usuario = prefactura.Usuario
            .usuario_id = prefactura.usuario_id
            .conciliado = conciliado
            .observacion = prefactura.observaciones
            .ticket_proforma = prefactura.ticket_proforma
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            For Each Linea As prefactura_linea In prefactura.lst_PrefacturaLinea
                Dim fl As New factura_linea
                fl.producto_id = Linea.producto_id
                fl.promocion_linea_id = Linea.promocion_linea_id
                ' The pro-forma's price and bonificación are carried over unchanged, not priced
                ' again as in the delivery-order constructor.
                fl.precio = Linea.precio
                fl.cantidad = Linea.cantidad
                fl.descripcion = Linea.descripcion
                fl.bonificacion = Linea.bonificacion
                fl.cod_bar = Linea.cod_bar
                fl.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                ' When conciliado, the pro-forma's own IVA is kept. Otherwise the line gets zero
                ' IVA.
                If conciliado Then
                    fl.iva = Linea.iva
                Else
                    fl.iva = 0
                End If
                ' Keeps the id of the delivery line the pro-forma line came from, next to any new
                ' delivery lines built below.
                fl.v_orden_entrega_linea_id = Linea.orden_entrega_linea_id
                ' The flag is reset for every pro-forma line, so each invoice line gets its own
                ' new orden_entrega. All of that line's pre-delivery lines share this one order.
                Dim crear_orden_entrega As Boolean = False
                ' Only assigned when the line has at least one pre-delivery line. With none, fl
                ' gets no delivery lines.
                Dim orden_entrega As orden_entrega
                For Each preOEL As preorden_entrega_linea In Linea.lst_PreOrdenEntregaLinea
                    ' The order header is copied only from the first pre-delivery line's preorden.
                    ' Later lines do not change it.
                    If Not crear_orden_entrega Then
                        orden_entrega = New orden_entrega
                        orden_entrega.cliente_sucursal_id = preOEL.Preorden_entrega.cliente_sucursal_id
                        orden_entrega.entidad_id = preOEL.Preorden_entrega.entidad_id
                        orden_entrega.fecha_entrega = preOEL.Preorden_entrega.fecha_entrega
                        orden_entrega.fechahora = preOEL.Preorden_entrega.fechahora
                        orden_entrega.horario = preOEL.Preorden_entrega.horario
                        orden_entrega.log_cambios = preOEL.Preorden_entrega.log_cambios
                        orden_entrega.observacion = preOEL.Preorden_entrega.observacion
                        orden_entrega.retira_orden = preOEL.Preorden_entrega.retira_orden
                        crear_orden_entrega = True
                    End If
                    Dim orden_entrega_linea As New orden_entrega_linea
                    orden_entrega_linea.cantidad = preOEL.cantidad
                    orden_entrega_linea.cod_bar = preOEL.cod_bar
                    orden_entrega_linea.deposito_id = preOEL.deposito_id
                    orden_entrega_linea.Deposito = preOEL.Deposito
                    orden_entrega_linea.descripcion = preOEL.descripcion
                    orden_entrega_linea.producto_id = preOEL.producto_id
                    orden_entrega_linea.Producto = preOEL.Producto
                    orden_entrega_linea.tipo_entrega = preOEL.tipo_entrega
                    ' Each new delivery line points back to the shared order object, so saving the
                    ' lines also reaches the header copied from the preorden.
                    orden_entrega_linea.Orden_entrega = orden_entrega
                    fl.lst_OrdenEntregaLinea.Add(orden_entrega_linea)
                Next
                .lst_FacturaLinea.Add(fl)
            Next
            For Each pagoPre As prefactura_pago In prefactura.lst_PrefacturaPago
                Dim pago As New pago
                ' Only importe, forma_pago_id and recargo are copied for every payment. Card,
                ' cheque and account details are copied below only when the pro-forma has them.
                pago.importe = pagoPre.importe
                pago.forma_pago_id = pagoPre.forma_pago_id
                pago.recargo = pagoPre.recargo

                ' The payment is added before its card, cheque or account details are filled in
                ' below.
                .lst_Pago.Add(pago)

                ' PrePagoTarjeta, PreCheque and PrepagoCtacte are read with no Nothing check, so
                ' all three must exist on every pro-forma payment. An id above zero decides which
                ' ones are copied.
                If pagoPre.PrePagoTarjeta.id > 0 Then
                    With pago.PagoTarjeta
                        .cuotas = pagoPre.PrePagoTarjeta.cuotas
                        .cupon = pagoPre.PrePagoTarjeta.cupon
                        .fecha = pagoPre.PrePagoTarjeta.fecha
                        .lote = pagoPre.PrePagoTarjeta.lote
                        .tarjeta_cobro_id = pagoPre.PrePagoTarjeta.tarjeta_cobro_id
                    End With
                End If
                If pagoPre.PreCheque.id > 0 Then
                    With pago.Cheque
                        .importe = pagoPre.PreCheque.importe
                        .banco = pagoPre.PreCheque.banco
                        .fecha_emision = pagoPre.PreCheque.fecha_emision
                        .nro_cheque = pagoPre.PreCheque.nro_cheque
                        .pertenece = pagoPre.PreCheque.pertenece
                        .vencimiento = pagoPre.PreCheque.vencimiento
                    End With
                End If
                If pagoPre.PrepagoCtacte.id > 0 Then
                    With pago.PagoCtaCte
                        .cuotas = pagoPre.PrepagoCtacte.cuotas
                        .vencimiento = pagoPre.PrepagoCtacte.vencimiento
                        ' Takes the id of the pro-forma payment, not of the new pago, which has no
                        ' id of its own yet.
                        .pago_id = pagoPre.id
                    End With
                End If
            Next
            ' Each pro-forma tax becomes a new factura_impuesto with the same impuesto_id and
            ' importe. btnGuardar_Click inserts these once the invoice has its id.
            For Each Pre As prefactura_impuesto In Cls.Prefactura.lst_PreFacturaImpuesto
                Dim Impuesto As New factura_impuesto
                Impuesto.impuesto_id = Pre.impuesto_id
                Impuesto.importe = Pre.importe
                .lst_FacturaImpuesto.Add(Impuesto)
            Next
        End With

        ' Stored for later use. It defaults to False when the caller omits it.
        NoHacerOE = FacturarSinOE
    End Sub

    ''' <summary>
    ''' Starts an empty invoice of the given type for a customer. Branch and user come from the
    ''' current session.
    ''' </summary>
    Public Sub New(ByVal ent As entidad, ByVal tipoFactura As String, ByVal conciliado As Boolean, ByVal VariableSesion As ClsVariablesSesion, Optional ByVal com As comunicacion = Nothing)
        ' Llamada obligatoria por el diseñador.
        InitializeComponent()
        ClsVariablesSesion.Instancia = VariableSesion
        With Cls.Factura
            .tipo_factura = tipoFactura
            .Entidad = ent
            ' The entity's id is read directly, so ent must not be Nothing.
            .entidad_id = ent.id
            .conciliado = conciliado
            ' Branch and user come from the session set just above, so this line must stay after
            ' the assignment to Instancia.
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .Usuario = ClsVariablesSesion.Instancia.Usuario
            ' The session user is cast to entidad. This throws if it holds any other type.
            .usuario_id = CType(ClsVariablesSesion.Instancia.Usuario, Global.modEntities.entidad).id
        End With
    End Sub

    ''' <summary>
    ''' Reopens an existing invoice as a credit note.
    ''' </summary>
    Public Sub New(ByVal fac As factura, ByVal VariableSesion As ClsVariablesSesion)
        ' Llamada obligatoria por el diseñador.
        InitializeComponent()
        ClsVariablesSesion.Instancia = VariableSesion
        ' Cls.Factura becomes the invoice passed in, so the grids later bind to that invoice's own
        ' lists and edit them in place.
        Cls.Factura = fac
        ' Runs while tipo_factura still holds the invoice's original type, before it is changed
        ' below.
        Cls.RemanenteDeFacturaLinea()

        With Cls.Factura
            ' Marks the invoice row as "U", unlike the other constructors, which build a new one.
            .EstadoFila = "U"c

            .tipo_factura = "NOTA DE CREDITO"
            .lst_Pago = .lst_Pago
        End With
    End Sub

#Region "Pantalla"
    Private Sub FrmFacturaClienteCantidad_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Styling reads the session instance, which each constructor with parameters sets before
        ' Load runs.
        modEstilos.ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        ' The title is built from the invoice type, lowered and then title-cased. For example,
        ' "NOTA DE CREDITO" becomes "Nota De Credito".
        lblTitulo.Text = Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(Cls.Factura.tipo_factura.ToLower)
        dtpFecha.Value = ClsMain.FechaHoy

        With cbxVendedor
            .DisplayMember = "ApeyNom"
            .ValueMember = "id"
            ' Only the branch's active users are offered. SelectedValue is set after DataSource,
            ' so the invoice's usuario_id can be matched against the loaded list.
            .DataSource = ClsEnumerados.Instancia.lst_UsuariosSucursalActivos
            .SelectedValue = Cls.Factura.usuario_id
        End With

        ' Turned off before the DataSource assignments below, so the grids show only the columns
        ' set up in the designer.
        dgvLineas.AutoGenerateColumns = False
        dgvPago.AutoGenerateColumns = False
        dgvFacturaImpuesto.AutoGenerateColumns = False
        colImpuestoImporte.Visible = True
        colImpuestoImporte.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ' The binding sources wrap the invoice's own lists, not copies. Adding to or removing from
        ' those lists and then calling Refrescar is enough to update the grids.
        bgsFacturaLinea.DataSource = Cls.Factura.lst_FacturaLinea
        dgvLineas.DataSource = bgsFacturaLinea
        bgsPagos.DataSource = Cls.Factura.lst_Pago
        dgvPago.DataSource = bgsPagos
        bgsFacturaImpuesto.DataSource = Cls.Factura.lst_FacturaImpuesto
        dgvFacturaImpuesto.DataSource = bgsFacturaImpuesto

        ' Sin cliente (la pantalla abierta desde el menú) se lo pide antes de empezar.
        If Cls.Factura.entidad_id = 0 Then
            ' The customer dialog returns its choice in Tag as a cliente.
            Dim frm As Form = modPermisos.ClsPermisos.loadForm(New DlgCliente, True)
            If frm.ShowDialog <> DialogResult.OK Then
                ' Close is posted with BeginInvoke, so it runs after Load has returned rather than
                ' inside it.
                BeginInvoke(New MethodInvoker(AddressOf Close))
                Exit Sub
            End If
            Dim cli As cliente = frm.Tag
            Cls.Factura.Cliente = cli
            ' The same cliente object is stored both as Cliente, which price lookups and anticipos
            ' use, and as Entidad, which the title, IVA type and CUIT check use.
            Cls.Factura.Entidad = cli
            Cls.Factura.entidad_id = cli.id
        End If
        Text = lblTitulo.Text & " - " & Cls.Factura.Entidad.ApeyNom

        If Cls.Factura.conciliado Then
            ' The first invoice letter returned is used. An empty list falls back to "B". Invoices
            ' that are not conciliado are always "X".
            Dim tipos As List(Of String) = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, Cls.Factura.Entidad.iva,
                                                                   Cls.Factura.tipo_factura = "VENTA", False, True, True, True)
            lblTipoFactura.Text = If(tipos.Count > 0, tipos.First, "B")
        Else
            lblTipoFactura.Text = "X"
        End If
        ' Stored before cbxPtoVta_SelectedIndexChanged is called below, because that handler uses
        ' .tipo to look up the next number.
        Cls.Factura.tipo = lblTipoFactura.Text

        With cbxPtoVta
            .ValueMember = "id"
            .DisplayMember = "vNro"
            ' Only points of sale with the same conciliado value as the invoice are offered.
            .DataSource = ClsEnumerados.Instancia.lstPtoVtaSucursal.FindAll(Function(pv) pv.conciliado = Cls.Factura.conciliado)
        End With
        ' Called explicitly so the point of sale, its labels and the proposed number are filled in
        ' even if binding raised no change event.
        cbxPtoVta_SelectedIndexChanged(cbxPtoVta, Nothing)
        ' The general tax button is shown only when Cls allows the taxes of this invoice to be
        ' changed.
        btnFacturaImpuesto.Visible = Cls.SePuedeModificarImpuesto(Cls.Factura)
        CalcularTotales()
    End Sub

    Private Sub FrmFacturaClienteCantidad_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F2 and F3 reach the same handlers as the context menu. Those handlers do their own
        ' checks for a selected line and for anticipo lines.
        Select Case e.KeyCode
            Case Keys.F2
                btnSelCantidad_Click(sender, e)
                e.Handled = True
            Case Keys.F3
                btnModificarPrecio_Click(sender, e)
                e.Handled = True
        End Select
    End Sub

    Private Sub cbxPtoVta_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxPtoVta.SelectedIndexChanged
        ' TryCast gives Nothing while the combo is empty or between bindings, and the handler then
        ' changes nothing.
        Dim pv As pto_vta = TryCast(cbxPtoVta.SelectedItem, pto_vta)
        If pv Is Nothing Then Exit Sub
        With Cls.Factura
            .Pto_vta = pv
            .pto_vta_id = pv.id
            lblPtoVta.Text = pv.vNro
            ' La impresora o el servicio fiscal numeran al guardar; si no, se propone el próximo número.
            lblNroFiscal.Visible = pv.vEsFiscal
            Label8.Visible = pv.vEsFiscal
            txtNroFact.Enabled = Not pv.vEsFiscal
            ' The next number for this branch, letter, conciliado value and point of sale is
            ' padded to width 8 with "0". It stays visible even on fiscal points of sale, where
            ' the box is disabled.
            txtNroFact.Text = FuncUtiles.CerosAIzq(.ReturnLastNro(.sucursal_id, .tipo, .conciliado, pv.id), 8, "0", True)
        End With
    End Sub

    ''' <summary>
    ''' Setting e.Cancel makes ValidateChildren in btnGuardar_Click return False, so saving stops
    ''' until a seller is chosen.
    ''' </summary>
    Private Sub cbxVendedor_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles cbxVendedor.Validating
        If cbxVendedor.SelectedItem Is Nothing Then
            erpError.SetError(cbxVendedor, "Indique el vendedor")
            e.Cancel = True
        Else
            erpError.SetError(cbxVendedor, Nothing)
        End If
    End Sub

    Private Sub dtpFecha_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles dtpFecha.Validating
        ' Only the date parts are compared, so any time on today's date passes and tomorrow fails.
        If dtpFecha.Value.Date > ClsMain.FechaHoy.Date Then
            erpError.SetError(dtpFecha, "La fecha del comprobante no puede ser superior a hoy")
            e.Cancel = True
        Else
            erpError.SetError(dtpFecha, Nothing)
        End If
    End Sub

    Private Sub lblTipoFactura_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles lblTipoFactura.Validating
        ' Las facturas A necesitan el CUIT válido del cliente.
        If lblTipoFactura.Text = "A" AndAlso Not FuncUtiles.CuitValido(Cls.Factura.Entidad.cuil) Then
            erpError.SetError(lblTipoFactura, "El cliente tiene un CUIT no valido")
            e.Cancel = True
        Else
            erpError.SetError(lblTipoFactura, Nothing)
        End If
    End Sub

    Private Sub txtNroFact_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNroFact.KeyPress
        ' Lets through digits and control keys such as Backspace and drops every other typed
        ' character.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then e.Handled = True
    End Sub

    Private Sub txtNroFact_Leave(sender As Object, e As EventArgs) Handles txtNroFact.Leave
        ' Pads whatever was typed to 8 characters with "0" when the box loses focus.
        txtNroFact.Text = FuncUtiles.CerosAIzq(txtNroFact.Text, 8, "0", True)
    End Sub

    Private Sub chkExpediente_CheckedChanged(sender As Object, e As EventArgs) Handles chkExpediente.CheckedChanged
        txtExpediente.Visible = chkExpediente.Checked
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        ' With no lines the form closes without asking. Otherwise it closes only on Yes.
        If Cls.Factura.lst_FacturaLinea.Count = 0 OrElse MessageBox.Show("¿Esta seguro que desea salir?", "Atencion, ¿Salir?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Close()
        End If
    End Sub

    Private Sub CalcularTotales()
        ' The total comes from the invoice's own v_TotalFactura. Payments are summed by importe.
        Dim totalFactura As Decimal = Cls.Factura.v_TotalFactura
        Dim totalPago As Decimal = Cls.Factura.lst_Pago.Sum(Function(p) p.importe)
        lblTotalFactura.Text = String.Format("Total: {0:c}", totalFactura)
        ' Bonificaciones are shown negative and general taxes added. For example, bonificaciones
        ' of 100 and taxes of 30 show -70.
        lblPromocion.Text = String.Format("Promoción y Recargos: {0:c}", -Cls.Factura.lst_FacturaLinea.Sum(Function(l) l.bonificacion) + Cls.Factura.lst_FacturaImpuesto.Sum(Function(i) i.importe))
        lblTotalPago.Text = String.Format("Total Pesos: {0:c}", totalPago)
        lblDiferencia.Text = String.Format("Diferencia: {0:c}", totalFactura - totalPago)
    End Sub

    ''' <summary>
    ''' The amount still owed, rounded to 2 decimals. It is the suggested amount for a new payment
    ''' and must be exactly 0 before saving. For example, a total of 100.004 against payments of 100
    ''' gives 0.00, which is accepted.
    ''' </summary>
    Private Function CalcularDiferencia() As Decimal
        Return Math.Round(Cls.Factura.v_TotalFactura - Cls.Factura.lst_Pago.Sum(Function(p) p.importe), 2)
    End Function

    ''' <summary>
    ''' Binding is reset after every change, so the totals follow each added, removed or edited
    ''' line.
    ''' </summary>
    Private Sub dgvLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvLineas.DataBindingComplete
        CalcularTotales()
    End Sub

    Private Sub dgvPago_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPago.DataBindingComplete
        CalcularTotales()
    End Sub

    ''' <summary>
    ''' Each handler that changes lines, payments or taxes ends here. The three binding sources are
    ''' reset without schema reload, which redraws the grids, and then the labels are recomputed.
    ''' </summary>
    Private Sub Refrescar()
        bgsFacturaLinea.ResetBindings(False)
        bgsPagos.ResetBindings(False)
        bgsFacturaImpuesto.ResetBindings(False)
        CalcularTotales()
    End Sub
#End Region

#Region "Lineas"
    ''' <summary>
    ''' Nothing when the line grid is empty or nothing is selected. Each line action checks for that
    ''' first.
    ''' </summary>
    Private ReadOnly Property LineaActual As factura_linea
        Get
            Return TryCast(bgsFacturaLinea.Current, factura_linea)
        End Get
    End Property

    Private Sub cmsLinea_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles cmsLinea.Opening
        Dim fl As factura_linea = LineaActual
        Dim hayLinea As Boolean = fl IsNot Nothing
        btnPromocion.Enabled = hayLinea
        btnAgregarDesc.Enabled = hayLinea
        btnSelCantidad.Enabled = hayLinea
        ' Anticipo lines are those with a v_LibroDiario id above 0. Their price cannot be edited
        ' directly; their amount is changed only through btnModificarImporte. The two buttons are
        ' never enabled together.
        btnModificarPrecio.Enabled = hayLinea AndAlso fl.v_LibroDiario.id = 0
        ' Un anticipo sólo se aplica en una venta, y su importe se cambia con Modificar Importe.
        btnAgregarAnticipo.Enabled = Cls.Factura.tipo_factura = "VENTA"
        btnModificarImporte.Enabled = hayLinea AndAlso fl.v_LibroDiario.id > 0
    End Sub

    Private Sub txtCodigoProducto_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCodigoProducto.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            ' Enter in either search box runs the same search as the button and is swallowed, so
            ' it does not reach the form.
            btnBuscarProducto_Click(sender, e)
        End If
    End Sub

    Private Sub txtDescripcion_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDescripcion.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            btnBuscarProducto_Click(sender, e)
        End If
    End Sub

    Private Sub btnBuscarProducto_Click(sender As Object, e As EventArgs) Handles btnBuscarProducto.Click
        ' The code box wins when it has text. Otherwise the description is searched.
        Dim buscar As String = If(txtCodigoProducto.Text.Trim <> "", txtCodigoProducto.Text.Trim, txtDescripcion.Text.Trim)
        Dim listaPrecioId As Integer = Cls.Factura.Cliente.IdListaPrecioEnSucursal()
        ' A customer with no price list in this branch gets the configured default list.
        If listaPrecioId = 0 Then listaPrecioId = cfg_Configuracion.Param_LISTA_PRECIO_DEFECTO.id
        Dim frm As Form = New modStock.DlgProductoExistencias(Nothing, True, buscar, True, Nothing, False, True, False,
                                                              cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK, True, 1D, Nothing, False, False,
                                                              Nothing, listaPrecioId, False, False, "", False)
        If frm.ShowDialog <> DialogResult.OK Then Exit Sub
        ' The dialog returns a list in Tag. Each chosen product and deposit becomes its own new
        ' line, so picking the same product twice gives two lines.
        For Each pe As npProductoExistencia In CType(frm.Tag, List(Of npProductoExistencia))
            ' A quantity of zero or less from the dialog becomes 1.
            Dim fl As New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos,
                                              .Producto = pe.Producto, .producto_id = pe.Producto.id, .deposito_id = pe.deposito_id,
                                              .descripcion = pe.Producto.descripcion, .cod_bar = pe.Producto.cod_bar,
                                              .cantidad = If(pe.cantidad > 0, pe.cantidad, 1)}
            fl.precio = pe.Producto.ObtenerPrecioVtaCliente(pe.Producto.lstProductoCalculo, Cls.Factura.Cliente)
            ' When the invoice is not conciliado, no IVA is assigned to the line here.
            If Cls.Factura.conciliado Then fl.iva = pe.Producto.ObtenerIVA(pe.Producto.lstProductoCalculo, True, 0, Date.MinValue, 0, 0)
            Cls.Factura.lst_FacturaLinea.Add(fl)
        Next
        txtCodigoProducto.Text = ""
        txtDescripcion.Text = ""
        Refrescar()
    End Sub

    Private Sub btnBuscarServicio_Click(sender As Object, e As EventArgs) Handles btnBuscarServicio.Click
        ' Contains is case-sensitive, and an empty description matches every concept.
        Dim lstServ As List(Of servicio) = Cls.getServiciosNCND(True).FindAll(Function(s) s.descripcion.Contains(txtDescripcion.Text.Trim))
        If lstServ.Count = 0 Then
            MessageBox.Show("No se encontraron conceptos.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim frm As New FrmIngresar("Indique el concepto:", "Concepto", lstServ, "id", "descripcion")
        If frm.ShowDialog <> DialogResult.OK Then Exit Sub
        Dim serv As servicio = frm.Tag
        Dim frmImporte As New FrmIngresar("Importe de: " & serv.descripcion, "Importe", serv.importe, "D"c, 0, True, False)
        If frmImporte.ShowDialog <> DialogResult.OK Then Exit Sub
        ' A concept line always has quantity 1 and the typed amount as its price. IVA comes from
        ' the concept only when conciliado.
        Cls.Factura.lst_FacturaLinea.Add(New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos, .cantidad = 1,
                                                                .Servicio = serv, .servicio_id = serv.id, .descripcion = serv.descripcion,
                                                                .precio = CDec(frmImporte.Tag), .iva = If(Cls.Factura.conciliado, serv.iva, 0)})
        txtDescripcion.Text = ""
        Refrescar()
    End Sub

    Private Sub btnAgregarDesc_Click(sender As Object, e As EventArgs) Handles btnAgregarDesc.Click
        Dim fl As factura_linea = LineaActual
        ' Stops both when no line is selected and when the user lacks the permission checked here.
        If fl Is Nothing OrElse Not modPermisos.ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR DESCRIPCION DE LINEA", True) Then Exit Sub
        Dim frm As New FrmIngresar("Ingrese la nueva descripción:", "Descripción", fl.descripcion, "S"c, 0, True, False)
        If frm.ShowDialog = DialogResult.OK Then
            fl.descripcion = frm.Tag
            Refrescar()
        End If
    End Sub

    Private Sub btnSelCantidad_Click(sender As Object, e As EventArgs) Handles btnSelCantidad.Click
        Dim fl As factura_linea = LineaActual
        ' Anticipo lines cannot change quantity. Their amount is changed with btnModificarImporte
        ' instead.
        If fl Is Nothing OrElse fl.v_LibroDiario.id > 0 Then Exit Sub
        Dim frm As New FrmIngresar("Indique la cantidad para la línea.", "Cantidad", fl.cantidad, "D"c, 0, True, True)
        If frm.ShowDialog = DialogResult.OK Then
            ' Una cantidad cero quita la línea.
            If CDec(frm.Tag) = 0 Then
                Cls.Factura.lst_FacturaLinea.Remove(fl)
            Else
                ' The bonificación is scaled to the new quantity. For example, 30 on 3 units
                ' changed to 5 units becomes 30 / 3 × 5 = 50. The check skips the division when
                ' the old quantity is 0.
                If fl.cantidad <> 0 Then fl.bonificacion = fl.bonificacion / fl.cantidad * CDec(frm.Tag)
                fl.cantidad = CDec(frm.Tag)
            End If
            Refrescar()
        End If
    End Sub

    Private Sub btnModificarPrecio_Click(sender As Object, e As EventArgs) Handles btnModificarPrecio.Click
        Dim fl As factura_linea = LineaActual
        If fl Is Nothing OrElse fl.v_LibroDiario.id > 0 Then Exit Sub
        ' The dialog starts from the price rounded to 2 decimals, and the value entered replaces
        ' the unrounded price.
        Dim frm As New FrmIngresar("Modificar precio de: " & fl.descripcion, "Precio Unitario", Math.Round(fl.precio, 2), "D"c, 0, True, False)
        If frm.ShowDialog = DialogResult.OK Then
            fl.precio = CDec(frm.Tag)
            Refrescar()
        End If
    End Sub

    Private Sub btnAgregarAnticipo_Click(sender As Object, e As EventArgs) Handles btnAgregarAnticipo.Click
        ' Passes the anticipo lines already on this invoice to the dialog along with the customer.
        Dim usados As List(Of factura_linea) = Cls.Factura.lst_FacturaLinea.FindAll(Function(x) x.v_LibroDiario.id > 0)
        Dim frm As New DlgAnticiposCliente(Cls.Factura.Cliente, If(Cls.Factura.conciliado, CType(Nothing, Boolean?), False), usados)
        If frm.ShowDialog <> DialogResult.OK Then Exit Sub
        For Each linea As factura_linea In CType(frm.Tag, List(Of factura_linea))
            ' El anticipo de igual conciliación se descuenta como línea negativa; si no, entra como pago por nota de crédito.
            If linea.Factura.conciliado = Cls.Factura.conciliado Then
                linea.EstadoFila = "N"
                ' The price is negated so the anticipo subtracts from the total. For example, 500
                ' becomes -500. The line is reused as a new row of this invoice.
                linea.precio *= -1
                Cls.Factura.lst_FacturaLinea.Add(linea)
            Else
                Cls.Factura.lst_Pago.Add(Cls.NotaCreditoDeAnticipo(linea))
            End If
        Next
        Refrescar()
    End Sub

    Private Sub btnModificarImporte_Click(sender As Object, e As EventArgs) Handles btnModificarImporte.Click
        Dim fl As factura_linea = LineaActual
        If fl Is Nothing OrElse fl.v_LibroDiario.id = 0 Then Exit Sub
        ' Del anticipo se puede usar hasta su importe total.
        Dim disponible As Decimal = Math.Abs(Math.Round(fl.v_LibroDiario.v_ImporteAcreedor, 2))
        Dim frm As New FrmIngresar("Utilizar anticipos del cliente por un total de $" & disponible, "Importe", Math.Abs(fl.precio), "D"c, disponible, True, False)
        If frm.ShowDialog = DialogResult.OK Then
            ' Whatever sign is typed, the stored price is negative, so the line keeps lowering the
            ' total.
            fl.precio = -Math.Abs(CDec(frm.Tag))
            Refrescar()
        End If
    End Sub

    ''' <summary>
    ''' Returns the chosen promotion line, or Nothing when the dialog is cancelled. Callers stop on
    ''' Nothing.
    ''' </summary>
    Private Function ElegirPromocion(fl As factura_linea) As promocion_linea
        ' For one line, the dialog gets that line's price and product. For a general promotion it
        ' gets the invoice total and no product.
        Dim frm As Form = modPermisos.ClsPermisos.loadForm(New modStock.DlgPromocion("FACTURA CLIENTE", 0, If(fl Is Nothing, Cls.Factura.v_TotalFactura, fl.precio), Nothing, True, True,
                                                                                     If(fl Is Nothing, Nothing, fl.Producto), Nothing, Cls.Factura.Entidad, Nothing, True, Nothing, Nothing, False), False)
        frm.MdiParent = Nothing
        If frm.ShowDialog = DialogResult.OK Then Return frm.Tag
        Return Nothing
    End Function

    ''' <summary>Bonificación (positiva) o recargo (negativa) de la promoción sobre un importe.</summary>
    Private Shared Function ImportePromocion(pl As promocion_linea, importe As Decimal, cantidad As Decimal) As Decimal
        ' "PORCENTAJE" applies the rate to the amount. For example, 10 on 250 gives 25.00. Any
        ' other type is a fixed amount per unit. For example, 5 for 3 units gives 15.
        Return If(pl.tipo.ToUpper = "PORCENTAJE", Math.Round(pl.descuento * importe / 100, 2), pl.descuento * cantidad)
    End Function

    Private Sub btnPromoTodaLinea_Click(sender As Object, e As EventArgs) Handles btnPromoTodaLinea.Click
        Dim fl As factura_linea = LineaActual
        If fl Is Nothing Then Exit Sub
        Dim pl As promocion_linea = ElegirPromocion(fl)
        If pl Is Nothing Then Exit Sub
        fl.Promocion_linea = pl
        fl.promocion_linea_id = pl.id
        ' The promotion covers the whole line, so it is based on price × quantity. With a fixed
        ' type, each unit gets it.
        fl.bonificacion = ImportePromocion(pl, fl.precio * fl.cantidad, fl.cantidad)
        Refrescar()
    End Sub

    Private Sub btnPromoIndividual_Click(sender As Object, e As EventArgs) Handles btnPromoIndividual.Click
        Dim fl As factura_linea = LineaActual
        If fl Is Nothing Then Exit Sub
        Dim pl As promocion_linea = ElegirPromocion(fl)
        If pl Is Nothing Then Exit Sub
        ' La promoción va a una sola unidad: el resto de la línea queda aparte, sin ella.
        If fl.cantidad > 1 Then
            ' The copy gets id 0 and "N" so it is saved as a new row, and no bonificación, so the
            ' discount stays on the single unit.
            Dim resto As factura_linea = fl.Clone
            resto.EstadoFila = "N"
            resto.id = 0
            resto.cantidad = fl.cantidad - 1
            resto.bonificacion = 0
            Cls.Factura.lst_FacturaLinea.Insert(Cls.Factura.lst_FacturaLinea.IndexOf(fl) + 1, resto)
            fl.cantidad = 1
        End If
        fl.Promocion_linea = pl
        fl.promocion_linea_id = pl.id
        ' The base is one unit's price with quantity 1, because the line now has exactly one unit.
        fl.bonificacion = ImportePromocion(pl, fl.precio, 1)
        Refrescar()
    End Sub

    Private Sub btnTodoFacturaProporcion_Click(sender As Object, e As EventArgs) Handles btnTodoFacturaProporcion.Click
        ' Only one general promotion is allowed. Lines marked "D" are not counted.
        If Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.vEsLineaPromocion) Then
            MessageBox.Show("La factura ya posee una promoción general.", "Atención")
            Exit Sub
        End If
        Dim pl As promocion_linea = ElegirPromocion(Nothing)
        If pl Is Nothing Then Exit Sub
        ' Una línea de promoción por el total, repartida entre las líneas en proporción a su importe.
        Cls.Factura.lst_FacturaLinea.Add(New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos, .cantidad = 1,
                                                                .Promocion_linea = pl, .promocion_linea_id = pl.id, .descripcion = pl.descripcion,
                                                                .iva = Cls.IvaPromocionGeneral(),
                                                                .bonificacion = ImportePromocion(pl, Cls.Factura.v_TotalFactura, 1)})
        ' Runs over the whole list, including the promotion line just added.
        Cls.DistribuirPromocionEnLineas(Cls.Factura.lst_FacturaLinea)
        Refrescar()
    End Sub
#End Region

#Region "Impuestos y pagos"
    Private Sub btnFacturaImpuesto_Click(sender As Object, e As EventArgs) Handles btnFacturaImpuesto.Click
        Dim frm As New FrmIngresar("Indique el recargo o bonificación general:", "Impuesto", ClsEnumerados.Instancia.lst_impuesto, "id", "descripcion")
        If frm.ShowDialog <> DialogResult.OK Then Exit Sub
        Dim imp As impuesto = frm.Tag
        ' The amount starts at 0. The value entered is stored as typed, and CalcularTotales adds
        ' it in the promotion label.
        Dim frmImporte As New FrmIngresar("Importe de: " & imp.descripcion, "Importe", 0, "D"c, 0, True, False)
        If frmImporte.ShowDialog <> DialogResult.OK Then Exit Sub
        Cls.Factura.lst_FacturaImpuesto.Add(New factura_impuesto With {.EstadoFila = "N", .impuesto_id = imp.id, .importe = CDec(frmImporte.Tag)})
        Refrescar()
    End Sub

    Private Sub btnQuitarImpuesto_Click(sender As Object, e As EventArgs) Handles btnQuitarImpuesto.Click
        Dim fi As factura_impuesto = TryCast(bgsFacturaImpuesto.Current, factura_impuesto)
        If fi Is Nothing Then Exit Sub
        ' The tax is taken out of the list, so it is neither shown nor inserted on save.
        Cls.Factura.lst_FacturaImpuesto.Remove(fi)
        Refrescar()
    End Sub

    Private Sub cmsPagos_Opening(sender As Object, e As ComponentModel.CancelEventArgs) Handles cmsPagos.Opening
        btnAgregarPago.Enabled = True
        btnModificarPago.Enabled = bgsPagos.Current IsNot Nothing
        btnEliminarPago.Enabled = bgsPagos.Current IsNot Nothing
    End Sub

    ''' <summary>
    ''' Both payment form types get the invoice's conciliado value and the document name: "FACTURA"
    ''' for a sale, otherwise the invoice type itself. They are also detached from any MDI parent
    ''' before being shown as dialogs.
    ''' </summary>
    Private Sub PrepararFormaPago(frm As Form)
        If TypeOf frm Is modTesoreria.FrmPago Then CType(frm, modTesoreria.FrmPago).Conciliado = Cls.Factura.conciliado
        If TypeOf frm Is modTesoreria.FrmPagos Then CType(frm, modTesoreria.FrmPagos).Conciliado = Cls.Factura.conciliado
        Dim comprobante As String = If(Cls.Factura.tipo_factura = "VENTA", "FACTURA", Cls.Factura.tipo_factura)
        If TypeOf frm Is modTesoreria.FrmPago Then CType(frm, modTesoreria.FrmPago).ComprobanteFormaPago = comprobante
        If TypeOf frm Is modTesoreria.FrmPagos Then CType(frm, modTesoreria.FrmPagos).ComprobanteFormaPago = comprobante
        frm.MdiParent = Nothing
    End Sub

    Private Sub btnAgregarPago_Click(sender As Object, e As EventArgs) Handles btnAgregarPago.Click
        ' The new payment is suggested at the amount still owed. For example, a total of 1000 with
        ' 400 already paid suggests 600.
        Dim frm As Form = modPermisos.ClsPermisos.loadForm(New modTesoreria.FrmPago(ClsVariablesSesion.Instancia, False, CalcularDiferencia(), Cls.Factura.lst_Pago, dtpFecha.Value, True, Cls.Factura.Cliente, 1), False)
        PrepararFormaPago(frm)
        If frm.ShowDialog = DialogResult.OK Then
            ' The returned payment is linked to the invoice and adjusted by Cls before it joins
            ' the list, so the grid and totals see the adjusted amount.
            Cls.Pago = frm.Tag
            Cls.Pago.Factura = Cls.Factura
            Cls.AdecuarImportePago()
            Cls.Factura.lst_Pago.Add(Cls.Pago)
            Refrescar()
        End If
    End Sub

    Private Sub btnModificarPago_Click(sender As Object, e As EventArgs) Handles btnModificarPago.Click
        Dim pa As pago = TryCast(bgsPagos.Current, pago)
        If pa Is Nothing Then Exit Sub
        ' The existing payment is edited in place. After OK it goes through the same amount
        ' adjustment as a new payment.
        Dim frm As Form = modPermisos.ClsPermisos.loadForm(New modTesoreria.FrmPagoFactura(ClsVariablesSesion.Instancia, pa, pa.importe, True), False)
        frm.MdiParent = Nothing
        If frm.ShowDialog = DialogResult.OK Then
            Cls.Pago = pa
            Cls.AdecuarImportePago()
            Refrescar()
        End If
    End Sub

    Private Sub btnEliminarPago_Click(sender As Object, e As EventArgs) Handles btnEliminarPago.Click
        Dim pa As pago = TryCast(bgsPagos.Current, pago)
        If pa Is Nothing Then Exit Sub
        Cls.Factura.lst_Pago.Remove(pa)
        Refrescar()
    End Sub

    Private Sub btnBuscarCheque_Click(sender As Object, e As EventArgs) Handles btnBuscarCheque.Click
        ' Collects the distinct ids of the payment methods for third-party cheques, including
        ' e-cheques, by their upper-cased type.
        Dim ids As List(Of Integer) = ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.tipo.ToUpper = "CHEQUE TERCERO" OrElse fp.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO").Select(Function(fp) fp.id).Distinct.ToList
        Dim frm As Form = modPermisos.ClsPermisos.loadForm(New modTesoreria.FrmPagos(ids, Cls.Factura, False), False)
        PrepararFormaPago(frm)
        If frm.ShowDialog = DialogResult.OK Then
            ' modTesoreria.FrmPagos devuelve todos los pagos que quedan en la factura.
            Cls.Factura.lst_Pago.Clear()
            Cls.Factura.lst_Pago.AddRange(frm.Tag)
            Refrescar()
        End If
    End Sub
#End Region

#Region "Guardar"
    Private Sub btnGuardar_Click(sender As Object, e As EventArgs) Handles btnGuardar.Click
        ' Runs every Validating handler above. Any one that cancels stops the save before other
        ' checks.
        If Not ValidateChildren() Then Exit Sub
        If Cls.Factura.lst_FacturaLinea.Count = 0 Then
            MessageBox.Show("La factura no tiene líneas.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' The difference must be exactly 0 after rounding to 2 decimals.
        If CalcularDiferencia() <> 0 Then
            MessageBox.Show("Verifique que la diferencia a cobrar y a pagar sea CERO", "Diferencia", MessageBoxButtons.OK)
            Exit Sub
        End If
        ' The second button is the default, so pressing Enter on this question does not save.
        If MessageBox.Show(My.Resources.Resources.CONFIRMACION_GUARDAR, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub

        With Cls.Factura
            .fecha = dtpFecha.Value
            .Usuario = cbxVendedor.SelectedItem
            ' The seller's Validating check has ensured an item is selected, and it is cast to
            ' usuario for its id.
            .usuario_id = CType(cbxVendedor.SelectedItem, usuario).id
            .tipo = lblTipoFactura.Text
            ' For example, a point of sale shown as 0003 and number 37 give 0003-00000037.
            .nro_factura = lblPtoVta.Text & "-" & FuncUtiles.CerosAIzq(txtNroFact.Text, 8)
            .observacion = txtObservacion.Text
            ' The expediente is stored only when the box is checked, under the key "expediente".
            If chkExpediente.Checked Then .setAdicional("expediente", txtExpediente.Text)
            ' Con número manual, uno ya guardado se rechaza; la impresora o el servicio fiscal numeran por sí.
            If Not .Pto_vta.vEsFiscal AndAlso .get_nroRepetido Then
                MessageBox.Show("El número de factura " & .nro_factura & " ya se encuentra guardado en la base de datos. Debe seleccionar otro número", "Atención", MessageBoxButtons.OK)
                Exit Sub
            End If
        End With

        Dim ok As Boolean = False
        ' Everything below runs in one transaction. Any exception rolls it back and leaves the
        ' form open, so the user can correct and retry.
        Cls.IniciarTrn()
        Try
            ' The invoice type chooses how it is saved. Every type other than credit and debit
            ' notes goes through the sale path.
            Select Case Cls.Factura.tipo_factura
                Case "NOTA DE CREDITO" : Cls.PersistirNotaCreditoCantidad()
                Case "NOTA DE DEBITO" : Cls.PersistirNotaDebitoCantidad()
                Case Else
                    ' By VB precedence this is FacturarOrden OrElse ((Not NoHacerOE) AndAlso
                    ' Prefactura.id > 0). It is True for an invoice from a delivery order, or for
                    ' one from a saved pro-forma unless FacturarSinOE was passed.
                    Cls.PersistirFacturaVentaCantidad(FacturarOrden OrElse Not NoHacerOE AndAlso Cls.Prefactura.id > 0, False)
                    ' Los impuestos que se agregaron en pantalla van con la factura, como en la nota de crédito.
                    For Each fi In Cls.Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
                        ' The invoice id exists only after PersistirFacturaVentaCantidad has run,
                        ' so this loop must come after it. Rows marked "D" are skipped.
                        fi.factura_id = Cls.Factura.id
                        fi.Insert(Cls.getConn, Cls.gettrn)
                    Next
            End Select
            ' Commits only after the invoice and its taxes are written, so all of it is saved or
            ' none of it is.
            Cls.gettrn.Commit()
            ok = True
        Catch ex As Exception
            Cls.gettrn.Rollback()
            MessageBox.Show("Ha ocurrido un error al intentar guardar los datos." & vbCrLf & ex.Message, "Error al Guardar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        If ok Then
            MessageBox.Show("La Factura se ha Creado Correctamente", "Factura Guardada", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' A report is printed for non-fiscal points of sale, and for fiscal ones that carry
            ' the adicional TIPO_FACTURA with value "E".
            If Not Cls.Factura.Pto_vta.vEsFiscal OrElse Cls.Factura.Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then Cls.ImprimirReporteComprobanteVenta()
            ' Tells the caller that the invoice was saved before the form closes.
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub
#End Region

End Class
