' Turns the prefactura held in the Prefactura member into a new sale invoice stored in _Factura.
' It copies the header fields, then builds one invoice line from each prefactura line. For each
' line it works out the IVA and suntuario rates, and it treats seña lines specially. Last, it
' rebuilds each prefactura payment with its card, cheque, current-account, bank-account, retention
' and vale details. With Option Compare Text, literal string comparisons here such as tipo_factura
' = "NOTA DE CREDITO" ignore case.
Option Compare Text

Imports modEntities
Imports modEntidad
Imports modFiscal
Imports modPermisos
Imports modEstilos

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Works only through side effects: it overwrites _Factura and has no Return statement.
    ''' Prefactura must already be loaded with Entidad, Comunicacion_linea and its line and payment
    ''' lists, because they are dereferenced without checks.
    ''' </summary>
    Public Function CargarFacturaFromPrefacturaBasico()
        ' Every call discards any previously built invoice and starts from a fresh factura.
        _Factura = New factura
        With _Factura
            ' An empty prefactura type falls back to "VENTA", so every built invoice has a type.
            If Prefactura.tipo_factura <> "" Then
                .tipo_factura = Prefactura.tipo_factura
            Else
                .tipo_factura = "VENTA"
            End If
            .observacion = Prefactura.observaciones
            .Entidad = Prefactura.Entidad
            .entidad_id = .Entidad.id
            .Prefactura = Prefactura
            .prefactura_id = Prefactura.id
            .Usuario = Prefactura.Usuario
            .usuario_id = Prefactura.usuario_id
            ' Only the communication id and object are copied into the Comunicacion_linea instance
            ' that the new factura already holds; the line itself is not replaced.
            .Comunicacion_linea.comunicacion_id = Prefactura.Comunicacion_linea.comunicacion_id
            .Comunicacion_linea.Comunicacion = Prefactura.Comunicacion_linea.Comunicacion
            .conciliado = Prefactura.conciliado
            .Sucursal = Prefactura.Sucursal
            .sucursal_id = Prefactura.sucursal_id
            .ticket_proforma = Prefactura.ticket_proforma
            .adicionales = Prefactura.adicionales
            .vIdClienteSucAdic = Prefactura.vIdClienteSucAdic
            .vCondicionVentaAdic = Prefactura.vCondicionVentaAdic
            ' The invoice number is taken from the prefactura number, not assigned here.
            .nro_factura = Prefactura.nro_prefactura
            .fecha = Prefactura.fecha
            ' Not every prefactura line becomes an invoice line: seña lines may be skipped or
            ' turned into payments further down.
            For Each PreFacturaLinea As prefactura_linea In Prefactura.lst_PrefacturaLinea
                Dim FacturaLinea As New factura_linea
                With FacturaLinea
                    .Factura = Factura

                    .adicionales = PreFacturaLinea.adicionales
                    .suntuario = PreFacturaLinea.suntuario
                    .prefactura_linea_id = PreFacturaLinea.id

                    .deposito_id = PreFacturaLinea.deposito_id
                    .cod_bar = PreFacturaLinea.cod_bar
                    .Producto_stk = PreFacturaLinea.Producto_stk
                    .producto_stk_id = PreFacturaLinea.producto_stk_id

                    .producto_id = PreFacturaLinea.producto_id
                    .servicio_id = PreFacturaLinea.servicio_id
                    .gasto_tipo_id = PreFacturaLinea.gasto_tipo_id
                    .promocion_linea_id = PreFacturaLinea.promocion_linea_id
                    .orden_id = PreFacturaLinea.orden_id

                    .precio = PreFacturaLinea.precio
                    ' Currency is forced to pesos whatever the prefactura line used.
                    .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    .cantidad = PreFacturaLinea.cantidad
                    .descripcion = PreFacturaLinea.descripcion
                    .bonificacion = PreFacturaLinea.bonificacion
                    .interes = PreFacturaLinea.interes
                    .cod_bar = PreFacturaLinea.cod_bar
                    .contrato_id = PreFacturaLinea.contrato_id
                    .trabajo_precio_id = PreFacturaLinea.trabajo_precio_id

                    ' The line id is set to the prefactura line id, the same value stored in
                    ' prefactura_linea_id.
                    .id = PreFacturaLinea.id
                    ' The cheque link comes from the line's "cheque_id" adicional. Only numeric
                    ' values above zero link a cheque, and the Cheque object is cleared so that
                    ' only the id identifies it.
                    Dim vIDCheque As String = PreFacturaLinea.getAdicional("cheque_id")
                    If IsNumeric(vIDCheque) Then
                        If vIDCheque > 0 Then
                            .Cheque_Movimiento.cheque_id = vIDCheque
                            .Cheque_Movimiento.Cheque = Nothing
                        End If
                    End If

                    ' Tax rates are resolved only for conciliado prefacturas; otherwise both rates
                    ' end up zero.
                    If Prefactura.conciliado Then
                        ' A line that comes from an earlier invoice line reuses that line's IVA
                        ' and suntuario.
                        If PreFacturaLinea.vFacturaLineaOrigen.id > 0 Then
                            .iva = PreFacturaLinea.vFacturaLineaOrigen.iva
                            .suntuario = PreFacturaLinea.vFacturaLineaOrigen.suntuario
                        Else
                            ' Priority chain for IVA: a company IVA calculation with no supplier
                            ' on the stock product, then the stock product's iva, then the line's
                            ' own iva, then the service's iva, then the product or configured
                            ' default. For example, a stock iva of 0 and a prefactura iva of 21
                            ' gives 21.
                            If .Producto_stk.lstProductoCalculo.Exists(
                                    Function(x)
                                        Return x.proveedor_id = 0 And
                                                                x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id And
                                                                x.Tipo_producto_calculo.tipo.ToUpper = "IVA"
                                    End Function) Then
                                ' Only calculations for the session company are passed, so other
                                ' companies' rates cannot apply.
                                .iva = .Producto_stk.ObtenerIVA(.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                            ElseIf PreFacturaLinea.producto_stk_id > 0 AndAlso PreFacturaLinea.Producto_stk.iva > 0 Then
                                .iva = PreFacturaLinea.Producto_stk.iva
                                .suntuario = PreFacturaLinea.suntuario
                            ElseIf PreFacturaLinea.iva <> 0 Then
                                .iva = PreFacturaLinea.iva
                            ElseIf .servicio_id > 0 AndAlso .Servicio.iva > 0 Then
                                .iva = .Servicio.iva
                            Else
                                ' Cheque lines skip the default, so their iva stays as the new
                                ' factura_linea initialized it.
                                If .Cheque_Movimiento.cheque_id <= 0 Then

                                    Dim vIVAPorDefecto As Decimal = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                                    ' A plain product with an id uses its own calculations in
                                    ' preference to the configured default.
                                    If .Producto.id > 0 Then
                                        .iva = .Producto.ObtenerIVA(.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                                    ElseIf IsNumeric(vIVAPorDefecto) Then
                                        .iva = vIVAPorDefecto
                                    End If
                                End If
                            End If
                        End If

                        ' This runs after the IVA chain, even for lines with an origin, so a
                        ' company SUNTUARIO calculation overrides a suntuario copied from the
                        ' origin line.
                        If .Producto_stk.lstProductoCalculo.Exists(
                                Function(x)
                                    Return x.proveedor_id = 0 And
                                                            x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id And
                                                            x.Tipo_producto_calculo.tipo.ToUpper = "SUNTUARIO"
                                End Function) Then
                            .suntuario = .Producto_stk.ObtenerSUNTUARIO(.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                        End If
                    Else
                        .iva = 0
                        .suntuario = 0
                    End If

                    ' Applies to lines that use the configured seña service and are reported as
                    ' already used. Because And does not short-circuit, EsSeniaUtilizada is called
                    ' even when servicio_id is 0.
                    If .servicio_id > 0 And .servicio_id = ServicioSenia.id And EsSeniaUtilizada(FacturaLinea) Then
                        ' A clone is used so the adjustments below do not alter the origin invoice
                        ' line.
                        Dim vDetalleSenia As factura_linea = PreFacturaLinea.vFacturaLineaOrigen.Clone()

                        ' Xor overwrites the clone's price and bonificación when the invoice is a
                        ' credit note with a non-positive origin price, or any other type with a
                        ' positive one. For example, VENTA with an origin price of 100 gives False
                        ' Xor True, so it is overwritten; a credit note with 100 keeps the
                        ' original.
                        If Factura.tipo_factura = "NOTA DE CREDITO" Xor vDetalleSenia.precio > 0 Then
                            vDetalleSenia.precio = .precio
                            vDetalleSenia.bonificacion = .bonificacion
                        End If

                        ' An unavailable seña drops the line entirely: it is added neither as a
                        ' line nor as a payment.
                        If EsSeniaNoDisponible(vDetalleSenia, False, vDetalleSenia.Factura.sucursal_id) Then
                            Continue For
                        End If

                        Dim vLineaFacturaSeniaUsada = getLineaSeniaUsada(PreFacturaLinea)

                        ' When the seña's usage line is already saved, this line takes that line's
                        ' ledger entry and points its Factura at that other invoice.
                        If vLineaFacturaSeniaUsada IsNot Nothing Then
                            If vLineaFacturaSeniaUsada.id > 0 Then
                                .v_LibroDiario = vLineaFacturaSeniaUsada.v_LibroDiario
                                .Factura = vLineaFacturaSeniaUsada.Factura
                            End If
                        End If

                        ' A conciliado invoice consuming a seña from a non-conciliado invoice
                        ' records it as a payment instead of a line. The price is made positive
                        ' first, so -500 becomes 500 before NotaCreditoDeAnticipo builds the
                        ' payment.
                        If _Factura.conciliado And vLineaFacturaSeniaUsada IsNot Nothing Then
                            If Not vLineaFacturaSeniaUsada.Factura.conciliado Then
                                If .precio < 0 Then
                                    .precio *= -1
                                End If
                                _Factura.lst_Pago.Add(NotaCreditoDeAnticipo(FacturaLinea))
                            Else

                                _Factura.lst_FacturaLinea.Add(FacturaLinea)
                            End If
                        Else
                            _Factura.lst_FacturaLinea.Add(FacturaLinea)
                        End If
                    Else
                        _Factura.lst_FacturaLinea.Add(FacturaLinea)
                    End If
                End With
            Next

            ' Each prefactura payment becomes one pago. It is linked to and added to _Factura
            ' before its detail objects are filled in, which works because the list holds the same
            ' object.
            For Each pPreFacturaPago As prefactura_pago In Prefactura.lst_PrefacturaPago

                Dim vPago As New pago
                With vPago
                    .importe = pPreFacturaPago.importe
                    .forma_pago_id = pPreFacturaPago.forma_pago_id
                    .deposito = pPreFacturaPago.deposito
                    .recargo = pPreFacturaPago.recargo
                    .anulado = pPreFacturaPago.anulado
                    .vuelto = pPreFacturaPago.vuelto
                    .Factura = _Factura
                    ' recargo is assigned a second time with the same value, so the result does
                    ' not change.
                    .recargo = pPreFacturaPago.recargo
                    _Factura.lst_Pago.Add(vPago)
                    ' Each detail type is filled independently whenever its prefactura counterpart
                    ' exists, so one payment can carry several detail kinds.
                    If pPreFacturaPago.PrePagoTarjeta.id > 0 Then
                        With vPago.PagoTarjeta
                            .cuotas = pPreFacturaPago.PrePagoTarjeta.cuotas
                            .cupon = pPreFacturaPago.PrePagoTarjeta.cupon
                            .lote = pPreFacturaPago.PrePagoTarjeta.lote
                            .fecha = pPreFacturaPago.PrePagoTarjeta.fecha
                            .vencimiento = pPreFacturaPago.PrePagoTarjeta.vencimiento
                            .controlado = pPreFacturaPago.PrePagoTarjeta.controlado
                            .porcentaje_comercio = pPreFacturaPago.PrePagoTarjeta.porcentaje_comercio
                            .porcentaje_banco = pPreFacturaPago.PrePagoTarjeta.porcentaje_banco
                            .porcentaje_tarjeta = pPreFacturaPago.PrePagoTarjeta.porcentaje_tarjeta
                            .tope_cliente = pPreFacturaPago.PrePagoTarjeta.tope_cliente
                            .lote_id = pPreFacturaPago.PrePagoTarjeta.lote_id
                            .tarjeta_cobro_id = pPreFacturaPago.PrePagoTarjeta.tarjeta_cobro_id
                            .tarjeta_banco_id = pPreFacturaPago.PrePagoTarjeta.tarjeta_banco_id
                            .tarjeta_promocion_id = pPreFacturaPago.PrePagoTarjeta.tarjeta_promocion_id
                            .adicionales = pPreFacturaPago.PrePagoTarjeta.adicionales
                            .Pago = vPago
                        End With
                    End If


                    ' Only the cheque data is copied; unlike the other details, no back-reference
                    ' to vPago is set here.
                    If pPreFacturaPago.PreCheque.id > 0 Then
                        With vPago.ChequeMovimiento.Cheque
                            .importe = pPreFacturaPago.PreCheque.importe
                            .banco = pPreFacturaPago.PreCheque.banco
                            .fecha_emision = pPreFacturaPago.PreCheque.fecha_emision
                            .nro_cheque = pPreFacturaPago.PreCheque.nro_cheque
                            .pertenece = pPreFacturaPago.PreCheque.pertenece
                            .vencimiento = pPreFacturaPago.PreCheque.vencimiento
                        End With
                    End If


                    ' Current-account detail exists when the prefactura record has an id. Its
                    ' pago_id holds the prefactura payment's id, because the new pago has none
                    ' yet.
                    If pPreFacturaPago.PrepagoCtacte.id > 0 Then
                        With vPago.PagoCtaCte
                            .cuotas = pPreFacturaPago.PrepagoCtacte.cuotas
                            .vencimiento = pPreFacturaPago.PrepagoCtacte.vencimiento
                            .pago_id = pPreFacturaPago.id
                            .Pago = vPago
                        End With
                    End If


                    ' Bank-account detail follows the same rule as the current-account detail, and
                    ' pago_id again comes from the prefactura payment.
                    If pPreFacturaPago.PrepagoCuenta.id > 0 Then
                        With vPago.PagoCuenta
                            .banco_sucursal_cuenta_id = pPreFacturaPago.PrepagoCuenta.banco_sucursal_cuenta_id
                            .fechahora = pPreFacturaPago.PrepagoCuenta.fechahora
                            .nro_referencia = pPreFacturaPago.PrepagoCuenta.nro_referencia
                            .pago_id = pPreFacturaPago.id
                            .Pago = vPago
                        End With
                    End If


                    ' The presence of a retention is judged by retencion_id rather than the
                    ' record's own id.
                    If pPreFacturaPago.PrepagoRetencion.retencion_id > 0 Then
                        With vPago.PagoRetencion
                            .fecha = pPreFacturaPago.PrepagoRetencion.fecha
                            .importe_neto = pPreFacturaPago.PrepagoRetencion.importe_neto
                            .importe_retenido = pPreFacturaPago.PrepagoRetencion.importe_retenido
                            .nro_retencion = pPreFacturaPago.PrepagoRetencion.nro_retencion
                            .retencion_id = pPreFacturaPago.PrepagoRetencion.retencion_id
                            .pago_id = pPreFacturaPago.id
                            .Pago = vPago
                        End With
                    End If


                    ' The presence of a vale is judged by its entidad_id, so a vale without an
                    ' entity is ignored.
                    If pPreFacturaPago.PrepagoVale.entidad_id > 0 Then
                        With vPago.PagoVale
                            .cuotas = pPreFacturaPago.PrepagoVale.cuotas
                            .entidad_id = pPreFacturaPago.PrepagoVale.entidad_id
                            .pago_id = pPreFacturaPago.id
                            .Pago = vPago

                            ' Each vale installment is copied in prefactura order and points at
                            ' the prefactura vale's id through pago_vale_id.
                            For Each pPreFacturaPagoLinea As prepago_vale_linea In pPreFacturaPago.PrepagoVale.lstPrepagoValeLinea
                                Dim vPagoVale = New pago_vale_linea
                                With vPagoVale
                                    .cobrado = pPreFacturaPagoLinea.cobrado
                                    .cuota = pPreFacturaPagoLinea.cuota
                                    .importe = pPreFacturaPagoLinea.importe
                                    .nro_comprobante = pPreFacturaPagoLinea.nro_comprobante
                                    .vencimiento = pPreFacturaPagoLinea.vencimiento
                                    .pago_vale_id = pPreFacturaPago.PrepagoVale.id
                                    vPago.PagoVale.lstPagoValeLinea.Add(vPagoVale)
                                    ' The back-reference is set after the line is added; both
                                    ' refer to the same object, so the order has no effect.
                                    .Pago_vale = vPago.PagoVale
                                End With
                            Next
                        End With
                    End If

                End With
            Next
        End With

    End Function


End Class
