Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modEstilos
Imports modFiscal
Imports modFunciones
Imports modFunciones.FuncUtiles

Partial Public Class FrmVentaAgilProdCant
    Inherits System.Windows.Forms.Form

    ''' <summary>Quantity that the next product added takes (the "#" button); it goes back to 1 after use.</summary>
    Private cantidadMultiplicar As Decimal = 1
    ''' <summary>
    ''' Ticks left in the deposit label's blink. btnDeposito_Click sets it to 6 and tmrDep_Tick
    ''' lowers it by one per tick, showing the label on even counts. So 6 gives 5, 4, 3, 2, 1, 0:
    ''' hidden, shown, hidden, shown, hidden, shown. That is three blinks, and the label ends
    ''' visible.
    ''' </summary>
    Private parpadeosDeposito As Integer

    ''' <summary>One grid row per invoice line, with the values the columns show.</summary>
    Public Class LineaVenta
        ''' <summary>
        ''' Each column property reads through this line on every call, so the grid shows the line's
        ''' current values whenever it repaints. Rows are only added or dropped when RefrescarLineas
        ''' binds a new list.
        ''' </summary>
        Public Property Linea As factura_linea
        Public ReadOnly Property cant As Decimal
            Get
                Return Linea.cantidad
            End Get
        End Property
        Public ReadOnly Property cod_bar As String
            Get
                Return Linea.cod_bar
            End Get
        End Property
        Public ReadOnly Property descrip As String
            Get
                Return Linea.descripcion
            End Get
        End Property
        Public ReadOnly Property precio As Decimal
            Get
                Return Linea.precio
            End Get
        End Property
        Public ReadOnly Property vImporteIva As Decimal
            Get
                Return Linea.vImporteIva
            End Get
        End Property
        Public ReadOnly Property vBonificacionUnitaria As Decimal
            Get
                ' The line stores its discount for the whole quantity, and this divides it back to
                ' one unit. For example, a discount of 30 on 3 units gives 10. A zero quantity
                ' gives 0 instead of dividing by zero.
                Return If(Linea.cantidad = 0, 0, Linea.bonificacion / Linea.cantidad)
            End Get
        End Property
        Public ReadOnly Property v_Subtotal As Decimal
            Get
                Return Linea.v_Subtotal
            End Get
        End Property
    End Class

#Region "Constructores"
    ''' <summary>
    ''' Every other constructor chains here, so Cls and the list of points of sale whose ARCA check
    ''' failed exist before Load and any handler reads them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Cls = New ClsVentaAgilProdCant
        lstPVErrorAfip = New List(Of pto_vta)
    End Sub

    ''' <summary>Credit note that returns what is left of a sale.</summary>
    Public Sub New(fac As factura)
        ' Me.New() runs first so Cls exists before it is configured. Load then sees tipoFactura
        ' and calls NuevaNotaDeCredito instead of NuevaFactura. With Option Compare Text,
        ' comparisons with "NOTA DE CREDITO" ignore case.
        Me.New()
        Cls.tipoFactura = "NOTA DE CREDITO"
        Cls.FacturaDeNC = fac
        Cls.Cliente = fac.Cliente
    End Sub
#End Region

    Private Async Sub FrmVentaAgilProdCant_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Set before the combos are bound so that their SelectedIndexChanged handlers return at
        ' once instead of querying ARCA for each intermediate selection.
        inicializando = True
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        If Not ClsVariablesSesion.Instancia.Usuario.CajaValida(True) Then
            ' The close is posted with BeginInvoke, so it runs after Load has returned rather than
            ' inside it. The rest of the setup is skipped.
            BeginInvoke(New Action(AddressOf Close))
            Exit Sub
        End If
        ' Kept so MostrarEstadoArca can restore the type combo's colour after greying it while
        ' ARCA is being consulted.
        colorComboOriginal = cbxTipo.BackColor
        lblUsuario.Text = ClsVariablesSesion.Instancia.Usuario.ApeyNom
        dgvLineas.AutoGenerateColumns = False

        ' This is the branch's first deposit, or Nothing when the list is empty, which is why the
        ' label uses ?. here.
        Cls.Deposito = ClsEnumerados.Instancia.lst_DepositoSucursal.FirstOrDefault
        lblDeposito.Text = Cls.Deposito?.nombre

        If Cls.tipoFactura = "NOTA DE CREDITO" Then
            Cls.NuevaNotaDeCredito()
            Text = $"Devolución de {Cls.FacturaDeNC.v_PrefijoTipoNro}"
            txtObservaciones.Text = Cls.Factura.observacion
            ' A credit note hides the actions menu, and it gets no test button, so
            ' btnGuardarVentaPrueba stays Nothing and every save of a credit note is a real one.
            tsAcciones.Visible = False
        Else
            Cls.NuevaFactura()
            ' A test sale saves on a test point of sale and never talks to ARCA or a printer. Its button
            ' goes beside the actions menu, the free corner of the bar (Guardar and Descartar fill theirs).
            btnGuardarVentaPrueba = New Button With {.Text = "Prueba", .Font = btnCancelar.Font, .Size = New Size(70, 26),
                                                     .Anchor = tsAcciones.Anchor, .Location = New Point(tsAcciones.Right + 2, 0)}
            tsAcciones.Parent.Controls.Add(btnGuardarVentaPrueba)
            ' The test button shares the save handler, which tells the two apart by comparing
            ' sender with btnGuardarVentaPrueba.
            AddHandler btnGuardarVentaPrueba.Click, AddressOf btnGuardarVenta_Click
        End If

        ' One setting decides everything about comandas: the three comanda type buttons, the
        ' collapsed panel, the two menu items below, and the checks and printing in the save
        ' handler.
        Dim usaComanda = ClsVentaAgilProdCant.UsaTipoComanda
        btnLocal.Visible = usaComanda
        btnEnvio.Visible = usaComanda
        btnReserva.Visible = usaComanda
        ' Without comanda its panel gives its room to the amounts' column, so the total fits in it; each amount
        ' is as tall as its large font needs, or its text is not drawn.
        spcIzqAb.Panel2Collapsed = Not usaComanda
        For Each l In {lblTotal, lblPagos, lblCambio}
            l.Height = l.PreferredHeight
        Next
        If Not usaComanda Then
            ' The items are removed rather than hidden, so they cannot be reached from the menu at
            ' all.
            tsMenu.DropDownItems.Remove(btnReimprimirComanda)
            tsMenu.DropDownItems.Remove(btnConfigurarImpresoraComanda)
        End If

        ' The flag stays up while both combos get their data sources, so neither handler reacts to
        ' the selections made by binding. The first ARCA check is left to
        ' InicializarPtoVtaArcaAsync at the end of Load.
        cargandoTipos = True
        ' Only points of sale that are conciliado and not v_Baja are offered.
        Dim lstPv = ClsEnumerados.Instancia.lstPtoVtaSucursal.FindAll(Function(x) x.conciliado AndAlso Not x.v_Baja)
        ' ValueMember "id" is what SelectedValue returns in dgvLineas_DataBindingComplete, where
        ' it is matched against the ids in lstPVErrorAfip.
        cbxPtoVta.DisplayMember = "vNro"
        cbxPtoVta.ValueMember = "id"
        cbxPtoVta.DataSource = lstPv
        CargarTipos()
        cargandoTipos = False

        ' MostrarCliente also sets listaPrecioId, which every AgregarLinea call uses for prices,
        ' so it must run before any product can be added.
        MostrarCliente()
        AccesoRubros()
        ' The designer's sample texts go: the code box starts empty, or the first scanned code is read after its zeros.
        lblCant.Text = ""
        txtCodigo.Text = ""
        lblFacturaLineaDesc.Text = ""
        lblPrecio.Text = ""
        ' Binding the grid raises DataBindingComplete, which fills the total, payment and change
        ' labels and decides whether saving is enabled.
        RefrescarLineas()
        Await InicializarPtoVtaArcaAsync()
    End Sub

    Private Sub CargarTipos()
        ' The letters offered depend on both the company's IVA condition and the customer
        ' entity's. Callers wrap this call in cargandoTipos so that rebinding does not re-query
        ' ARCA.
        cbxTipo.DataSource = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva, Cls.Factura.Entidad.iva, True, False, True, True, True)
        ' Final consumers take type B when it is offered.
        If cbxTipo.Items.Contains("B") AndAlso Cls.Factura.Entidad.condicion_iva_id <> condicion_iva.CondicionIVAResponsableInscripto Then cbxTipo.SelectedItem = "B"
    End Sub

#Region "ARCA"
    ''' <summary>Last number ARCA authorized for the point of sale, the letter and the kind of voucher.</summary>
    Private Function ConsultarArca(pv As pto_vta, tipo As String) As ResultadoArca
        Try
            ' Any exception from the query becomes a SinConexion result carrying its message, so
            ' callers only ever deal with a ResultadoArca.
            Return pv.ObtenerDatosArca(tipo, Cls.Factura.tipo_factura)
        Catch ex As Exception
            Return New ResultadoArca With {.Estado = EstadoArca.SinConexion, .Mensaje = ex.Message}
        End Try
    End Function

    Private Sub AplicarResultadoArca(pv As pto_vta, res As ResultadoArca)
        If res.Exito Then
            ' On success the point of sale leaves the error list, which lets
            ' dgvLineas_DataBindingComplete enable saving again.
            lstPVErrorAfip.RemoveAll(Function(x) x.id = pv.id)
            ' The next number is ARCA's last one plus one, padded by CerosAIzq to width 8 with
            ' "0". For example, a last number of 41 passes 42.
            txtNro.Text = CerosAIzq(res.UltimoNro + 1, 8, "0", True)
            MostrarEstadoArca(EstadoArca.Conectado, "")
            btnGuardarVenta.Enabled = True
        Else
            ' The Exists test keeps a point of sale from being listed twice. While it is listed,
            ' both DataBindingComplete and NuevaVenta keep real saves off for it.
            If Not lstPVErrorAfip.Exists(Function(x) x.id = pv.id) Then lstPVErrorAfip.Add(pv)
            txtNro.Text = ""
            ' Without the service only a test sale can be saved.
            btnGuardarVenta.Enabled = False
            ' A generic hint is used when ARCA gave no message of its own.
            MostrarEstadoArca(res.Estado, If(res.Mensaje <> "", res.Mensaje, "Arca no responde. Puede facturar en modo Prueba o reintentar."))
        End If
    End Sub

    Private Sub MostrarEstadoArca(estado As EstadoArca, msg As String)
        estadoArcaActual = estado
        ' Only these three states count as failures. They show the retry button and use the error
        ' icon; every other state, Consultando included, shows its message as a warning.
        Dim fallo = estado = EstadoArca.SinConexion OrElse estado = EstadoArca.Expirado OrElse estado = EstadoArca.TimeOut
        btnReintentarArca.Visible = fallo
        btnReintentarArca.Enabled = fallo
        cbxTipo.BackColor = If(estado = EstadoArca.Consultando, SystemColors.Control, colorComboOriginal)
        ' Each provider is cleared whenever the other one is set, so at most one icon shows beside
        ' the point of sale.
        erpError.SetError(cbxPtoVta, If(fallo, msg, ""))
        erpWarning.SetError(cbxPtoVta, If(fallo, "", msg))
        ttpReintentar.SetToolTip(btnReintentarArca, msg)
    End Sub

    ''' <summary>Points of sale that ARCA does not number take the next number from the database.</summary>
    Private Sub ObtenerProximoNroFacturaDB(pv As pto_vta)
        txtNro.Text = Cls.GetNroFactura(cbxTipo.Text, pv)
        btnGuardarVenta.Enabled = True
    End Sub

    Private Async Sub cbxPtoVta_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxPtoVta.SelectedIndexChanged
        ' Both guards stop the handler while Load or a customer change rebinds the combos.
        If inicializando OrElse cargandoTipos Then Exit Sub
        Dim pto As pto_vta = TryCast(cbxPtoVta.SelectedItem, pto_vta)

        If pto Is Nothing Then Exit Sub

        ' Earlier error entries for this point are dropped before re-checking it.
        lstPVErrorAfip.RemoveAll(Function(x) x.id = pto.id)
        ' The number shown depends on both the point of sale and the letter, so either change
        ' triggers a new check.
        Await VerificarPtoVtaArcaAsync(pto)
    End Sub

    Private Async Sub cbxTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipo.SelectedIndexChanged
        If inicializando OrElse cargandoTipos Then Exit Sub
        Dim pto As pto_vta = TryCast(cbxPtoVta.SelectedItem, pto_vta)
        If pto IsNot Nothing Then Await VerificarPtoVtaArcaAsync(pto)
    End Sub

    Private Sub txtNro_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNro.KeyPress
        ' Only digits and control keys such as Backspace get through, and any other typed key is
        ' swallowed.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then e.Handled = True
    End Sub
#End Region

#Region "Cliente"
    Private Sub MostrarCliente()
        lblCliente.Text = Cls.Factura.Entidad.AyN
        lblTelefono.Text = ""
        ' A zero from the customer's branch price list falls back to the configured default list.
        listaPrecioId = Cls.Factura.Cliente.IdListaPrecioEnSucursal()
        If listaPrecioId = 0 Then listaPrecioId = cfg_Configuracion.Param_LISTA_PRECIO_DEFECTO.id
        txtCliente.Text = ""
    End Sub

    Private Sub btnBuscarCliente_Click(sender As Object, e As EventArgs) Handles btnBuscarCliente.Click
        ' An empty box opens the search dialog; otherwise the trimmed text is searched directly.
        Dim cli = If(String.IsNullOrWhiteSpace(txtCliente.Text), Cls.AbrirBuscarCliente(), Cls.BuscarCliente(txtCliente.Text.Trim))
        If cli IsNot Nothing Then
            Cls.Cliente = cli
            MostrarCliente()
            cargandoTipos = True
            CargarTipos()
            cargandoTipos = False
            ' The types are reloaded under cargandoTipos so binding does not trigger a check. The
            ' handler is then run once by hand, so ARCA is checked for the letter the new customer
            ' leaves selected.
            cbxTipo_SelectedIndexChanged(cbxTipo, e)
        End If
    End Sub

    Private Sub btnModificarCliente_Click(sender As Object, e As EventArgs) Handles btnModificarCliente.Click
        If Cls.ModificarCliente(Cls.Factura.Cliente) Then
            ' The sale's entity is read again, as after a search, so the screen shows the change.
            Cls.Factura.Entidad = Nothing
            MostrarCliente()
        End If
    End Sub
#End Region

#Region "Lineas"
    Private Sub AgregarLinea(prodCant As producto_cantidad, serv As servicio, promo As promocion_linea)
        If prodCant IsNot Nothing Then
            ' A quantity of zero or less becomes 1 before the "#" multiplier applies. For example,
            ' 2 selected with a multiplier of 3 gives 6.
            If prodCant.v_CantidadSeleccionada <= 0 Then prodCant.v_CantidadSeleccionada = 1
            prodCant.v_CantidadSeleccionada *= cantidadMultiplicar
        End If
        Dim fl = Cls.AgregarLinea(prodCant, serv, promo, listaPrecioId)
        ' The multiplier and its label reset even when Cls.AgregarLinea returns Nothing, so a
        ' pending "#" quantity applies to one attempt only.
        cantidadMultiplicar = 1
        lblCant.Text = ""
        If fl IsNot Nothing Then
            lblFacturaLineaDesc.Text = fl.descripcion
            lblPrecio.Text = $"{fl.precio:c}"
        End If
        txtCodigo.Text = ""
        RefrescarLineas()
    End Sub

    Private Sub AgregarProductoPorCodigo(cod As String)
        If String.IsNullOrWhiteSpace(cod) Then Exit Sub
        Dim msg As String = ""
        Dim pc = Cls.BuscarProductoCantidad(cod.Trim, Cls.Deposito.id, msg)
        ' A product that is not found, or found with producto_id 0, shows any message from the
        ' lookup and then opens the search dialog seeded with the same code.
        If pc Is Nothing OrElse pc.producto_id = 0 Then
            If msg <> "" Then MostrarMensaje(msg)
            pc = Cls.AbrirBuscarProductoCantidad(cod.Trim, "")
        End If
        If pc IsNot Nothing Then AgregarLinea(pc, Nothing, Nothing)
    End Sub

    Private Sub txtCodigo_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCodigo.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Suppressing the key keeps Enter from reaching the box after the code has been taken.
            e.SuppressKeyPress = True
            AgregarProductoPorCodigo(txtCodigo.Text)
        End If
    End Sub

    Private Sub btnAgregarProducto_Click(sender As Object, e As EventArgs) Handles btnAgregarProducto.Click
        Dim pc = Cls.AbrirBuscarProductoCantidad(txtCodigo.Text.Trim, "")
        If pc IsNot Nothing Then AgregarLinea(pc, Nothing, Nothing)
    End Sub

    Private Sub btnAgregarConcepto_Click(sender As Object, e As EventArgs) Handles btnAgregarConcepto.Click
        Dim serv = Cls.AbrirBuscarConcepto()
        If serv IsNot Nothing Then AgregarLinea(Nothing, serv, Nothing)
    End Sub

    Private Sub btnAgregarPromocion_Click(sender As Object, e As EventArgs) Handles btnAgregarPromocion.Click
        Dim promo = Cls.AbrirBuscarPromocion()
        If promo.id > 0 Then AgregarLinea(Nothing, Nothing, promo)
    End Sub

    Private Sub btnCantidad_Click(sender As Object, e As EventArgs) Handles btnCantidad.Click
        Dim tipo = If(modStock.ClsProductoCantidad.UsaProductoCantidadDecimales, "D"c, "I"c)
        ' The dialog accepts decimals or only integers, depending on whether products use decimal
        ' quantities, and it starts from the current multiplier.
        Dim dlg As New FrmIngresar("Indique la cantidad del próximo producto:", "Cantidad", cantidadMultiplicar, tipo, 0, True, False)
        ClsEstilo.AplicarEstilo(dlg, ClsVariablesSesion.Instancia)
        ' The entered value comes back in Tag. Cancelling, or entering zero or less, leaves the
        ' multiplier unchanged.
        If dlg.ShowDialog() = DialogResult.OK AndAlso CDec(dlg.Tag) > 0 Then
            cantidadMultiplicar = CDec(dlg.Tag)
            lblCant.Text = $"# {cantidadMultiplicar}"
        End If
        ' Focus returns to the code box so the next scanned code lands there.
        txtCodigo.Focus()
    End Sub

    Private Function LineasSeleccionadas() As List(Of factura_linea)
        ' Rows map back to their invoice lines through DataBoundItem, which holds a LineaVenta
        ' because RefrescarLineas binds LineaVenta objects.
        Return dgvLineas.SelectedRows.Cast(Of DataGridViewRow).Select(Function(r) CType(r.DataBoundItem, LineaVenta).Linea).ToList
    End Function

    Private Sub btnQuitarLinea_Click(sender As Object, e As EventArgs) Handles btnQuitarLinea.Click
        ' Each edit rebinds the grid only when Cls reports that something changed.
        If Cls.QuitarLineas(LineasSeleccionadas) Then RefrescarLineas()
    End Sub

    Private Sub btnModifCantLinea_Click(sender As Object, e As EventArgs) Handles btnModifCantLinea.Click
        If Cls.ModificarCantidadUnificado(LineasSeleccionadas) Then RefrescarLineas()
    End Sub

    Private Sub btnModificarImporte_Click(sender As Object, e As EventArgs) Handles btnModificarImporte.Click
        If Cls.ModificarImporte(LineasSeleccionadas) Then RefrescarLineas()
    End Sub

    Private Sub btnQuitarBonificacion_Click(sender As Object, e As EventArgs) Handles btnQuitarBonificacion.Click
        If Cls.QuitarBonificacion(LineasSeleccionadas) Then RefrescarLineas()
    End Sub

    Private Sub cmsLinea_Opening(sender As Object, e As CancelEventArgs) Handles cmsLinea.Opening
        Dim lst = LineasSeleccionadas()
        ' With no row selected the menu does not open at all.
        If lst.Count = 0 Then
            e.Cancel = True
            Exit Sub
        End If
        ' Quantity and amount edits need at least one non-promotion line, and credit notes never
        ' allow amount edits. Removing a discount needs a promotion line or a line with a
        ' discount.
        btnModifCantLinea.Enabled = lst.Exists(Function(x) Not x.vEsLineaPromocion)
        btnModificarImporte.Enabled = Cls.tipoFactura <> "NOTA DE CREDITO" AndAlso lst.Exists(Function(x) Not x.vEsLineaPromocion)
        btnQuitarBonificacion.Enabled = lst.Exists(Function(x) x.promocion_linea_id > 0 OrElse x.bonificacion <> 0)
    End Sub

    Private Sub RefrescarLineas()
        ' Lines whose EstadoFila is "D" stay in lst_FacturaLinea but are not shown. Each refresh
        ' binds a new list, which raises DataBindingComplete.
        dgvLineas.DataSource = Cls.Factura.lst_FacturaLinea.FindAll(Function(l) l.EstadoFila <> "D").
            Select(Function(l) New LineaVenta With {.Linea = l}).ToList
    End Sub

    Private Sub dgvLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvLineas.DataBindingComplete
        Dim total = Cls.Factura.v_TotalFactura
        Dim pagos = Cls.Factura.vTotalPagos
        lblTotal.Text = $"{total:c}"
        lblPagos.Text = $"{pagos:c}"
        ' Change is payments minus total, never below zero. For example, 1000 paid on 950 shows
        ' 50, and 900 paid shows 0.
        lblCambio.Text = $"{Math.Max(pagos - total, 0):c}"
        ' A SelectedValue of Nothing becomes 0 before it is compared with the failed points of
        ' sale.
        btnGuardarVenta.Enabled = Cls.Factura.lst_FacturaLinea.Count > 0 AndAlso Not lstPVErrorAfip.Exists(Function(x) x.id = CInt(If(cbxPtoVta.SelectedValue, 0)))
    End Sub
#End Region

#Region "Acceso rapido y deposito"
    Private Sub AccesoRubros()
        Cls.ArmarAccesoRubros(flpProductos, ttp)
        UnirAccesos()
    End Sub

    Private Sub UnirAccesos()
        ' Each build puts new tiles in flpProductos, so every caller of ArmarAccesoRubros or
        ' ArmarAccesoProductos must run this loop to make the tiles clickable.
        For Each c As Control In flpProductos.Controls
            ' Drawn as the designed tiles: on their colour, which shows a tile without a photo.
            c.BackColor = SystemColors.GradientInactiveCaption
            AddHandler c.Click, AddressOf Acceso_Click
        Next
    End Sub

    ''' <summary>A rubro tile opens its favourite products; a product tile adds the product.</summary>
    Private Sub Acceso_Click(sender As Object, e As EventArgs)
        Dim tag = CType(sender, Control).Tag
        If TypeOf tag Is rubro Then
            Cls.ArmarAccesoProductos(CType(tag, rubro), flpProductos, ttp)
            UnirAccesos()
        ElseIf TypeOf tag Is producto Then
            ' A product tile is looked up by its bar code in the current deposit. If nothing is
            ' found, nothing is added and no search dialog opens.
            Dim pc = Cls.BuscarProductoCantidad(CType(tag, producto).cod_bar, Cls.Deposito.id)
            If pc IsNot Nothing AndAlso pc.producto_id > 0 Then AgregarLinea(pc, Nothing, Nothing)
        End If
    End Sub

    Private Sub btnProdVolver_Click(sender As Object, e As EventArgs) Handles btnProdVolver.Click
        AccesoRubros()
    End Sub

    Private Sub btnProdIzq_Click(sender As Object, e As EventArgs) Handles btnProdIzq.Click
        spcAccesoRapido.Panel1Collapsed = Not spcAccesoRapido.Panel1Collapsed
    End Sub

    Private Sub pbxMostrarAccRap_Click(sender As Object, e As EventArgs) Handles pbxMostrarAccRap.Click
        spcAccesoRapido.Visible = Not spcAccesoRapido.Visible
        ' The rubro tiles are rebuilt each time the panel is shown, so it always opens at the top
        ' level.
        If spcAccesoRapido.Visible Then AccesoRubros()
    End Sub

    Private Sub btnDeposito_Click(sender As Object, e As EventArgs) Handles btnDeposito.Click
        ' The dialog lists the branch's deposits by name, uses id as the value and preselects the
        ' current deposit.
        Dim dlg As New FrmIngresar("Indique el depósito del que sale la mercadería:", "Depósito", ClsEnumerados.Instancia.lst_DepositoSucursal, "id", "nombre", CStr(Cls.Deposito.id))
        ClsEstilo.AplicarEstilo(dlg, ClsVariablesSesion.Instancia)
        If dlg.ShowDialog() = DialogResult.OK Then
            Cls.Deposito = dlg.Tag
            lblDeposito.Text = Cls.Deposito.nombre
            ' The new deposit is also given to the credit note's lines before the label starts
            ' blinking.
            Cls.AsignarDepositoALineasNC()
            parpadeosDeposito = 6
            tmrDep.Start()
        End If
    End Sub

    ''' <summary>The deposit label blinks a few times after the deposit changes.</summary>
    Private Sub tmrDep_Tick(sender As Object, e As EventArgs) Handles tmrDep.Tick
        parpadeosDeposito -= 1
        lblDeposito.Visible = parpadeosDeposito Mod 2 = 0
        If parpadeosDeposito <= 0 Then
            lblDeposito.Visible = True
            tmrDep.Stop()
        End If
    End Sub
#End Region

#Region "Comanda"
    Private Sub ElegirComanda(tipo As String, c As caracteristica, boton As Button)
        ' The comanda text is the descripcion of the caracteristica, or empty when there is none,
        ' and it must pass TipoComandaValida before anything changes.
        Dim texto As String = If(c?.descripcion, "")
        If Not Cls.TipoComandaValida(texto) Then Exit Sub
        ' This value is what the save handler requires for a VENTA when comandas are used. The
        ' chosen button is drawn flat and the others standard.
        Cls.Factura.vTipoComandaAdic = tipo
        txtObservaciones.Text = texto
        For Each b In {btnLocal, btnEnvio, btnReserva}
            b.FlatStyle = If(b Is boton, FlatStyle.Flat, FlatStyle.Standard)
        Next
    End Sub

    Private Sub btnLocal_Click(sender As Object, e As EventArgs) Handles btnLocal.Click
        ElegirComanda("LOCAL", Cls.CaracteristicaComandaLOCAL, btnLocal)
    End Sub

    Private Sub btnEnvio_Click(sender As Object, e As EventArgs) Handles btnEnvio.Click
        ElegirComanda("ENVIO", Cls.CaracteristicaComandaENVIO, btnEnvio)
    End Sub

    Private Sub btnReserva_Click(sender As Object, e As EventArgs) Handles btnReserva.Click
        ElegirComanda("RESERVA", Cls.CaracteristicaComandaRESERVA, btnReserva)
    End Sub
#End Region

#Region "Guardar"
    ''' <summary>
    ''' Takes the payments until they cover the sale, saves it (the test button on a test point of
    ''' sale) and prints the comanda. A credit note closes the screen when saved.
    ''' </summary>
    Private Sub btnGuardarVenta_Click(sender As Object, e As EventArgs) Handles btnGuardarVenta.Click
        ' Only the test button's sender makes this a test save.
        Dim prueba = sender Is btnGuardarVentaPrueba
        If Cls.Factura.lst_FacturaLinea.Count = 0 Then
            MessageBox.Show("Agregue al menos un producto o concepto.", "Atención")
            Exit Sub
        End If
        If ClsVentaAgilProdCant.UsaTipoComanda AndAlso Cls.tipoFactura = "VENTA" AndAlso String.IsNullOrWhiteSpace(Cls.Factura.vTipoComandaAdic) Then
            MessageBox.Show("Indique el tipo de comanda: LOCAL, ENVIO o RESERVA.", "Atención")
            Exit Sub
        End If
        Dim pto = TryCast(cbxPtoVta.SelectedItem, pto_vta)
        ' A test save needs no point of sale; a real one does.
        If Not prueba AndAlso pto Is Nothing Then
            MessageBox.Show("Indique el punto de venta.", "Atención")
            Exit Sub
        End If
        ' The observations and their print flag are copied to the sale before payments are taken,
        ' so they are part of what is persisted.
        Cls.Factura.observacion = txtObservaciones.Text
        Cls.Factura.setAdicional("imprimir_observaciones", If(chkObservaciones.Checked, 1, 0))

        Do
            ' Cancelling the payments dialog drops the save. Payments that are not complete ask
            ' whether to go on, and a No also drops it.
            If Not Cls.AbrirCargarPagos() Then Exit Sub
            If Cls.PagosValidos Then Exit Do
            If MessageBox.Show("No ha cargado todos los pagos. ¿Desea seguir cargando?", "Atención", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Exit Sub
        Loop
        ' The change is counted once the current-account interest is on the lines, whose total then holds it.
        If Cls.Factura.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then
            Cls.ActualizarAdicionalesInteresesCtaCte()
            Cls.Factura.vencimiento = Cls.Factura.vVencimientoCtaCte
        End If
        ' CargarVuelto runs only after any current-account interest has changed the total.
        Cls.CargarVuelto()

        Dim msgRespuesta As String = ""
        ' Both persist paths share one transaction; any exception rolls the whole save back.
        Cls.IniciarTrn()
        Try
            If prueba Then
                Cls.PersistirFacturaVentaPrueba()
            Else
                Cls.PersistirFacturaVenta(cbxTipo.Text, pto, msgRespuesta)
            End If
            Cls.gettrn.Commit()
        Catch ex As Exception
            Cls.gettrn.Rollback()
            ' The id the rolled-back insert gave is gone: the retry inserts the invoice again.
            Cls.Factura.id = 0
            ' Change payments are removed so that a retry starts from the payments the user
            ' entered, and CargarVuelto works them out again.
            Cls.Factura.lst_Pago.RemoveAll(Function(p) p.vuelto)
            MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Rebinding redraws the totals from the sale as it stands after the rollback cleanup.
            RefrescarLineas()
            Exit Sub
        End Try

        ' The comanda prints only when saving left a ticket_proforma on the sale.
        If ClsVentaAgilProdCant.UsaTipoComanda AndAlso Not String.IsNullOrWhiteSpace(Cls.Factura.ticket_proforma) Then Cls.ImprimirComanda(Cls.Factura)
        ' The change payments' amounts are summed and negated for display, so a change payment of
        ' -50 would show as 50.
        MostrarMensaje($"{Cls.Factura.v_PrefijoTipoNro} guardada. Cambio: {-Cls.Factura.lst_Pago.Where(Function(p) p.vuelto).Sum(Function(p) p.importe):c} {msgRespuesta}")
        ' A saved credit note closes the form with OK; a sale starts a fresh one on the same
        ' screen.
        If Cls.tipoFactura = "NOTA DE CREDITO" Then
            DialogResult = DialogResult.OK
            Close()
        Else
            NuevaVenta()
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        If Cls.Factura.lst_FacturaLinea.Count > 0 Then
            If MessageBox.Show("¿Desea descartar la venta?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
            ' Discarding a sale with lines writes a log entry with those lines and the total
            ' before the screen is reset.
            Dim lg As New log("DESCARTAR FACTURA", "factura", Cls.ArmarMsjLog("DESCARTAR FACTURA", Cls.Factura.lst_FacturaLinea, 0, 0, Cls.Factura.v_TotalFactura))
            lg.Insert(Cls.getConn, Nothing)
        End If
        If Cls.tipoFactura = "NOTA DE CREDITO" Then
            Close()
        Else
            NuevaVenta()
        End If
    End Sub

    Private Async Sub NuevaVenta()
        ' A fresh sale resets observations and the comanda buttons, so the user must choose a
        ' comanda type again.
        Cls.NuevaFactura()
        txtObservaciones.Text = ""
        For Each b In {btnLocal, btnEnvio, btnReserva}
            b.FlatStyle = FlatStyle.Standard
        Next
        MostrarCliente()
        RefrescarLineas()
        Dim pto = TryCast(cbxPtoVta.SelectedItem, pto_vta)
        txtCodigo.Focus()
        ' The next number, from ARCA for the points it numbers (as when the point is chosen) or from the database.
        If pto IsNot Nothing AndAlso Not lstPVErrorAfip.Exists(Function(x) x.id = pto.id) Then Await VerificarPtoVtaArcaAsync(pto)
    End Sub

    Private Sub MostrarMensaje(texto As String)
        ' Messages share the line-description label, so a new line added before the timer ends
        ' overwrites the message.
        lblFacturaLineaDesc.Text = texto
        lblPrecio.Text = ""
        ' Each call restarts the full six seconds. tmrMje_Tick subtracts its interval in seconds,
        ' so a 500 ms interval clears the message after 12 ticks.
        segundosMensaje = 6
        tmrMje.Start()
    End Sub

    Private Sub tmrMje_Tick(sender As Object, e As EventArgs) Handles tmrMje.Tick
        segundosMensaje -= tmrMje.Interval / 1000D
        If segundosMensaje <= 0 Then
            tmrMje.Stop()
            ' Only the description is cleared, since MostrarMensaje had already emptied the price.
            lblFacturaLineaDesc.Text = ""
        End If
    End Sub
#End Region

#Region "Otras funciones"
    Private Sub btnVerFacturas_Click(sender As Object, e As EventArgs) Handles btnVerFacturas.Click
        ' Each menu action below hands the work entirely to Cls, and this form refreshes nothing
        ' afterwards.
        Cls.VerFacturasTurno(Me)
    End Sub

    Private Sub btnReimprimirComanda_Click(sender As Object, e As EventArgs) Handles btnReimprimirComanda.Click
        Cls.ImprimirUltimaComanda()
    End Sub

    Private Sub btnImprimirUltFac_Click(sender As Object, e As EventArgs) Handles btnImprimirUltFac.Click
        Cls.ConciliarUltimaFactura()
    End Sub

    Private Sub btnNCUltFac_Click(sender As Object, e As EventArgs) Handles btnNCUltFac.Click
        Cls.DevolverUltimaFactura()
    End Sub

    Private Sub btnAnularUltFac_Click(sender As Object, e As EventArgs) Handles btnAnularUltFac.Click
        Cls.AnularUltimaFactura()
    End Sub

    Private Sub btnConfigurarImpresoraComanda_Click(sender As Object, e As EventArgs) Handles btnConfigurarImpresoraComanda.Click
        Cls.ConfigurarImpresoraDefectoComandas()
    End Sub
#End Region

End Class
