' Builds a new sales invoice in the Factura field from the prefactura already loaded in
' Prefactura. It copies the header, then turns each prefactura line into an invoice line, working
' out IVA and suntuario only when the prefactura is conciliado, and it also handles lines that
' apply a seña. It ends by copying the payments with their card, cheque, current-account,
' bank-account, retention and voucher details. Option Compare Text makes the string tests, such as
' tipo_factura = "NOTA DE CREDITO", ignore case.
Option Compare Text
Imports modEntities.ClsConstantes
Imports modProduccion.ClsProduccion
Imports modEntities.Helper

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

#Region "Classvars"

    ''' <summary>
    ''' Replaces whatever Factura held before. The function sets no return value, so callers read
    ''' the result from Factura. Prefactura, with its Entidad, Comunicacion_linea and line and
    ''' payment lists, must be loaded before the call.
    ''' </summary>
    Public Function CargarFacturaFromPrefacturaBasico()
        Factura = New modEntities.factura
        With Factura
            ' An empty tipo_factura falls back to "VENTA". The seña logic further down compares
            ' against this final value.
            If Prefactura.tipo_factura <> "" Then .tipo_factura = Prefactura.tipo_factura Else .tipo_factura = "VENTA"
            .observacion = Prefactura.observaciones
            .Entidad = Prefactura.Entidad
            ' The id is taken from the Entidad just copied, so Prefactura.Entidad must not be
            ' Nothing.
            .entidad_id = .Entidad.id
            .Prefactura = Prefactura
            .prefactura_id = Prefactura.id
            .Usuario = Prefactura.Usuario
            .usuario_id = Prefactura.usuario_id
            .Comunicacion_linea.comunicacion_id = Prefactura.Comunicacion_linea.comunicacion_id
            .Comunicacion_linea.Comunicacion = Prefactura.Comunicacion_linea.Comunicacion
            .conciliado = Prefactura.conciliado
            .Sucursal = Prefactura.Sucursal
            .sucursal_id = Prefactura.sucursal_id
            .ticket_proforma = Prefactura.ticket_proforma
            .adicionales = Prefactura.adicionales
            .vIdClienteSucAdic = Prefactura.vIdClienteSucAdic
            .vCondicionVentaAdic = Prefactura.vCondicionVentaAdic
            .nro_factura = Prefactura.nro_prefactura
            .fecha = Prefactura.fecha
            ' Most prefactura lines become one invoice line each. A line that applies a used seña
            ' may instead become a payment, or be left out altogether.
            For Each plin In Prefactura.lst_PrefacturaLinea
                Dim flin = New modEntities.factura_linea
                flin.Factura = Factura
                flin.adicionales = plin.adicionales
                flin.suntuario = plin.suntuario
                flin.prefactura_linea_id = plin.id
                flin.deposito_id = plin.deposito_id
                flin.cod_bar = plin.cod_bar
                flin.Producto_stk = plin.Producto_stk
                flin.producto_stk_id = plin.producto_stk_id
                flin.producto_id = plin.producto_id
                flin.servicio_id = plin.servicio_id
                flin.gasto_tipo_id = plin.gasto_tipo_id
                flin.promocion_linea_id = plin.promocion_linea_id
                flin.orden_id = plin.orden_id
                flin.precio = plin.precio
                ' The currency is always set to 1, whatever the prefactura line uses.
                flin.moneda_id = 1
                flin.cantidad = plin.cantidad
                flin.descripcion = plin.descripcion
                flin.bonificacion = plin.bonificacion
                flin.interes = plin.interes
                flin.cod_bar = plin.cod_bar
                flin.contrato_id = plin.contrato_id
                flin.trabajo_precio_id = plin.trabajo_precio_id
                ' The invoice line reuses the prefactura line's id as well as storing it in
                ' prefactura_linea_id.
                flin.id = plin.id
                ' A cheque is linked only when the "cheque_id" adicional is numeric and greater
                ' than 0. Only the id is carried over, and the Cheque object is set to Nothing.
                Dim vChequeID As String = plin.getAdicional("cheque_id")
                If IsNumeric(vChequeID) AndAlso vChequeID > 0 Then
                    flin.Cheque_Movimiento.cheque_id = vChequeID
                    flin.Cheque_Movimiento.Cheque = Nothing
                End If
                ' Taxes are worked out only for a conciliado prefactura. Otherwise both iva and
                ' suntuario are forced to 0 in the Else branch.
                If Prefactura.conciliado Then
                    ' When the line comes from an earlier invoice line (origin id > 0), that
                    ' line's iva and suntuario are reused as they are.
                    If plin.vFacturaLineaOrigen.id > 0 Then
                        flin.iva = plin.vFacturaLineaOrigen.iva
                        flin.suntuario = plin.vFacturaLineaOrigen.suntuario
                    Else
                        ' A company-specific IVA rule on the stock product with proveedor_id 0
                        ' takes priority. ObtenerIVA then receives every rule for the current
                        ' company, not only the IVA ones.
                        If flin.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper() = "IVA") Then
                            flin.iva = flin.Producto_stk.ObtenerIVA(flin.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id))
                        Else
                            ' The fallback order is stock product IVA, then the line's own iva,
                            ' then the service IVA. Last comes product rules or the configured
                            ' default. For example, a line with no stock product, iva 0, no
                            ' service, no cheque and no product gets the default only if that
                            ' parameter is numeric; otherwise its iva is left as it was.
                            If plin.producto_stk_id > 0 AndAlso plin.Producto_stk.iva > 0 Then
                                flin.iva = plin.Producto_stk.iva
                                flin.suntuario = plin.suntuario
                            ElseIf plin.iva <> 0 Then
                                flin.iva = plin.iva
                            ElseIf flin.servicio_id > 0 AndAlso flin.Servicio.iva > 0 Then
                                flin.iva = flin.Servicio.iva
                            ElseIf flin.Cheque_Movimiento.cheque_id < 1 Then
                                Dim vDefaultIVA_VENTA = modEntities.cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                                If flin.Producto.id > 0 Then
                                    flin.iva = flin.Producto.ObtenerIVA(flin.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id))
                                Else
                                    If IsNumeric(vDefaultIVA_VENTA) Then
                                        flin.iva = CDec(vDefaultIVA_VENTA)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' A company suntuario rule overrides any suntuario set above, including one
                    ' reused from the origin line.
                    If flin.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper() = "SUNTUARIO") Then
                        flin.suntuario = flin.Producto_stk.ObtenerSUNTUARIO(flin.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id))
                    End If
                Else
                    flin.iva = 0
                    flin.suntuario = 0
                End If
                ' Because And does not short-circuit, EsSeniaUtilizada is evaluated for every
                ' line, not only for seña service lines.
                If flin.servicio_id > 0 And flin.servicio_id = ServicioSenia.id And EsSeniaUtilizada(flin) Then
                    ' The origin line is cloned so that the price changes below do not touch the
                    ' original line.
                    Dim nSenia As modEntities.factura_linea = plin.vFacturaLineaOrigen.Clone
                    ' Xor copies the current price and bonificacion when exactly one condition
                    ' holds. For a VENTA whose origin price is 500, the test is False Xor True,
                    ' which is True, so the current price is copied. For a NOTA DE CREDITO with
                    ' origin price 500, the test is True Xor True, which is False, so 500 is kept.
                    If (.tipo_factura = "NOTA DE CREDITO") Xor (nSenia.precio > 0) Then
                        nSenia.precio = flin.precio
                        nSenia.bonificacion = flin.bonificacion
                    End If
                    ' The seña availability check uses the origin invoice's sucursal. When the
                    ' seña is not available, the line is added neither to the lines nor to the
                    ' payments.
                    If Not EsSeniaNoDisponible(nSenia, , nSenia.Factura.sucursal_id) Then
                        Dim vSeniaUsada = getLineaSeniaUsada(plin)
                        If Not IsNothing(vSeniaUsada) Then
                            ' This reassignment happens only when the used seña line is already
                            ' stored, that is, when its id is greater than 0.
                            If vSeniaUsada.id > 0 Then
                                flin.v_LibroDiario = vSeniaUsada.v_LibroDiario 'borra el libro diario de la factura actual, 
                                flin.Factura = vSeniaUsada.Factura 'Reasigna el libro diario de la factura de la senia usada" vieja
                            End If
                        End If
                        ' A conciliado invoice that uses a seña from a non-conciliado invoice
                        ' takes it as a payment built by NotaCreditoDeAnticipo. In every other
                        ' case, including when no used seña is found, the line stays an invoice
                        ' line.
                        If .conciliado And Not IsNothing(vSeniaUsada) AndAlso Not vSeniaUsada.Factura.conciliado Then
                            ' The price is made positive before the payment is built, so -300
                            ' becomes 300.
                            If flin.precio < 0 Then
                                flin.precio *= -1
                            End If
                            .lst_Pago.Add(NotaCreditoDeAnticipo(flin))
                        Else
                            .lst_FacturaLinea.Add(flin)
                        End If
                    End If
                Else
                    .lst_FacturaLinea.Add(flin)
                End If
            Next
            ' One pago is made for each prefactura payment. These are appended after any seña
            ' payments added inside the line loop.
            For Each pp In Prefactura.lst_PrefacturaPago
                Dim fp = New modEntities.pago
                fp.importe = pp.importe
                fp.forma_pago_id = pp.forma_pago_id
                fp.deposito = pp.deposito
                fp.recargo = pp.recargo
                fp.anulado = pp.anulado
                fp.vuelto = pp.vuelto
                fp.Factura = Factura
                fp.recargo = pp.recargo
                .lst_Pago.Add(fp)
                ' Each detail is copied only when its source is present, and the check differs by
                ' type: id > 0 for card, cheque, current account and bank account, retencion_id
                ' for retentions, and entidad_id for vouchers.
                If pp.PrePagoTarjeta.id > 0 Then
                    With fp.PagoTarjeta
                        .cuotas = pp.PrePagoTarjeta.cuotas
                        .cupon = pp.PrePagoTarjeta.cupon
                        .lote = pp.PrePagoTarjeta.lote
                        .fecha = pp.PrePagoTarjeta.fecha
                        .vencimiento = pp.PrePagoTarjeta.vencimiento
                        .controlado = pp.PrePagoTarjeta.controlado
                        .porcentaje_comercio = pp.PrePagoTarjeta.porcentaje_comercio
                        .porcentaje_banco = pp.PrePagoTarjeta.porcentaje_banco
                        .porcentaje_tarjeta = pp.PrePagoTarjeta.porcentaje_tarjeta
                        .tope_cliente = pp.PrePagoTarjeta.tope_cliente
                        .lote_id = pp.PrePagoTarjeta.lote_id
                        .tarjeta_cobro_id = pp.PrePagoTarjeta.tarjeta_cobro_id
                        .tarjeta_banco_id = pp.PrePagoTarjeta.tarjeta_banco_id
                        .tarjeta_promocion_id = pp.PrePagoTarjeta.tarjeta_promocion_id
                        .adicionales = pp.PrePagoTarjeta.adicionales
                        ' The back-reference ties the card detail to its new pago.
                        .Pago = fp
                    End With
                End If
                If pp.PreCheque.id > 0 Then
                    ' The cheque data is written into fp.ChequeMovimiento.Cheque, and no
                    ' back-reference to the pago is set here.
                    With fp.ChequeMovimiento.Cheque
                        .importe = pp.PreCheque.importe
                        .banco = pp.PreCheque.banco
                        .fecha_emision = pp.PreCheque.fecha_emision
                        .nro_cheque = pp.PreCheque.nro_cheque
                        .pertenece = pp.PreCheque.pertenece
                        .vencimiento = pp.PreCheque.vencimiento
                    End With
                End If
                If pp.PrepagoCtacte.id > 0 Then
                    With fp.PagoCtaCte
                        .cuotas = pp.PrepagoCtacte.cuotas
                        .vencimiento = pp.PrepagoCtacte.vencimiento
                        ' pago_id is given the prefactura payment's id, not the id of the new
                        ' pago.
                        .pago_id = pp.id
                        .Pago = fp
                    End With
                End If
                If pp.PrepagoCuenta.id > 0 Then
                    With fp.PagoCuenta
                        .banco_sucursal_cuenta_id = pp.PrepagoCuenta.banco_sucursal_cuenta_id
                        .fechahora = pp.PrepagoCuenta.fechahora
                        .nro_referencia = pp.PrepagoCuenta.nro_referencia
                        .pago_id = pp.id
                        .Pago = fp
                    End With
                End If
                If pp.PrepagoRetencion.retencion_id > 0 Then
                    With fp.PagoRetencion
                        .fecha = pp.PrepagoRetencion.fecha
                        .importe_neto = pp.PrepagoRetencion.importe_neto
                        .importe_retenido = pp.PrepagoRetencion.importe_retenido
                        .nro_retencion = pp.PrepagoRetencion.nro_retencion
                        .retencion_id = pp.PrepagoRetencion.retencion_id
                        .pago_id = pp.id
                        .Pago = fp
                    End With
                End If
                If pp.PrepagoVale.entidad_id > 0 Then
                    With fp.PagoVale
                        .cuotas = pp.PrepagoVale.cuotas
                        .entidad_id = pp.PrepagoVale.entidad_id
                        .pago_id = pp.id
                        .Pago = fp
                    End With
                    ' Each voucher line is copied and added to the new voucher. Its pago_vale_id
                    ' is set to the prefactura voucher's id.
                    For Each vpvl In pp.PrepagoVale.lstPrepagoValeLinea
                        Dim pvl = New modEntities.pago_vale_linea
                        With pvl
                            .cobrado = vpvl.cobrado
                            .cuota = vpvl.cuota
                            .importe = vpvl.importe
                            .nro_comprobante = vpvl.nro_comprobante
                            .vencimiento = vpvl.vencimiento
                            .pago_vale_id = pp.PrepagoVale.id
                            fp.PagoVale.lstPagoValeLinea.Add(pvl)
                            .Pago_vale = fp.PagoVale
                        End With
                    Next
                End If
            Next
        End With
    End Function

#End Region


End Class
