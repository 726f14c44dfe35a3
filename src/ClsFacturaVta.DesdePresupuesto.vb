' Builds the sale invoice held in Factura from the quote held in Presupuesto. Header fields are
' copied, quote lines are merged into invoice lines, and one payment for the resulting total is
' attached. Product lines are matched against stock in the branch's sales deposit, either
' automatically or through a stock-selection dialog that the user can cancel. Service and work
' lines are copied directly. Option Compare Text makes the string equality tests below ("FACTURA",
' "SI", "CTA CTE") case-insensitive, though not String.Contains. The payment is created only after
' every line is added, because its amount is read from the invoice total.
Option Compare Text

Imports modWebServices.ServicioAFIP
Imports modStock
Imports modWebServices.ServicioECOM
Imports modEntities
Imports modEntities.ClsMain
Imports modEntities.ClsEnumerados
Imports modEntities.ClsUtiles
Imports modEntities.ClsPaths

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Methods"

    ''' <summary>
    ''' Carga un presupuesto sobre el objeto interno "Factura"
    ''' </summary>
    ''' <param name="conciliado">indica si la factura queda conciliada</param>
    ''' <param name="tipoComprobanteSeleccionado">tipo de comprobante elegido</param>
    ''' <returns>True</returns>
    Public Overridable Function CargarPreFacturaFromPresupuesto(Optional conciliado As Boolean? = Nothing, Optional tipoComprobanteSeleccionado As String = "") As Boolean
        With Factura
            .EstadoFila = "N"
            .tipo_factura = "VENTA"
            .observacion = Presupuesto.observaciones
            ' An entity already set on the invoice is kept. A zero id, or the final consumer that a
            ' new sale starts with, is filled from the quote's customer.
            If .entidad_id = 0 OrElse .entidad_id = GetClienteDefectoId() Then
                .Entidad = Presupuesto.Cliente.Entidad
                .entidad_id = Presupuesto.entidad_id
            End If

            .Usuario = Presupuesto.Usuario
            .usuario_id = Presupuesto.usuario_id
            ' When the caller passes no value, the invoice keeps whatever conciliado it already
            ' had.
            If conciliado.HasValue Then .conciliado = conciliado.Value

            ' The branch comes from the current session, not from the quote.
            .Sucursal = modEntities.ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
            .adicionales = Presupuesto.adicionales
            .vIdClienteSucAdic = Presupuesto.cliente_sucursal_id
            .vCondicionVentaAdic = Presupuesto.vCondicionVentaAdic

            ' Stock entries chosen for the current group. The list is declared outside the loop,
            ' so it is emptied again by the removals further down or replaced wholesale by a
            ' dialog result.
            Dim r_ExistProd As New List(Of npProductoExistencia)

            ' Quote lines that agree on all eight keys become one invoice line with their
            ' quantities summed. For example, two lines for product 5 at the same price and
            ' discount, with 2 and 3 units, give one group needing 5. Fields outside the key, such
            ' as adicionales, promotion line and Producto, are taken from the group's first line.
            For Each _plin In (From p In Presupuesto.lstPresupuestoLinea
                               Group By p.producto_id, p.trabajo_precio_id, p.servicio_id, PromLinId = p.GroupPromLinId, p.descripcion, p.precio, p.descuento, p.contrato_id
                               Into Group).ToList()

                ' Set whenever stock cannot be resolved automatically, which makes the user pick
                ' it in the dialog.
                Dim contratado As Boolean = False
                Dim _flin As New factura_linea

                With _flin
                    .EstadoFila = "N"
                    .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    .servicio_id = _plin.servicio_id
                    .trabajo_precio_id = _plin.trabajo_precio_id
                    .contrato_id = _plin.contrato_id
                    .adicionales = _plin.Group.First.adicionales

                    ' Lines with a product go through stock matching. Service and work lines take
                    ' the Else branch and are copied as they are.
                    If _plin.producto_id > 0 Then
                        Dim _clprov As String = _plin.Group.First().Producto.descripcion
                        Dim flagProductoBlockDirecto As Boolean = False
                        Dim permitirVentasStock As Boolean = cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK
                        Dim _blackList = npProductoExistencia.GetBlackList(Factura)

                        ' The price list comes from the first quote line that has a product, not
                        ' necessarily this group. Find cannot miss here, since the current group
                        ' has a product. An empty value becomes 0.
                        Dim _listaPrecio = Presupuesto.lstPresupuestoLinea.Find(Function(x) x.producto_id > 0).getAdicional("lista_precio_id")
                        If _listaPrecio = "" Then _listaPrecio = 0

                        ' Automatic matching is attempted only when exactly one of the branch's
                        ' deposits has a sector type containing "VENTA". With none or several, the
                        ' dialog is used.
                        Dim _dks As List(Of modEntities.deposito) = ClsEnumerados.Instancia.lst_DepositoSucursal.FindAll(Function(x) x.vSectorTipo.Contains("VENTA"))

                        If _dks.Count = 1 Then
                            'si esta configurado facturar con stock negativo
                            If cfg_Configuracion.Param_FACTURAR_CON_STOCK_NEGATIVO AndAlso Not _plin.Group.First.Producto.es_producto_stk Then 'if es configuracion
                                ' With negative-stock invoicing on, availability is not compared.
                                ' Every grouped stock entry returned is given the group's whole
                                ' quantity. If none are returned, this group adds no invoice line.
                                Dim _pcantS As List(Of modEntities.producto_cantidad) = getStockPCAgrupado(_plin.producto_id, _dks.First().id)
                                For Each ss In _pcantS
                                    ss.cantidad = _plin.Group.Sum(Function(x) x.cantidad)
                                    r_ExistProd.Add(New npProductoExistencia(ss))
                                Next
                            Else
                                If Not (_plin.Group.First.Producto.es_producto_stk) Then
                                    'traer stock de facturas anteriores
                                    Dim _pcant As List(Of modEntities.producto_cantidad) = getStockPCAgrupado(_plin.producto_id, _dks.First().id)

                                    ' Automatic only when grouped stock covers the need. For
                                    ' example, 4 in stock against 5 needed sends the group to the
                                    ' dialog.
                                    If _pcant.Sum(Function(x) x.cantidad) >= _plin.Group.Sum(Function(x) x.cantidad) Then
                                        'traer stock de faturas anteriores
                                        For Each ss In _pcant
                                            ss.cantidad = _plin.Group.Sum(Function(x) x.cantidad)
                                            r_ExistProd.Add(New npProductoExistencia(ss))
                                        Next
                                    Else
                                        contratado = True
                                    End If
                                ElseIf _plin.Group.First.Producto.es_producto_stk Then
                                    ' Serialized products are tracked per unit.
                                    Dim _pstks As List(Of modEntities.producto_stk) = producto_stk.BuscarStockEnDepositos(_plin.producto_id, _dks.Select(Function(d) d.id).ToList(), 0)

                                    ' Units whose serial number is already on an invoice line are
                                    ' not counted as available.
                                    Dim _cantTotal As Integer = _pstks.FindAll(Function(x) Not Factura.lst_FacturaLinea.Exists(Function(y) y.Producto_stk.serie = x.serie)).Sum(Function(x) x.cantidad)
                                    Dim _cantNedded As Decimal = _plin.Group.Sum(Function(x) x.cantidad)

                                    If _cantTotal >= _cantNedded Then
                                        Dim _tImp As Decimal = _cantNedded

                                        ' One unit per iteration. Because the loop variable is a
                                        ' Decimal, a need of 2.5 runs for i = 1 and 2 only.
                                        For i As Decimal = 1 To _tImp
                                            Dim eNew As New producto_stk
                                            ' Invoice lines are not added until later, so the
                                            ' serial-number check alone would return the same unit
                                            ' each time. Removing it from _pstks below makes the
                                            ' next Find return a different unit.
                                            eNew = _pstks.Find(Function(x) Not Factura.lst_FacturaLinea.Exists(Function(y) y.Producto_stk.serie = x.serie))
                                            r_ExistProd.Add(New npProductoExistencia(eNew, 1))
                                            _pstks.Remove(eNew) 'lo remueve de la lista para no contarlo nuevamente
                                        Next i
                                    Else
                                        contratado = True
                                    End If
                                End If 'es producto stock
                            End If
                        Else
                            contratado = True
                        End If

                        If contratado Then
                            ' The dialog receives the product's barcode, the group's total
                            ' quantity and the price list. Cancelling skips this group entirely
                            ' and adds no line for it.
                            Dim _dg As New DlgProductoExistencias(_blackList, True, _plin.Group.First.Producto.cod_bar, True, Nothing, True, flagProductoBlockDirecto, True, permitirVentasStock, False, _plin.Group.Sum(Function(x) x.cantidad), Nothing, False, False, Nothing, _listaPrecio, True, False, "", False)
                            _dg.MdiParent = Nothing
                            If _dg.ShowDialog() <> DialogResult.OK Then
                                Continue For
                            End If
                            ' The entries selected in the dialog replace the list.
                            r_ExistProd = _dg.Tag
                        End If

                        ' The discount is split across unit lines for serialized products. For
                        ' example, a first quote line of 3 units with discount 30 gives 10 per
                        ' unit line. For other products the divisor is reset to 1 and the whole
                        ' discount is kept.
                        Dim mult As Decimal = _plin.Group.First.cantidad

                        ' Iterates over a copy because each processed entry is removed from
                        ' r_ExistProd inside the loop.
                        For Each pe As modEntities.npProductoExistencia In (From e In r_ExistProd Select e).ToList()
                            If Not _plin.Group.First.Producto.es_producto_stk Then
                                mult = 1
                            End If

                            .bonificacion = _plin.Group.First.descuento / mult
                            .promocion_linea_id = _plin.Group.First.promocion_linea_id

                            .precio = _plin.Group.First.precio

                            With pe
                                If pe IsNot Nothing Then
                                    _flin.Producto = .Producto
                                    'AGREGADA SERV 160617
                                    If .cantidad = 0 Then 'NOPASET
                                        _flin.producto_id = .producto_id
                                        _flin.Producto.listaPrecioId = Me.Prefactura.Cliente.lista_precio_id
                                        _flin.cantidad = .cantidad
                                        _flin.cantidad = _plin.Group.Sum(Function(x) x.cantidad)
                                    ' A serialized unit always yields a line of quantity 1.
                                    ElseIf .producto_stk_id > 0 Then
                                        _flin.producto_stk_id = .producto_stk_id
                                        _flin.Producto_stk = .ProductoStk
                                        _flin.Producto_stk.Producto.listaPrecioId = Me.Prefactura.Cliente.lista_precio_id
                                        _flin.cantidad = 1

                                    Else 'si el producto no existe en stock
                                        _flin.producto_id = .producto_id
                                        _flin.Producto.listaPrecioId = Me.Prefactura.Cliente.lista_precio_id
                                        _flin.cantidad = .cantidad
                                        If .cantidad = 0 Then
                                            _flin.cantidad = _plin.Group.Sum(Function(x) x.cantidad)
                                        End If
                                    End If
                                    _flin.deposito_id = .deposito_id
                                    _flin.cod_bar = .Producto.v_CodigoBarra

                                    ' Nullable conciliado counts as true only when it holds True.
                                    ' IVA is therefore set when the invoice is reconciled or when
                                    ' the chosen document type is anything other than "FACTURA".
                                    If conciliado OrElse tipoComprobanteSeleccionado <> "FACTURA" Then
                                        Dim _ivaporDefecto As Decimal = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                                        If _flin.Producto.id > 0 Then
                                            ' The product's tax is computed only from its
                                            ' calculation rows for the session's company.
                                            _flin.iva = _flin.Producto.ObtenerIVA(_flin.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                                        Else
                                            ' Products without an id fall back to the configured
                                            ' default sale IVA.
                                            If IsNumeric(_ivaporDefecto) Then
                                                _flin.iva = _ivaporDefecto
                                            End If
                                        End If
                                    End If

                                    ' Emptying the shared list stops these entries from carrying
                                    ' over into the next group.
                                    r_ExistProd.Remove(pe)
                                Else
                                    MessageBox.Show(String.Format("No se pudo encontrar stock del producto {0}.", _plin.Group.First.Producto.vCodDesc))
                                End If
                            End With

                            _flin.descripcion = _plin.Group.First.descripcion
                            ' Without decimal quantities, Convert.ToInt32 rounds half to even: 2.5
                            ' becomes 2 and 3.5 becomes 4.
                            If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
                                _flin.cantidad = System.Convert.ToInt32(_flin.cantidad)
                            End If
                            _flin.Factura = Factura
                            ' The same _flin object is reused for every unit in the loop, so each
                            ' added line must be a separate copy.
                            Factura.lst_FacturaLinea.Add(_flin.Clone) 'se clona, porque si no la lista guarda la misma referencia de _flin y falla al actualizar
                        Next
                    Else
                        .cantidad = _plin.Group.Sum(Function(x) x.cantidad)
                        .precio = _plin.Group.First.precio
                        .descripcion = _plin.Group.First.descripcion
                        .bonificacion = _plin.Group.First.descuento
                        .promocion_linea_id = _plin.Group.First.promocion_linea_id

                        ' Work-priced lines use the work number as their barcode.
                        If .trabajo_precio_id > 0 Then
                            .cod_bar = .TrabajoPrecio.nro_trabajo
                        End If

                        ' Non-product lines are added by reference, so the rounding and Factura
                        ' assignment just below still reach the line in the list.
                        Factura.lst_FacturaLinea.Add(_flin)
                    End If
                    If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
                        .cantidad = System.Convert.ToInt32(.cantidad)
                    End If
                    .Factura = Factura
                End With
            Next

            Dim Pago As New pago
            With Pago
                ' The invoice total is read here, after every line has been added, so the payment
                ' covers all of them.
                .importe = Factura.v_TotalFactura
                .forma_pago_id = Me.Presupuesto.forma_pago_id
                .Factura = Factura
            End With
            .lst_Pago.Add(Pago)

            ' Only current-account payments get instalments and a due date. Other payment forms
            ' keep just amount and method.
            If Pago.Forma_pago.tipo = "CTA CTE" Then
                Dim _matchPlanesFinac = modEntities.ClsEnumerados.Instancia.lst_PlanesFinanciacion.FindAll(Function(x) x.id = Presupuesto.plan_financiacion_id)
                ' Instalments, interest and the due date come from the quote's financing plan when
                ' exactly one matches.
                If _matchPlanesFinac.Count = 1 Then
                    With _matchPlanesFinac.First
                        Pago.PagoCtaCte.cuotas = .cuota
                        Pago.recargo = .interes
                        Pago.PagoCtaCte.Pago = Pago
                        Dim fecha As Date = .CalcularVencimiento(Date.MinValue)
                        Pago.PagoCtaCte.vencimiento = fecha
                    End With
                Else
                    ' Otherwise one instalment due in a month, as a current-account payment proposes:
                    ' a test invoice does not ask for them before its entry is posted.
                    Pago.PagoCtaCte.cuotas = 1
                    Pago.PagoCtaCte.Pago = Pago
                    Pago.PagoCtaCte.vencimiento = ClsVariablesSesion.Instancia.FechaHoy.AddMonths(1)
                End If
            End If
        End With
        ' Always returns True. Groups skipped through a cancelled dialog leave no trace in the
        ' result.
        Return True
    End Function

#End Region

End Class
