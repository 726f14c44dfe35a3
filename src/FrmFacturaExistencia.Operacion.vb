Option Compare Text

Imports modEntities
Imports modFunciones
Imports modFiscal
Imports modPermisos
Imports modEstilos
Imports modTesoreria

Partial Public Class FrmFacturaExistencia

#Region "Operación de venta"

    ''' <summary>
    ''' Empieza una operación nueva: comprobante vacío del tipo elegido, de hoy, de la sucursal y el usuario de la sesión,
    ''' para el cliente que había (si se conserva) o para el consumidor final.
    ''' </summary>
    Private Sub NuevaOperacionVenta(conservarCliente As Boolean)
        Dim cli As cliente = If(conservarCliente, Cls.Factura.Cliente, Nothing)

        Cls.Factura = Nothing
        Cls.Presupuesto = Nothing
        Cls.FacturaLinea = Nothing
        Cls.Pago = Nothing
        With Cls.Factura
            .EstadoFila = TablaDB.ClsEntidadAbstract.EstadoFilaEnum.Nuevo
            .fecha = ClsMain.FechaHoy
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            .tipo_factura = "VENTA"
            .conciliado = If(conciliadoDefecto, True)
            .vRealAdic = regReal
            If cli Is Nothing OrElse cli.id = 0 Then
                cli = New cliente
                cli.Fill(Cls.GetClienteDefectoId, ClsVariablesSesion.Instancia.getConn)
            End If
            .Cliente = cli
            .Entidad = cli
            .entidad_id = cli.id
        End With

        btnPresupuesto.Visible = lstTiposComprobantesPosibles.Contains("PRESUPUESTO")
        btnPrefactura.Visible = lstTiposComprobantesPosibles.Contains("PREFACTURA")
        btnFactura.Visible = lstTiposComprobantesPosibles.Contains("FACTURA")
        gbxTipoComprobante.Visible = lstTiposComprobantesPosibles.Count > 1
        lblTipoComprobante.Text = tipoComprobanteSeleccionado

        dtpFecha.Value = ClsMain.FechaHoy
        dtpVencimiento.Value = ClsMain.FechaHoy
        txtObservacion.Text = Cls.Factura.observacion
        txtCodigoProducto.Text = ""
        chkConsumidorFinal.Checked = precargarConsumidorFinal OrElse Cls.Factura.entidad_id = Cls.GetClienteDefectoId
        chkOrdenEntrega.Checked = False
        lblDatosCliente.Text = Cls.Factura.Cliente.ApeyNom
        MostrarDeuda(Cls.Factura.Cliente)

        With cbxVendedor
            .DisplayMember = "ApeyNom"
            .ValueMember = "id"
            .DataSource = ClsEnumerados.Instancia.lst_UsuariosSucursalActivos
            .SelectedValue = ClsVariablesSesion.Instancia.Usuario.id
            .Enabled = False
        End With

        refrescarListaPrecio = False
        Dim lstListas = TablaDB.ClsEntidadAbstract.FillListWhere(Of lista_precio)(Nothing, "1 = 1 ORDER BY nombre")
        listaPrecioDefectoId = cfg_Configuracion.Param_LISTA_PRECIO_DEFECTO.id
        cbxListaPrecios.DisplayMember = "nombre"
        cbxListaPrecios.ValueMember = "id"
        cbxListaPrecios.DataSource = lstListas
        cbxListaPrecios.SelectedIndex = lstListas.FindIndex(Function(x) x.id = listaPrecioDefectoId)
        cbxListaPrecios.Enabled = False
        listaPrecioIdAnterior = listaPrecioDefectoId
        refrescarListaPrecio = True

        cbxPie.DisplayMember = "descripcion"
        cbxPie.DataSource = {New caracteristica}.Concat(ClsEnumerados.Instancia.lstCaracteristica.FindAll(Function(c) c.tipo = "FACTURA.PIE")).ToList
        cbxFormasPagoPres.DisplayMember = "nombre"
        cbxFormasPagoPres.ValueMember = "id"
        cbxFormasPagoPres.DataSource = ClsEnumerados.Instancia.Formas_Pago.FindAll(Function(f) f.aplicable.ToUpper.Contains("CLIENTE"))

        dgvLineas.AutoGenerateColumns = False
        dgvPago.AutoGenerateColumns = False
        bgsPagos.DataSource = Cls.Factura.lst_Pago
        dgvPago.DataSource = bgsPagos
        dgvFacturaImpuesto.AutoGenerateColumns = False
        dgvFacturaImpuesto.DataSource = Cls.Factura.lst_FacturaImpuesto

        lblPromocion.Visible = False
        lblFinanciacion.Visible = False
        colCantPorBulto.Visible = lstNombrePropiedad IsNot Nothing AndAlso lstNombrePropiedad.Any
        SeleccionarTipoComprobante(tipoComprobanteSeleccionado)
        ActualizarLineas()
    End Sub

    ''' <summary>Deja la pantalla lista para la próxima operación, con el mismo tipo de comprobante y punto de venta.</summary>
    Private Sub ReiniciarOperacionVenta()
        lstFrmUPresupuesto.ForEach(Sub(f) f.Close())
        lstFrmUPresupuesto.Clear()
        NuevaOperacionVenta(False)
        CargarPtoVta()
    End Sub

    ''' <summary>Vuelve a armar la grilla de líneas y los totales.</summary>
    Private Sub ActualizarLineas()
        Cls.ActualizarGrilla(dgvLineas)
        CalcularTotales()
    End Sub

    ''' <summary>Total de líneas, de pagos, promoción, financiación y la diferencia que queda por pagar.</summary>
    Private Sub CalcularTotales()
        Dim lineas = Cls.Factura.lst_FacturaLinea.Where(Function(x) x.EstadoFila <> "D").ToList
        Total = Cls.Factura.v_TotalFactura
        TotalPromo = lineas.Where(Function(x) x.promocion_linea_id > 0).Sum(Function(x) x.bonificacion)
        TotalIntereses = lineas.Sum(Function(x) x.interes)
        TotalPago = Cls.Factura.lst_Pago.Where(Function(x) x.EstadoFila <> "D").Sum(Function(x) x.importe)

        lblTotalFactura.Text = If(mostrarPrecios, String.Format("Total: {0:c}", Total), "")
        lblTotalPago.Text = String.Format("Total Pagos: {0:c}", TotalPago)
        lblDiferencia.Text = String.Format("Diferencia: {0:c}", Total - TotalPago)
        lblPromocion.Text = String.Format("Promociones: {0:c}", TotalPromo)
        lblPromocion.Visible = TotalPromo <> 0
        lblFinanciacion.Text = String.Format("Financiación: {0:c}", TotalIntereses)
        lblFinanciacion.Visible = TotalIntereses <> 0
        lblCantLineas.Text = "Líneas: " & lineas.Count
        btnAceptar.Enabled = soloPagos OrElse lineas.Count > 0
    End Sub

    Private Function CalcularDiferencia() As Decimal
        CalcularTotales()
        Return Total - TotalPago
    End Function

    ''' <summary>Redondea el precio a dos decimales.</summary>
    Private Function ObtenerPrecioRedondo(precio As Decimal) As Decimal
        Return Math.Round(precio, 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>Pasa a otro tipo de comprobante de los permitidos (presupuesto, prefactura o factura).</summary>
    Private Sub SeleccionarTipoComprobante(tipo As String)
        If Not lstTiposComprobantesPosibles.Contains(tipo) Then Exit Sub
        tipoComprobanteSeleccionado = tipo
        lblTipoComprobante.Text = tipo
        btnGenerarOrden.Enabled = tipo = "PRESUPUESTO"
        btnGenerarOrdenAgil.Enabled = tipo = "PRESUPUESTO"
        dtpVencimiento.Visible = tipo = "PRESUPUESTO" AndAlso cfg_Configuracion.Param_USA_VENCIMIENTO_EN_PRESUPUESTO
        lblVencimiento.Visible = dtpVencimiento.Visible
        If tipo = "PRESUPUESTO" AndAlso cfg_Configuracion.Param_ACTIVA_INDICAR_DIAS_VALIDEZ_PRESUPUESTO Then
            dtpVencimiento.Value = dtpFecha.Value.AddDays(cfg_Configuracion.Param_PRESUPUESTO_DIAS_VENCIMIENTO)
        End If
        If abrioForm Then CargarPtoVta()
    End Sub

#End Region

#Region "Punto de venta y número"

    ''' <summary>Carga las letras y los puntos de venta de la sucursal que sirven al tipo de comprobante elegido.</summary>
    Private Sub CargarPtoVta()
        refrescarPV = False
        inicializandoArca = True
        Try
            If Cls.Factura.conciliado AndAlso tipoComprobanteSeleccionado <> "PRESUPUESTO" Then
                cbxTipo.DataSource = factura.getTipoDeFactura(ClsVariablesSesion.Instancia.Empresa.condicion_iva,
                                                              Cls.Factura.Entidad.iva, Cls.Factura.tipo_factura = "VENTA",
                                                              False, True, True, True)
            Else
                cbxTipo.DataSource = Nothing
                cbxTipo.Items.Clear()
                cbxTipo.Items.Add("X")
                cbxTipo.SelectedIndex = 0
            End If

            Dim lst = ClsEnumerados.Instancia.lstPtoVtaSucursal.FindAll(Function(pv) Not pv.v_Baja AndAlso pv.conciliado = (Cls.Factura.conciliado AndAlso tipoComprobanteSeleccionado = "FACTURA"))
            If lst.Exists(Function(pv) pv.hasAdicional("COMPROBANTE", tipoComprobanteSeleccionado)) Then lst = lst.FindAll(Function(pv) pv.hasAdicional("COMPROBANTE", tipoComprobanteSeleccionado))
            ' Al modificar o duplicar queda el punto de venta del número guardado ("0001-00000002"), aunque la lista no lo ofrezca.
            Dim pvGuardado = If(ModificarDuplicar, ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(pv) NroGuardado.StartsWith(pv.vNro & "-")), Nothing)
            If pvGuardado IsNot Nothing AndAlso Not lst.Contains(pvGuardado) Then lst.Add(pvGuardado)
            With cbxPtoVta
                .ValueMember = "id"
                .DisplayMember = "vNro"
                .DataSource = lst
                If Cls.Factura.pto_vta_id > 0 AndAlso lst.Exists(Function(pv) pv.id = Cls.Factura.pto_vta_id) Then .SelectedValue = Cls.Factura.pto_vta_id
                If pvGuardado IsNot Nothing Then .SelectedItem = pvGuardado
                FuncUtiles.cbxAjustaAncho(cbxPtoVta)
            End With
        Finally
            inicializandoArca = False
            refrescarPV = True
        End Try
        If cbxPtoVta.SelectedItem IsNot Nothing Then
            Cls.Factura.Pto_vta = CType(cbxPtoVta.SelectedItem, pto_vta)
            Cls.Factura.pto_vta_id = Cls.Factura.Pto_vta.id
        End If
        Cls.Factura.tipo = cbxTipo.Text
        If Cls.Factura.EstadoFila = "N" Then
            ObtenerUltimoNro()
        ElseIf ModificarDuplicar Then
            ' Al modificar queda el número del comprobante guardado ("0002-00000016").
            txtNroFact.Text = NroGuardado.Substring(NroGuardado.IndexOf("-") + 1)
        End If
        adecuarConsumidorFinal()
    End Sub

    ''' <summary>El número guardado del comprobante que se modifica o duplica.</summary>
    Private ReadOnly Property NroGuardado As String
        Get
            Return If(If(tipoComprobanteSeleccionado = "PREFACTURA", Cls.Prefactura.nro_prefactura, If(tipoComprobanteSeleccionado = "PRESUPUESTO", Cls.Presupuesto.nro_presupuesto, Cls.Factura.nro_factura)), "")
        End Get
    End Property

    ''' <summary>Propone el número siguiente al último del punto de venta, según el tipo de comprobante.</summary>
    Private Sub ObtenerUltimoNro()
        Dim pv As pto_vta = TryCast(cbxPtoVta.SelectedItem, pto_vta)
        If pv Is Nothing Then Exit Sub
        Dim siguiente As Integer
        Select Case tipoComprobanteSeleccionado
            Case "PRESUPUESTO"
                siguiente = Cls.Presupuesto.ReturnLastNro()
            Case "PREFACTURA"
                siguiente = Cls.Prefactura.ReturnLastNro()
            Case Else
                siguiente = Cls.Factura.ReturnLastNro(Cls.Factura.sucursal_id, cbxTipo.Text, Cls.Factura.conciliado, pv.id)
        End Select
        txtNroFact.Text = FuncUtiles.CerosAIzq(siguiente, 8, "0")
        txtNroFact.Enabled = False
    End Sub

    ''' <summary>Cambia entre comprobante conciliado (fiscal) y no conciliado, y recarga tipos y puntos de venta.</summary>
    Private Sub AlternarConciliado()
        Cls.Factura.conciliado = Not Cls.Factura.conciliado
        colorComboOriginal = If(Cls.Factura.conciliado, SystemColors.Window, Color.LightSteelBlue)
        cbxPtoVta.BackColor = colorComboOriginal
        CargarPtoVta()
    End Sub

    ''' <summary>Crea (una sola vez) el botón para reintentar la consulta a Arca, al lado del número.</summary>
    Private Sub PrepararBotonReintentarArca()
        If btnReintentarArca Is Nothing Then
            btnReintentarArca = New Button With {.Text = "Reintentar", .Visible = False, .AutoSize = True}
            txtNroFact.Parent.Controls.Add(btnReintentarArca)
        End If
        btnReintentarArca.Location = New Point(txtNroFact.Right + 4, txtNroFact.Top - 1)
        btnReintentarArca.BringToFront()
    End Sub

    ''' <summary>Muestra el estado de la conexión con Arca en el combo del punto de venta y en el botón de reintento.</summary>
    Private Sub MostrarEstadoArca(estado As EstadoArca, mensaje As String)
        estadoArcaActual = estado
        Dim reintentar As Boolean = estado = EstadoArca.SinConexion OrElse estado = EstadoArca.TimeOut OrElse estado = EstadoArca.Expirado
        If btnReintentarArca IsNot Nothing Then btnReintentarArca.Visible = reintentar
        Select Case estado
            Case EstadoArca.Invisible, EstadoArca.Ninguno
                cbxPtoVta.BackColor = colorComboOriginal
                erpInfo.SetError(cbxPtoVta, Nothing)
                erpWarning.SetError(cbxPtoVta, Nothing)
            Case EstadoArca.Buscando, EstadoArca.Consultando
                cbxPtoVta.BackColor = Color.LightYellow
                erpInfo.SetError(cbxPtoVta, "Consultando Arca…")
            Case EstadoArca.Conectado
                cbxPtoVta.BackColor = Color.Honeydew
                erpInfo.SetError(cbxPtoVta, If(mensaje <> "", mensaje, "Conectado con Arca"))
                erpWarning.SetError(cbxPtoVta, Nothing)
            Case Else
                cbxPtoVta.BackColor = Color.MistyRose
                erpInfo.SetError(cbxPtoVta, Nothing)
                erpWarning.SetError(cbxPtoVta, If(mensaje <> "", mensaje, "Sin conexión con Arca"))
        End Select
    End Sub

    ''' <summary>
    ''' Aplica la respuesta de Arca: con conexión propone el número siguiente al último autorizado; sin ella avisa,
    ''' y si el aviso es temprano (con banner o por F11) ofrece pasar a otro punto de venta no probado.
    ''' </summary>
    Private Sub AplicarResultadoArca(pv As pto_vta, resultado As ResultadoArca, avisarTemprano As Boolean, desdeF11 As Boolean)
        If resultado Is Nothing Then Exit Sub
        If Not lstPVprobados.Contains(pv) Then lstPVprobados.Add(pv)
        If resultado.Exito Then
            MostrarEstadoArca(EstadoArca.Conectado, resultado.Mensaje)
            txtNroFact.Text = FuncUtiles.CerosAIzq(resultado.UltimoNro + 1, 8, "0")
            txtNroFact.Enabled = False
        Else
            MostrarEstadoArca(resultado.Estado, resultado.Mensaje)
            txtNroFact.Text = ""
            If avisarTemprano OrElse desdeF11 Then
                Dim otro = CType(cbxPtoVta.DataSource, List(Of pto_vta)).Find(Function(x) Not lstPVprobados.Contains(x))
                Dim texto = "No se pudo conectar con Arca para el punto de venta " & pv.vNro & "." & vbNewLine & resultado.Mensaje
                If otro IsNot Nothing AndAlso MessageBox.Show(texto & vbNewLine & "¿Desea pasar al punto de venta " & otro.vNro & "?", "Arca",
                                                              MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                    cbxPtoVta.SelectedItem = otro
                ElseIf otro Is Nothing Then
                    MessageBox.Show(texto, "Arca", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End If
    End Sub

    ''' <summary>Con el consumidor final marcado el cliente es el de por defecto; el tipo A no admite consumidor final.</summary>
    Private Sub adecuarConsumidorFinal()
        chkConsumidorFinal.Visible = Cls.Factura.entidad_id = 0 OrElse Cls.Factura.entidad_id = Cls.GetClienteDefectoId
        lblConsumidorFinal.Visible = chkConsumidorFinal.Visible
        If cbxTipo.Text = "A" AndAlso chkConsumidorFinal.Checked Then chkConsumidorFinal.Checked = False
        btnModificarCliente.Enabled = Not chkConsumidorFinal.Checked
    End Sub

    ''' <summary>Avisa cuando las líneas tienen alícuotas de IVA que no corresponden al tipo de comprobante (X o C sin IVA).</summary>
    Private Sub VerificarTipoYValorIVA()
        Dim sinIva As Boolean = cbxTipo.Text = "X" OrElse cbxTipo.Text = "C"
        lblAdvertenciaIVADiferentes.Visible = Not sinIva AndAlso Cls.Factura.conciliado AndAlso
            Cls.Factura.lst_FacturaLinea.Where(Function(x) x.EstadoFila <> "D" AndAlso x.producto_id > 0).Select(Function(x) x.iva).Distinct.Count > 1 AndAlso
            Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.iva = 0 AndAlso x.producto_id > 0)
    End Sub

    ''' <summary>La grilla de líneas ocupa el alto libre, sin bajar de un mínimo de renglones.</summary>
    Private Sub AjustarAltoGrilla()
        If _ajustandoAltoGrilla OrElse Not abrioForm Then Exit Sub
        _ajustandoAltoGrilla = True
        Try
            Dim alto As Integer = dgvLineas.ColumnHeadersHeight + dgvLineas.RowTemplate.Height * RENGLONES_MINIMOS_GRILLA
            If gbxLineas.Height < alto Then gbxLineas.Height = alto
        Finally
            _ajustandoAltoGrilla = False
        End Try
    End Sub

#End Region

#Region "Controles antes de guardar"

    ''' <summary>Cliente, punto de venta, número, vendedor y al menos una línea.</summary>
    Private Function ControlarDatosObligatorios() As Boolean
        Dim msj As New List(Of String)
        If Cls.Factura.entidad_id = 0 Then msj.Add("Debe indicar el cliente.")
        If cbxPtoVta.SelectedItem Is Nothing Then msj.Add("Debe indicar el punto de venta.")
        If Not IsNumeric(txtNroFact.Text) OrElse CLng(txtNroFact.Text) = 0 Then msj.Add("Debe indicar el número del comprobante.")
        If cbxVendedor.SelectedValue Is Nothing Then msj.Add("Debe indicar el vendedor.")
        If Not Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.EstadoFila <> "D") Then msj.Add("El comprobante no tiene líneas.")
        If cbxSucursalCliente.Visible AndAlso cbxSucursalCliente.SelectedValue Is Nothing Then msj.Add("Debe indicar la sucursal del cliente.")
        If msj.Any Then
            MessageBox.Show(String.Join(vbNewLine, msj), "Faltan datos", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Los pagos deben cubrir el total; lo que falta se puede dejar en cuenta corriente si el cliente opera así.
    ''' Devuelve True si se puede seguir.
    ''' </summary>
    Private Function ControlarFormasPagoCargadas() As Boolean
        If tipoComprobanteSeleccionado = "PRESUPUESTO" Then Return True
        Dim dif = CalcularDiferencia()
        If dif = 0 Then
            erpFormasPago.SetError(dgvPago, Nothing)
            Return True
        End If
        If dif < 0 Then
            erpFormasPago.SetError(dgvPago, "Los pagos superan el total; indique el vuelto.")
            MessageBox.Show("Los pagos superan el total del comprobante en " & FormatCurrency(-dif) & ". Indique el vuelto.", "Pagos", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If existeCarOperaCon AndAlso Not existeCarOperaConCtaCte Then
            erpFormasPago.SetError(dgvPago, "Faltan pagos.")
            MessageBox.Show("Falta pagar " & FormatCurrency(dif) & ".", "Pagos", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If Cls.Factura.entidad_id = Cls.GetClienteDefectoId Then
            erpFormasPago.SetError(dgvPago, "Faltan pagos.")
            MessageBox.Show("Falta pagar " & FormatCurrency(dif) & ". El consumidor final no opera en cuenta corriente.", "Pagos", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If MessageBox.Show("Falta pagar " & FormatCurrency(dif) & ". ¿Lo deja en cuenta corriente?", "Pagos", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return False
        Dim fpCtaCte = ClsEnumerados.Instancia.Formas_Pago.FirstOrDefault(Function(fp) fp.tipo = "CTA CTE" AndAlso fp.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos)
        If fpCtaCte Is Nothing Then
            MessageBox.Show("Falta pagar " & FormatCurrency(dif) & " y no hay forma de pago de cuenta corriente.", "Pagos", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Dim p As New pago With {.EstadoFila = "N", .Factura = Cls.Factura, .importe = dif, .Forma_pago = fpCtaCte}
        p.forma_pago_id = p.Forma_pago.id
        With p.PagoCtaCte
            .cuotas = 1
            .vencimiento = dtpVencimiento.Value
            .Pago = p
            .EstadoFila = "N"
        End With
        Cls.Factura.lst_Pago.Add(p)
        bgsPagos.ResetBindings(False)
        CalcularTotales()
        erpFormasPago.SetError(dgvPago, Nothing)
        Return True
    End Function

    ''' <summary>Lo que va a cuenta corriente no puede pasar el cupo disponible del cliente.</summary>
    Private Function ControlarCupoCtaCte() As Boolean
        Dim ctaCte As Decimal = Cls.Factura.lst_Pago.Where(Function(p) p.EstadoFila <> "D" AndAlso p.Forma_pago.tipo = "CTA CTE").Sum(Function(p) p.importe)
        If ctaCte <= 0 Then Return True
        Dim cupo As Decimal = Cls.Factura.Cliente.cupo - Cls.Factura.Cliente.Saldo()
        If ctaCte > cupo Then
            MessageBox.Show("El cliente no tiene cupo suficiente en cuenta corriente." & vbNewLine & "Disponible: " & FormatCurrency(cupo) & vbNewLine &
                            "En cuenta corriente: " & FormatCurrency(ctaCte), "Cupo de cuenta corriente", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    Private Function ControlarIVA() As Boolean
        Return Cls.ControlarIVA(tipoComprobanteSeleccionado)
    End Function

    ''' <summary>No se factura con listas de precios dadas de baja.</summary>
    Private Function VerificarListasPreciosDadasDeBaja() As Boolean
        Dim ids = Cls.Factura.lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D" AndAlso Val(l.vAdicListaPrecioId) > 0).Select(Function(l) CInt(Val(l.vAdicListaPrecioId))).Distinct
        For Each id In ids
            Dim lp As New lista_precio
            If lp.Fill(id, ClsVariablesSesion.Instancia.getConn) AndAlso lp.getAdicional("baja") = "1" Then
                MessageBox.Show("Hay líneas con precios de una lista dada de baja (" & lp.getAdicional("nombre") & "). Actualice los precios.", "Lista de precios", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>En una nota de crédito las órdenes de trabajo devueltas se anotan para volverlas a su estado anterior al guardar.</summary>
    Private Sub TratarOrdenesDevueltas()
        Dim ids = Cls.Factura.lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D" AndAlso l.orden_id > 0 AndAlso l.servicio_id = 0).Select(Function(l) l.orden_id).Distinct
        Cls.Factura.setAdicional("orden_devuelta_id", String.Join("|", ids))
    End Sub

    ''' <summary>Productos dados de baja que vuelven con la nota de crédito: se reactivan al guardar si el usuario lo confirma.</summary>
    Private Function VerificarReingresoProductosDadosBaja() As Boolean
        Cls.lstProdBajaEnNotaCredito = Cls.Factura.lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D" AndAlso l.producto_id > 0 AndAlso l.Producto.vDadoDeBajo).Select(Function(l) l.Producto).Distinct.ToList
        If Not Cls.lstProdBajaEnNotaCredito.Any Then Return True
        Return MessageBox.Show("Los productos " & String.Join(", ", Cls.lstProdBajaEnNotaCredito.Select(Function(p) p.descripcion)) &
                               " están dados de baja y se darán de alta otra vez. ¿Continúa?", "Productos dados de baja",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
    End Function

    ''' <summary>Las líneas devueltas deben existir en la factura original por la cantidad que queda por devolver.</summary>
    Private Function TratarProductosDevueltos() As Boolean
        If Cls.FacturaDeNota Is Nothing OrElse Cls.FacturaDeNota.id = 0 Then Return True
        Return Cls.ControlarProductosADevolver()
    End Function

    ''' <summary>No se devuelve lo que ya tiene una orden de entrega en curso.</summary>
    Private Function ValidarDevolucionLineasConEntrega() As Boolean
        Dim conEntrega = Cls.Factura.lst_FacturaLinea.FindAll(Function(l) l.EstadoFila <> "D" AndAlso l.lst_OrdenEntregaLinea.Exists(Function(x) Not x.vEstaAnulada))
        If conEntrega.Any Then
            MessageBox.Show("Hay líneas con una orden de entrega en curso: " & String.Join(", ", conEntrega.Select(Function(l) l.descripcion)) & ". Anule la entrega antes de devolver.",
                            "Entregas", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

    ''' <summary>Las señas de un comprobante no conciliado usadas en uno conciliado se convierten con su nota de crédito.</summary>
    Private Sub ConvertirAnticiposPrueba()
        For Each p In Cls.Factura.lst_Pago.Where(Function(x) x.EstadoFila <> "D" AndAlso x.Factura IsNot Nothing AndAlso x.Factura.id <> Cls.Factura.id AndAlso Cls.Factura.conciliado AndAlso Not x.Factura.conciliado)
            If Not Cls.lstNCAnticipos.Exists(Function(f) f.id = p.Factura.id) Then Cls.lstNCAnticipos.Add(p.Factura)
        Next
    End Sub

    ''' <summary>Hay líneas de producto sin existencia de dónde salir: se facturan sin stock y quedan para entregar.</summary>
    Private Function FacturaSinStock() As Boolean
        Return Cls.Factura.lst_FacturaLinea.Exists(Function(l) l.EstadoFila <> "D" AndAlso l.producto_id > 0 AndAlso l.Producto.es_producto_stk AndAlso l.producto_stk_id = 0)
    End Function

#End Region

#Region "Equipo y vehículo"

    Private Sub MostrarEquipo()
        gbxDatosVehiculoEquipo.Visible = True
        lblEquipoVehiculo.Text = "Equipo:"
        txtEquipoVehiculo.Text = Cls.Presupuesto.Equipo.getAdicional("descripcion")
        btnEstadoEquipo.Visible = True
        btnVueltaAuto.Visible = False
    End Sub

    Private Sub MostrarVehiculo()
        gbxDatosVehiculoEquipo.Visible = True
        lblEquipoVehiculo.Text = "Vehículo:"
        txtEquipoVehiculo.Text = Cls.Presupuesto.Vehiculo.vChapaMarcaModelo
        btnEstadoEquipo.Visible = False
        btnVueltaAuto.Visible = True
    End Sub

    ''' <summary>Pide el equipo del cliente (uno de los suyos, o uno nuevo por su descripción) si falta o si se pide cambiarlo.</summary>
    Private Sub PedirDatosEquipo(cambiar As Boolean, soloSiFalta As Boolean, obligatorio As Boolean)
        If Not cambiar AndAlso Cls.Presupuesto.Equipo.vDatosCargados Then Exit Sub
        Dim frm As New FrmIngresar("Indique el equipo del cliente:", "Equipo", txtEquipoVehiculo.Text, "S"c, 0, Not obligatorio, False)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog = DialogResult.OK AndAlso CStr(frm.Tag).Trim <> "" Then
            clsPres.Presupuesto = Cls.Presupuesto
            Cls.Presupuesto.Equipo = New equipo
            Cls.Presupuesto.Equipo.setAdicional("descripcion", CStr(frm.Tag).Trim)
            MostrarEquipo()
        End If
    End Sub

    ''' <summary>Pide la patente del vehículo si falta o si se pide cambiarla.</summary>
    Private Sub PedirDatosVehiculo(cambiar As Boolean, soloSiFalta As Boolean, obligatorio As Boolean, conKilometraje As Boolean)
        If Not cambiar AndAlso Cls.Presupuesto.Vehiculo.vDatosCargados Then Exit Sub
        Dim frm As New FrmIngresar("Indique la patente del vehículo:", "Patente", txtEquipoVehiculo.Text, "S"c, 0, Not obligatorio, False)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog = DialogResult.OK AndAlso CStr(frm.Tag).Trim <> "" Then
            clsPres.Presupuesto = Cls.Presupuesto
            Cls.Presupuesto.Vehiculo = New vehiculo With {.activo = True}
            Cls.Presupuesto.Vehiculo.setAdicional("chapa", CStr(frm.Tag).Trim.ToUpper)
            MostrarVehiculo()
        End If
    End Sub

    ''' <summary>Sin equipo sólo se guarda un presupuesto que no genera orden.</summary>
    Private Function permiteSinEquipo(generarOrden As Boolean, generarOrdenAgil As Boolean) As Boolean
        If Cls.Presupuesto.Equipo.vDatosCargados OrElse Not (generarOrden OrElse generarOrdenAgil) Then Return True
        MessageBox.Show("Para generar la orden indique el equipo.", "Falta el equipo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function

    Private Function permiteSinVehiculo(generarOrden As Boolean, generarOrdenAgil As Boolean) As Boolean
        If Cls.Presupuesto.Vehiculo.vDatosCargados OrElse Not (generarOrden OrElse generarOrdenAgil) Then Return True
        MessageBox.Show("Para generar la orden indique el vehículo.", "Falta el vehículo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return False
    End Function

#End Region

End Class
