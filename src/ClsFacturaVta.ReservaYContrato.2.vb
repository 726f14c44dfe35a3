' Builds the sale invoice held in Factura from a reservation, a quote (Presupuesto) or a contract,
' and checks invoice lines before invoicing. For reservations, each product line is matched to
' stock rows or individual stock units, and a stock dialog opens when there is not enough. The
' other loaders copy the header, then the lines, and one adds a payment last because it reads the
' invoice total. Option Compare Text makes every string comparison here case-insensitive, so
' "factura", "si" or "garantia" match their upper-case literals.
Option Compare Text

Imports modEntities

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Fills Factura's header from Reserva and the session branch, then adds one or more invoice
    ''' lines per reservation line. A product line gets one line per stock entry chosen, and a
    ''' service line gets exactly one. The stock entries for a product line come from automatic
    ''' allocation, or from DlgProductoExistencias when res flags a shortage. Cancelling that dialog
    ''' skips the reservation line entirely. The result is True whether or not lines were skipped.
    ''' </summary>
    Public Function CargarFacturaFromReserva(Optional conciliado As Boolean? = Nothing, Optional tipoComprobanteSeleccionado As String = "") As Boolean
        Dim res As Boolean = False
        With Factura
            .EstadoFila = "N"

            .tipo_factura = "VENTA"
            .observacion = Reserva.observaciones

            .Entidad = Reserva.Cliente.Entidad
            .entidad_id = Reserva.Cliente.entidad_id
            .Usuario = Reserva.Usuario
            .usuario_id = Reserva.usuario_id
            If conciliado IsNot Nothing Then
                .conciliado = conciliado
            End If
            .Sucursal = modEntities.ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id

            ' The stock entries chosen for the current reservation line. Entries are removed as
            ' they are turned into invoice lines, and the list is replaced outright when the
            ' dialog is accepted.
            Dim DialogBlackList As New List(Of modEntities.npProductoExistencia)

            For Each rl As modEntities.reserva_linea In Reserva.lstReservaLinea

                ' Reset for each reservation line, so one line's shortage does not force the
                ' dialog on the next.
                res = False
                Dim fac_l As New modEntities.factura_linea
                With fac_l
                    .EstadoFila = "N"
                    .moneda_id = 1
                    .servicio_id = rl.servicio_id
                    .Servicio = rl.Servicio
                    .np_id_reserva_linea = rl.id
                    If rl.producto_id > 0 Then
                        Dim strDescProd As String = rl.Producto.descripcion
                        Dim mostrarDetalleObservaciones As Boolean = False
                        Dim puedeSeleccionarSinStock As Boolean = modEntities.cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK
                        ' Stock entries already used by Factura. They are excluded from automatic
                        ' unit selection and passed to the dialog.
                        Dim BlackList As List(Of modEntities.npProductoExistencia) = modEntities.npProductoExistencia.GetBlackList(Factura)
                        Dim returnStockConcurrente As Integer = 0


                        If modEntities.cfg_Configuracion.Param_FACTURAR_CON_STOCK_NEGATIVO AndAlso Not rl.Producto.es_producto_stk Then
                            Dim st = getStockPCAgrupado(rl.producto_id, rl.deposito_id)
                            For Each _st As modEntities.producto_cantidad In st

                                ' Only the first grouped stock row is used, and it is given the full
                                ' reservation quantity, not its own stock quantity.
                                _st.cantidad = rl.cantidad
                                DialogBlackList.Add(New modEntities.npProductoExistencia(_st))
                                Exit For

                            Next
                        Else
                            ' Bulk product: grouped quantity rows are allocated greedily until the
                            ' reserved quantity is covered.
                            If Not rl.Producto.es_producto_stk Then
                                Dim st = getStockPCAgrupado(rl.producto_id, rl.deposito_id)
                                Dim suma As Decimal = st.Sum(Function(x) x.cantidad)
                                ' If the rows together cannot cover the reservation, nothing is
                                ' allocated and the dialog is shown instead.
                                If suma >= rl.cantidad Then

                                    ' Example: rows 3, 0 and 5 for a quantity of 6. The first row
                                    ' takes 3, leaving 3. The zero row is skipped. The third row
                                    ' is trimmed to min(5,3)=3, leaving 0, so two entries are
                                    ' added.
                                    Dim restante As Decimal = rl.cantidad
                                    For Each _st As modEntities.producto_cantidad In st
                                        If restante <= 0 Then Exit For
                                        If _st.cantidad <= 0 Then Continue For
                                        _st.cantidad = Math.Min(_st.cantidad, restante)
                                        restante -= _st.cantidad
                                        DialogBlackList.Add(New modEntities.npProductoExistencia(_st))
                                    Next
                                Else
                                    res = True
                                End If
                            Else
                                ' Individually tracked units: units whose id is already in
                                ' BlackList are dropped. Each remaining unit covers one piece of
                                ' the quantity.
                                Dim stk = getStockPSAgrupado(rl.producto_id, rl.deposito_id).FindAll(Function(x) Not BlackList.Exists(Function(b) b.producto_stk_id = x.id))
                                If stk.Count < rl.cantidad Then
                                    res = True
                                Else
                                    ' The quantity is converted with CInt, so a fractional
                                    ' quantity is rounded before counting units. Each unit becomes
                                    ' an entry with quantity 1.
                                    DialogBlackList.AddRange(stk.Take(CInt(rl.cantidad)).Select(Function(ps) New modEntities.npProductoExistencia(ps, 1)))
                                End If
                            End If
                        End If

                        If res Then
                            Dim PsDepAux As New modStock.DlgProductoExistencias(BlackList, True, rl.Producto.cod_bar, True, Nothing, _
                                                                                   True, mostrarDetalleObservaciones, True, _
                                                                                   puedeSeleccionarSinStock, False, rl.cantidad, _
                                                                                   Nothing, False, False, Nothing, _
                                                                                   returnStockConcurrente, True, False, "", False)
                            PsDepAux.MdiParent = Nothing
                            ' On OK the dialog's Tag holds the chosen entries, and these replace
                            ' any automatic allocation.
                            If PsDepAux.ShowDialog = Windows.Forms.DialogResult.OK Then
                                DialogBlackList = CType(PsDepAux.Tag, List(Of modEntities.npProductoExistencia))
                                PsDepAux.Dispose()
                            Else
                                PsDepAux.Dispose()
                                ' This continues the reservation loop, so a cancelled line adds no
                                ' invoice line at all.
                                Continue For
                            End If
                        End If
                        Dim CantARestarAListado As Decimal = rl.cantidad
                        ' Iterates a copy because entries are removed from DialogBlackList inside
                        ' the loop. Removing from the list being enumerated would throw.
                        For Each ex As modEntities.npProductoExistencia In DialogBlackList.Select(Function(e) e).ToList

                            'Restar al listado solo si no es productoStk
                            If Not rl.Producto.es_producto_stk Then
                                CantARestarAListado = 1
                            End If
                            ' fac_l is reused for every entry and cloned when added. Each pass
                            ' must therefore overwrite the fields that vary per entry.
                            fac_l.precio = rl.precio
                            If ex IsNot Nothing Then
                                fac_l.Producto = ex.Producto
                                'Si el producto no es stockeable cargar la cantidad como viene del origen
                                If ex.cantidad = 0 Then
                                    ' An entry with zero quantity carries no quantity of its own,
                                    ' so the line takes the full reserved quantity.
                                    fac_l.producto_id = ex.producto_id
                                    ' The price list comes from Prefactura's client, not from
                                    ' Reserva, so Prefactura must be loaded before this call.
                                    fac_l.Producto.listaPrecioId = Prefactura.Cliente.lista_precio_id
                                    fac_l.cantidad = ex.cantidad
                                    fac_l.cantidad = rl.cantidad
                                Else
                                    fac_l.producto_id = ex.producto_id
                                    fac_l.Producto_stk = ex.ProductoStk
                                    fac_l.Producto.listaPrecioId = Prefactura.Cliente.lista_precio_id
                                    fac_l.cantidad = ex.cantidad
                                    If ex.cantidad = 0 Then
                                        fac_l.cantidad = rl.cantidad
                                    End If
                                End If
                                'Control provisorio: se solicita el iva de la factura
                                If Factura.conciliado = True OrElse tipoComprobanteSeleccionado <> "FACTURA" Then
                                    Dim ivaStr As String = modEntities.cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                                    ' A real product takes its rate from its calculation rows for
                                    ' the session company. Without a product, the configured
                                    ' default is used if it is numeric.
                                    If ex.Producto.id > 0 Then
                                        fac_l.iva = ex.Producto.ObtenerIVA(ex.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                                        fac_l.vTipoIvaAdic = fac_l.vProducto.vTipoIvaAdic
                                    Else
                                        If IsNumeric(ivaStr) Then
                                            fac_l.iva = CDec(ivaStr)
                                        End If
                                    End If
                                    Dim esGravadoAdicional As Boolean = False
                                    ' A zero rate whose type is blank or "G" is treated as taxed
                                    ' at the default rate. A zero rate with any other type, such
                                    ' as an exempt one, is kept.
                                    If fac_l.iva = 0 AndAlso (String.IsNullOrWhiteSpace(fac_l.vTipoIvaAdic) OrElse fac_l.vTipoIvaAdic = "G") Then
                                        esGravadoAdicional = True
                                    End If
                                    ' A line tied to a trabajo_precio is always treated as taxed
                                    ' at the default rate.
                                    If fac_l.trabajo_precio_id > 0 Then
                                        esGravadoAdicional = True
                                    End If
                                    ' When the default is not numeric, the rate is left as is and
                                    ' the configured text becomes the tax type instead.
                                    If esGravadoAdicional Then
                                        If IsNumeric(ivaStr) Then
                                            fac_l.iva = CDec(ivaStr)
                                            fac_l.vTipoIvaAdic = "G"
                                        Else
                                            'no esta definido G O E, toma default.
                                            fac_l.vTipoIvaAdic = ivaStr
                                        End If
                                    End If
                                End If
                                ' The deposit and barcode come from the chosen stock entry, not
                                ' from the reservation line.
                                fac_l.deposito_id = ex.deposito_id
                                fac_l.cod_bar = ex.Producto.v_CodigoBarra
                                'quito la existencia de la lista de existencias seleccionadas
                                DialogBlackList.Remove(ex)
                            Else
                                ' A Nothing entry still produces an invoice line below, after the
                                ' message. That line has no product from this entry.
                                MessageBox.Show(String.Format("No se pudo encontrar stock del producto {0}.", rl.Producto.vCodDesc))
                            End If
                            fac_l.descripcion = rl.descripcion
                            ' Unless the parameter is "SI", CInt rounds to the nearest integer
                            ' with halves going to even. For example, 2.5 becomes 2 and 3.5
                            ' becomes 4.
                            If modEntities.cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
                                fac_l.cantidad = CInt(fac_l.cantidad)
                            End If
                            ' A clone is added so the next entry's changes to fac_l do not alter
                            ' lines already added.
                            Factura.lst_FacturaLinea.Add(fac_l.Clone)
                        Next
                    Else
                        ' Service line: the reservation's quantity, price and description are
                        ' copied directly, and this object itself is added.
                        fac_l.cantidad = rl.cantidad
                        fac_l.precio = rl.precio
                        fac_l.descripcion = rl.descripcion
                        ' Same tax condition as for products, but the rate is taken straight from
                        ' the service.
                        If Factura.conciliado = True OrElse tipoComprobanteSeleccionado <> "FACTURA" Then
                            fac_l.iva = rl.Servicio.iva
                        End If
                        Factura.lst_FacturaLinea.Add(fac_l)
                    End If
                    ' fac_l is the object added at 173 only for service lines. For those lines,
                    ' this rounding and the Factura back-reference apply to the added line.
                    If modEntities.cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
                        fac_l.cantidad = CInt(fac_l.cantidad)
                    End If
                    fac_l.Factura = Me.Factura
                End With
            Next

        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns grouped stock quantity rows for one product, limited to the given deposit. The
    ''' product id is wrapped in a one-element list because the filter takes a list of products.
    ''' </summary>
    Private Function getStockPCAgrupado(ByVal prodId As Integer, ByVal depId As Integer) As List(Of modEntities.producto_cantidad)
        Dim st As New List(Of modEntities.producto_cantidad)
        Dim ldepauxStk As New List(Of modEntities.deposito)
        Dim lProdActual As New List(Of Integer)

        lProdActual.Add(prodId)

        st = modEntities.producto_cantidad.FillListByFilter("", "", "", 0, "", False, False, True, depId, True, False, "", lProdActual, "", 0, Nothing, False)

        Return st
    End Function

    ''' <summary>
    ''' Returns the individual stock units of one product in the session branch and the given
    ''' deposit. The "VENTA" argument is passed to the query.
    ''' </summary>
    Private Function getStockPSAgrupado(ByVal prodId As Integer, ByVal depId As Integer) As List(Of modEntities.producto_stk)
        Dim st As New List(Of modEntities.producto_stk)
        Dim lProdActual As New List(Of Integer)

        lProdActual.Add(prodId)
        st = modEntities.producto_stk.FillListByParameters(True, lProdActual, "", modEntities.ClsVariablesSesion.Instancia.Sucursal.id, 0, depId, True, 0, "", False, False, Nothing, "VENTA", 0, 0, Nothing, False, Nothing, True, Nothing, Date.MinValue, Date.MinValue, False, 0, 0D, Nothing, Nothing)

        Return st
    End Function

    ''' <summary>
    ''' Copies a quote into Factura with EstadoFila "U". The quote id goes into np_id_auxiliar and
    ''' the quote number becomes the invoice number. Each quote line becomes one invoice line, and a
    ''' single payment for the total is added at the end. Always returns True.
    ''' </summary>
    Public Function CargarPresupuesto() As Boolean

        With Factura
            .EstadoFila = "U"
            .np_id_auxiliar = Presupuesto.id
            .tipo_factura = "VENTA"
            .nro_factura = Presupuesto.nro_presupuesto
            .observacion = Presupuesto.observaciones
            .Entidad = Presupuesto.Cliente.Entidad
            .entidad_id = Presupuesto.entidad_id
            .Usuario = Presupuesto.Usuario
            .usuario_id = Presupuesto.usuario_id
            .Sucursal = Presupuesto.Sucursal
            .sucursal_id = Presupuesto.Sucursal.id
            .adicionales = Presupuesto.adicionales
            ' The copied adicionales are kept, but foto_id is cleared.
            .setAdicional("foto_id", "")

            .vIdClienteSucAdic = Presupuesto.cliente_sucursal_id
            .vCondicionVentaAdic = Presupuesto.vCondicionVentaAdic

            For Each cp As modEntities.presupuesto_linea In Presupuesto.lstPresupuestoLinea
                Dim fac_l As New modEntities.factura_linea
                With fac_l
                    .np_id_auxiliar = cp.id
                    .producto_id = cp.producto_id
                    .Producto = cp.Producto
                    .cantidad = cp.cantidad
                    .moneda_id = 1
                    .bonificacion = cp.descuento
                    .promocion_linea_id = cp.promocion_linea_id
                    .precio = cp.precio
                    ' Tax precedence: product calculation for the session company, then the
                    ' service rate, then the configured default if it is numeric.
                    If cp.producto_id > 0 Then
                        .iva = cp.Producto.ObtenerIVA(cp.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                    Else
                        If cp.servicio_id > 0 Then
                            .iva = cp.Servicio.iva
                        Else
                            Dim _ivaStr As String = modEntities.cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                            If IsNumeric(_ivaStr) Then
                                .iva = CDec(_ivaStr)
                            End If
                        End If
                    End If
                    .descripcion = cp.descripcion
                    .cod_bar = cp.v_Codigo
                    .promocion_linea_id = cp.promocion_linea_id
                    .adicionales = cp.adicionales
                    .servicio_id = cp.servicio_id
                    .trabajo_precio_id = cp.trabajo_precio_id
                    .contrato_id = cp.contrato_id
                    .Factura = Me.Factura
                    Factura.lst_FacturaLinea.Add(fac_l)

                End With
            Next

            ' Added after all lines so that v_TotalFactura includes them. The whole total is put
            ' on the quote's payment method.
            Dim pg As New modEntities.pago
            pg.importe = .v_TotalFactura
            pg.forma_pago_id = Presupuesto.forma_pago_id
            .lst_Pago.Add(pg)

        End With


        Return True

    End Function

    ''' <summary>
    ''' Builds Factura from Contrato, taking the user from Prefactura. incluirCuota adds a copy of
    ''' every contract service line per installment. For example, 3 services and 2 installments give
    ''' 6 lines. incluirGarantia adds one warranty line.
    ''' </summary>
    Public Function CargarFacturaFromContrato(conciliado As Boolean, incluirGarantia As Boolean, incluirCuota As Boolean, cantCuotasAgregar As Integer)
        With Factura
            .EstadoFila = "N"

            .tipo_factura = "VENTA"
            .observacion = Contrato.observacion
            .Entidad = Contrato.Cliente.Entidad
            .entidad_id = .Entidad.id
            .Cliente = Contrato.Cliente
            .Usuario = Prefactura.Usuario
            .usuario_id = Prefactura.usuario_id
            .Sucursal = modEntities.ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id

            Dim fac_l As New modEntities.factura_linea
            If incluirCuota Then
                ' Zero is treated as one installment. A negative count adds no lines.
                If cantCuotasAgregar = 0 Then
                    cantCuotasAgregar = 1
                End If
                For j As Integer = 1 To cantCuotasAgregar
                    For Each cp As modEntities.contrato_servicio In Contrato.lstContratoServicio
                        fac_l = New modEntities.factura_linea
                        With fac_l
                            .descripcion = cp.descripcion
                            .servicio_id = cp.servicio_id
                            .cantidad = cp.cantidad
                            .bonificacion = cp.bonificacion
                            .promocion_linea_id = cp.promocion_linea_id
                            .precio = cp.importe
                            .iva = cp.iva
                            .contrato_id = cp.contrato_id
                        End With
                        .lst_FacturaLinea.Add(fac_l)
                    Next
                Next
            End If

            If incluirGarantia Then
                Dim servGarantia As New modEntities.servicio
                Dim lstserv As List(Of modEntities.servicio) = modEntities.ClsEnumerados.Instancia.lstServicio
                ' A service with tipo "GARANTIA" must exist, otherwise the call fails before any
                ' warranty line is added.
                If Not lstserv.Exists(Function(x) x.tipo = "GARANTIA") Then
                    Throw New Exception("No existe el Servicio GARANTÍA.")
                End If
                Dim lstServFiltradaPorMasDeUnGarantia As List(Of modEntities.servicio) = modEntities.ClsEnumerados.Instancia.lstServicio
                ' With several warranty services the user must choose one, and cancelling throws.
                ' With exactly one, it is taken directly.
                If lstServFiltradaPorMasDeUnGarantia.FindAll(Function(x) x.tipo = "GARANTIA").Count > 1 Then
                    Dim lstDialogServGarantia As New List(Of modEntities.servicio)
                    lstDialogServGarantia = modEntities.ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.tipo = "GARANTIA").ToList

                    Dim dlg As New modFunciones.FrmIngresar("Ingrese el servicio Garantía.", "Servicio", lstDialogServGarantia, "id", "descripcion", "")
                    If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                        servGarantia = CType(dlg.Tag, modEntities.servicio)
                    Else
                        Throw New Exception("Debe seleccionar un Servicio.")
                    End If
                Else
                    servGarantia = modEntities.ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.tipo = "GARANTIA")
                End If

                fac_l = New modEntities.factura_linea
                With fac_l
                    .servicio_id = servGarantia.id
                    .Servicio = servGarantia
                    .descripcion = servGarantia.descripcion
                    .cantidad = 1
                    ' The warranty price is the sum of one installment of the contract services,
                    ' whatever cantCuotasAgregar is. For example, services of 100 and 50 give a
                    ' price of 150 with quantity 1.
                    .precio = Contrato.lstContratoServicio.Sum(Function(x) x.importe)
                    .iva = servGarantia.iva
                    .contrato_id = Contrato.id

                End With
                .lst_FacturaLinea.Add(fac_l)

            End If

        End With

        Return True

    End Function
    ''' <summary>
    ''' For a prefactura line using the deposit (seña) service, the client's advances are loaded and
    ''' the matching advance line is found by service and anticipo id. The prefactura line's origin
    ''' invoice line is returned with that advance's ledger entry attached. Any other case returns a
    ''' new empty factura_linea.
    ''' </summary>
    Public Function getLineaSeniaUsada(pl As modEntities.prefactura_linea) As modEntities.factura_linea
        ' And evaluates both sides, so ServicioSenia is read even when the line has no service.
        If pl.servicio_id > 0 And ServicioSenia.id = pl.servicio_id Then
            Dim cAnt As New modEntities.ClsAnticipos(modEntities.ClsVariablesSesion.Instancia)
            cAnt.Cliente = pl.Prefactura.Cliente
            cAnt.CargarAnticipos(Nothing, Nothing)

            Dim fac_l As modEntities.factura_linea = cAnt.lst_FacturaLinea.Find(Function(x) x.servicio_id = pl.servicio_id AndAlso x.id = pl.v_Anticipo_Id)
            If pl.vFacturaLineaOrigen.id > 0 Then
                ' If no matching advance is found, the origin line is still returned, without its
                ' ledger entry updated.
                If fac_l IsNot Nothing Then
                    pl.vFacturaLineaOrigen.v_LibroDiario = fac_l.v_LibroDiario
                End If

                Return pl.vFacturaLineaOrigen
            End If
        End If
        Return New modEntities.factura_linea
    End Function

    ''' <summary>
    ''' Validates every line of Factura and throws on the first one that cannot be invoiced. For a
    ''' return-type credit note, each credited line must still be returnable. For a sale, a deposit
    ''' line must not have been returned already.
    ''' </summary>
    Public Sub LineasDisponiblesParaFacturar()

        With Factura
            For Each fl As modEntities.factura_linea In .lst_FacturaLinea
                If .tipo_factura = "NOTA DE CREDITO" AndAlso .vEsDevolucion Then
                    ' AndAlso ensures fl.CredDeb is only read for return credit notes.
                    If Not LineaDisponibleParaDevolucion(fl.CredDeb.Factura_linea, False, False, True) Then
                        Throw New Exception("No está disponible para devolución la línea: " & fl.descripcion)
                    End If
                ElseIf .tipo_factura = "VENTA" Then
                    'Si el servicio es seña
                    If fl.servicio_id > 0 AndAlso fl.servicio_id = ServicioSenia.id AndAlso EsSeniaNoDisponible(fl, False, fl.Factura.sucursal_id) Then
                        Throw New Exception("Se ha efectuado la devolución de: " & fl.descripcion)
                    End If

                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns the given unit if it is in stock in DepositoOriginal and not blacklisted. Otherwise
    ''' it searches that deposit for another unit of the same product. The availability check
    ''' matches blacklist entries by producto_stk_id, while the search excludes them by id.
    ''' </summary>
    Public Function CargarProductoEnStock(ProductoStk As modEntities.producto_stk, DepositoOriginal As modEntities.deposito, blacklist As List(Of modEntities.producto_stk)) As modEntities.producto_stk
        If ProductoStk.isStock(DepositoOriginal) AndAlso blacklist.Where(Function(b) b.producto_stk_id = ProductoStk.producto_stk_id).Count = 0 Then
            Return ProductoStk
        Else
            Return modEntities.producto_stk.BuscarProductoEnStockDeposito(ProductoStk.producto_id, DepositoOriginal.id, blacklist.Select(Function(b) b.id).Distinct.ToList)
        End If
    End Function

End Class
