' Builds the in-memory sales invoice (Factura) from the pre-invoice already loaded on this
' instance (Prefactura). It copies the header, turns each pre-invoice line into an invoice line
' with its warehouses, tax rates and deposit (seña) handling, and then copies each pre-payment
' with its card, cheque, current-account, bank-account, withholding and voucher details. The
' "DEPOSITO RESERVADOS" parameter for the session branch must be non-zero, or an exception is
' thrown. An early False return leaves the invoice partly filled. Option Compare Text makes the =
' and <> string tests case-insensitive, so a tipo_factura of "venta" matches "VENTA".
Option Compare Text

Imports modComunicacion.ClsComunicacion
Imports modComunicacion.ClsFCM
Imports modComunicacion.ClsFCMClient
Imports System.Linq.Expressions
Imports modWebServices.ClsWSExpres
Imports modWebServices.ClsWSChevallier
Imports modEntidad.ClsEntidad
Imports modEntities.ClsEnumerados
Imports modEntities.ClsVariablesSesion
Imports modPermisos.ClsPermiso
Imports modProduccion.ClsProduccion
Imports modWebServices.ClsWS
Imports modWebServices.ClsWSClarin
Imports modWebServices.ClsWSOCASA
Imports modLogistica.ClsLogistica
Imports modReportes.ClsReportes
Imports modStock.ClsStock
Imports modTarjeta.ClsTarjeta
Imports modFunciones.cTrabajos
Imports modFiscal.cFiscal
Imports modImagenes.ClsImagenes
Imports modEcom.ClsFactura
Imports modEntities
Imports MySql.Data.MySqlClient
Imports Telerik.Reporting
Imports Telerik.Reporting.Processing
Imports modComunicacion
Imports modEstilos
Imports modRecursos
Imports Telerik.WinControls
Imports modEntities.ClsEstandar
Imports modServicios
Imports modEntidad
Imports modFunciones
Imports System.Windows.Forms

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Returns True once all lines and payments are copied. When conciliado is Nothing, the
    ''' invoice's conciliado flag is left as it was. otraEntidad bills the invoice to a different
    ''' customer. modificarPrefact links invoice rows back to the pre-invoice rows and keeps each
    ''' pre-invoice line's own warehouse. tipoComprobanteSeleccionado only matters in the tax
    ''' decision further down.
    ''' </summary>
    Public Function CargarFacturaFromPrefactura(Optional conciliado As Nullable(Of Boolean) = Nothing,
                                                Optional otraEntidad As entidad = Nothing,
                                                Optional modificarPrefact As Boolean = False,
                                                Optional tipoComprobanteSeleccionado As String = "") As Boolean
        ' A zero value means the reserved-stock warehouse is not configured, and the method throws
        ' before any invoice field is set.
        Dim deposito_reservados = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, Acceso.lectura, "VENTA")
        If deposito_reservados = 0 Then
            Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
        End If

        ' If the configured warehouse id is not in the cached warehouse list, an empty deposito is
        ' used, so the stock checks below still receive an object.
        Dim depRes = ClsEnumerados.Instancia.lst_Deposito.Find(Function(dd) dd.id = deposito_reservados)
        If depRes Is Nothing Then depRes = New deposito
        With Factura
            .EstadoFila = "N"c
            ' np_id_auxiliar records the source pre-invoice id only when the pre-invoice is being
            ' modified rather than invoiced on its own.
            If modificarPrefact Then .np_id_auxiliar = Prefactura.id

            ' An empty pre-invoice type falls back to "VENTA", which the stock branch below tests
            ' for.
            If Prefactura.tipo_factura <> "" Then
                .tipo_factura = Prefactura.tipo_factura
            Else
                .tipo_factura = "VENTA"
            End If
            .observacion = Prefactura.observaciones
            If otraEntidad Is Nothing Then
                .Entidad = Prefactura.Entidad
            Else
                .Entidad = otraEntidad
            End If
            .entidad_id = .Entidad.id
            .Prefactura = Prefactura
            .prefactura_id = Prefactura.id
            .Usuario = Prefactura.Usuario
            .usuario_id = Prefactura.usuario_id
            .Comunicacion_linea.comunicacion_id = Prefactura.Comunicacion_linea.comunicacion_id
            .Comunicacion_linea.Comunicacion = Prefactura.Comunicacion_linea.Comunicacion
            If conciliado.HasValue Then .conciliado = conciliado.Value
            .Sucursal = ClsVariablesSesion.Instancia.Sucursal
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .ticket_proforma = Prefactura.ticket_proforma
            .adicionales = Prefactura.adicionales
            .json = Prefactura.json
            ' This runs after json is copied above, so the emptied guarantor list is written back
            ' into the JSON string and replaces the copied guarantors when another entity is
            ' billed.
            If Not otraEntidad Is Nothing AndAlso Prefactura.nplstGarantesContratoCtaCte.Any Then
                .JsonFactura.lstIdGarantesContratoCtaCte = New List(Of Integer)
                .ConvertJsonToString()
            End If
            .vIdClienteSucAdic = Prefactura.vIdClienteSucAdic
            .vCondicionVentaAdic = Prefactura.vCondicionVentaAdic

        End With
        CargarPrefacturasPendientes(False)
        For Each plin In Prefactura.lst_PrefacturaLinea
            ' FacturaDeNota is taken from the first line that has a source note line and is not
            ' replaced by later lines.
            If FacturaDeNota.id = 0 AndAlso plin.vFacturaLineaDeNota.id > 0 Then
                FacturaDeNota = plin.vFacturaLineaDeNota.Factura
            End If
            Dim flin As New factura_linea

            If modificarPrefact Then flin.np_id_auxiliar = plin.id
            flin.Factura = Factura
            flin.adicionales = plin.adicionales
            flin.suntuario = plin.suntuario
            flin.prefactura_linea_id = plin.id

            Dim y = plin.getAdicional("factura_linea_id")

            If IsNumeric(y) AndAlso CDbl(y) > 0 Then
                flin.CredDeb.factura_linea_id = CInt(Val(y))
                flin.CredDeb.observaciones = plin.getAdicional("motivo_devolucion")
                If LineaDisponibleParaDevolucion(flin.CredDeb.Factura_linea, False, False, True) = False Then
                    ' When the returned line is not available for return, False is returned
                    ' and the invoice is left partly filled.
                    Return False
                End If

            End If
            'ESTO SE GENERA SOLO SI LA FACTURA ES INDEPENDIENTE DE LA PREFACTURA CORRESPONDIENTE
            If modificarPrefact = False Then
                ' A pre-invoice line with a warehouse or a stock product moves goods into the
                ' reserved warehouse: v_deposito_id is the entry side and deposito_id the exit
                ' side. Lines with neither get no warehouse here.
                If plin.deposito_id > 0 OrElse plin.producto_stk_id > 0 Then
                    'ESTO SE GENERA EN FORMA AUTOMATICA PARA HACER LA ENTRADA A PRODUCTOS RESERVADOS
                    Dim deposito_reservad = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, Acceso.lectura, "VENTA")
                    If deposito_reservad = 0 Then
                        Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
                    End If

                    'CUANDO DESPACHO EL PRODUCTO Ó LO TRAE DIRECTAMENTE DEL STOCK(RE-VENTA)
                    flin.v_deposito_id = CInt(deposito_reservad) 'ESTE ES EL DEPOSITO DE ENTRADA RESERVADO
                    flin.deposito_id = plin.deposito_id 'ESTE ES EL DEPOSITO DE SALIDA YA SEA LOGISTICA O EL DEPOSITO CON PRODUCTO EN STOCK
                Else

                End If
            Else
                ' When modifying the pre-invoice, only the line's own warehouse is carried over,
                ' with no reserved entry warehouse.
                flin.deposito_id = plin.deposito_id
            End If
            flin.cod_bar = plin.cod_bar
            flin.Producto_stk = plin.Producto_stk
            flin.producto_stk_id = plin.producto_stk_id
            ' For sales, a stock product that is not held in the reserved warehouse is looked up
            ' through CargarProductoEnStock, which is also given the products already on the
            ' invoice lines. If nothing with an id is found, the user is told and the method stops
            ' with False.
            If plin.producto_stk_id > 0 Then
                If Factura.tipo_factura = "VENTA" Then
                    If Not flin.Producto_stk.isStock(depRes) Then
                        flin.Producto_stk = CargarProductoEnStock(plin.Producto_stk, depRes, Factura.lst_FacturaLinea.Select(Function(fl) fl.Producto_stk).ToList)
                        If Not flin.Producto_stk Is Nothing AndAlso flin.Producto_stk.id > 0 Then
                            flin.producto_stk_id = flin.Producto_stk.id
                        Else
                            MessageBox.Show("No se encontro " & plin.Producto_stk.DescMarc & " Cod:" & plin.Producto_stk.cod_bar & " en " & depRes.nombre & vbNewLine & "No se podrá facturar hasta que corrija la pre factura", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If
                    End If
                ElseIf Factura.tipo_factura = "NOTA DE CREDITO" Then
                    ' Credit notes keep the pre-invoice's stock product id unchanged.
                    flin.producto_stk_id = plin.producto_stk_id
                End If

            End If

            flin.producto_id = plin.producto_id
            flin.servicio_id = plin.servicio_id
            flin.gasto_tipo_id = plin.gasto_tipo_id
            flin.promocion_linea_id = plin.promocion_linea_id
            flin.orden_id = plin.orden_id
            flin.precio = plin.precio
            ' Currency is always set to id 1, whatever the pre-invoice line held.
            flin.moneda_id = 1
            flin.cantidad = plin.cantidad
            flin.descripcion = plin.descripcion
            flin.bonificacion = plin.bonificacion
            flin.interes = plin.interes
            flin.cod_bar = plin.cod_bar
            flin.contrato_id = plin.contrato_id
            flin.trabajo_precio_id = plin.trabajo_precio_id
            ' A numeric "cheque_id" extra greater than zero links the line to that cheque. The
            ' Cheque object is cleared, so only the id is carried.
            Dim y1 = plin.getAdicional("cheque_id")
            If IsNumeric(y1) AndAlso CDbl(y1) > 0 Then
                flin.Cheque_Movimiento.cheque_id = CInt(y1)
                flin.Cheque_Movimiento.Cheque = Nothing
            End If


            ' Tax rates are set when conciliado is True or the selected voucher type is not
            ' "FACTURA". With the default empty type, "" <> "FACTURA", so rates are set. A Nothing
            ' conciliado with type "FACTURA" leads to the zero rates in the Else branch. The first
            ' source that applies wins: the origin invoice line, then a company IVA rule on the
            ' stock product, then the stock product's iva, then the line's own iva, then the
            ' service's iva. Cheque lines skip the rest, and any other line falls back to the
            ' product's IVA or the configured default.
            If conciliado OrElse tipoComprobanteSeleccionado <> "FACTURA" Then
                If plin.vFacturaLineaOrigen.id > 0 Then
                    flin.iva = plin.vFacturaLineaOrigen.iva
                    flin.suntuario = plin.vFacturaLineaOrigen.suntuario
                Else

                    If flin.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper = "IVA") Then
                        flin.iva = flin.Producto_stk.ObtenerIVA(flin.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                    ElseIf plin.producto_stk_id > 0 AndAlso plin.Producto_stk.iva > 0 Then
                        flin.iva = plin.Producto_stk.iva
                        flin.suntuario = plin.suntuario
                    Else
                        If plin.iva <> 0 Then
                            flin.iva = plin.iva
                        Else
                            If flin.servicio_id > 0 AndAlso flin.Servicio.iva > 0 Then
                                flin.iva = flin.Servicio.iva
                            Else
                                If flin.Cheque_Movimiento.cheque_id > 0 Then

                                Else


                                    Dim ive As Decimal = CDec(cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO)
                                    If flin.Producto.id > 0 Then
                                        flin.iva = flin.Producto.ObtenerIVA(flin.Producto.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                                    Else
                                        If IsNumeric(ive) Then
                                            flin.iva = ive
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If

                ' A company SUNTUARIO rule on the stock product overrides any suntuario set by the
                ' IVA chain above.
                If flin.Producto_stk.lstProductoCalculo.Exists(Function(x) x.proveedor_id = 0 And x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id And x.Tipo_producto_calculo.tipo.ToUpper = "SUNTUARIO") Then
                    flin.suntuario = flin.Producto_stk.ObtenerSUNTUARIO(flin.Producto_stk.lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), True, 0, Date.MinValue, 0, 0)
                End If
            Else
                ' For example, conciliado False and type "FACTURA" give IVA 0 and suntuario 0.
                flin.iva = 0
                flin.suntuario = 0
            End If
            ' And does not short-circuit, so EsSeniaUtilizada runs for every line, even when the
            ' line is not the deposit service.
            If flin.servicio_id > 0 And flin.servicio_id = ServicioSenia.id And EsSeniaUtilizada(flin) Then
                Dim fc As factura_linea = plin.vFacturaLineaOrigen.Clone
                ' The clone takes the new price and bonus when exactly one condition holds. A sale
                ' whose origin price is 100 gives False Xor True, so the price is replaced. A
                ' credit note whose origin price is 100 gives True Xor True, so the origin price
                ' is kept.
                If ((Factura.tipo_factura = "NOTA DE CREDITO") Xor (fc.precio > 0)) Then
                    fc.precio = flin.precio
                    fc.bonificacion = flin.bonificacion
                End If

                ' If the deposit is not available, the line is silently left out of the invoice.
                If Not EsSeniaNoDisponible(fc, False, fc.Factura.sucursal_id) Then

                    ' When the used deposit line is found, this line takes its journal entry and
                    ' points its Factura at the deposit's invoice, even though it may still be
                    ' added to this invoice's list.
                    Dim linSeniaUsada = getLineaSeniaUsada(plin)
                    If Not linSeniaUsada Is Nothing AndAlso linSeniaUsada.id > 0 Then
                        flin.v_LibroDiario = linSeniaUsada.v_LibroDiario
                        flin.Factura = linSeniaUsada.Factura
                    End If
                    ' If a conciliated invoice uses a deposit billed on a non-conciliated invoice,
                    ' the deposit becomes a payment through NotaCreditoDeAnticipo instead of a
                    ' line. A price of -500 is first made 500.
                    If Factura.conciliado And linSeniaUsada IsNot Nothing AndAlso Not linSeniaUsada.Factura.conciliado Then
                        'esta senia fue facturada no conciliada
                        If flin.precio < 0 Then
                            flin.precio *= -1
                        End If
                        Factura.lst_Pago.Add(NotaCreditoDeAnticipo(flin))
                    Else
                        Factura.lst_FacturaLinea.Add(flin)
                    End If

                End If
            Else
                ' Debit notes, and credit notes that are not returns, take every line as built.
                ' Other types drop lines whose origin deposit is reported as unavailable.
                If Factura.tipo_factura = "NOTA DE DEBITO" OrElse
                   (Factura.tipo_factura = "NOTA DE CREDITO" AndAlso Not Factura.vEsDevolucion) Then

                    Factura.lst_FacturaLinea.Add(flin)
                Else
                    If Not EsSeniaNoDisponible(plin.vFacturaLineaOrigen, False, 0) Then
                        Factura.lst_FacturaLinea.Add(flin)
                    End If
                End If
            End If

            ' Unless decimal quantities are enabled, quantities are rounded with Convert.ToInt32,
            ' which rounds halves to even: 2.5 becomes 2 and 3.5 becomes 4. This happens after the
            ' line was added to the list.
            If cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES <> "SI" Then
                flin.cantidad = Convert.ToInt32(flin.cantidad)
            End If
        Next

        ' Each pre-invoice payment becomes a new pago on the invoice. The payment is added to
        ' lst_Pago before its detail objects are filled in.
        For Each plin1 In Prefactura.lst_PrefacturaPago
            Dim pagoNew As New pago
            pagoNew.importe = plin1.importe
            pagoNew.forma_pago_id = plin1.forma_pago_id
            pagoNew.deposito = plin1.deposito
            pagoNew.recargo = plin1.recargo
            pagoNew.anulado = plin1.anulado
            pagoNew.vuelto = plin1.vuelto
            pagoNew.Factura = Factura
            pagoNew.recargo = plin1.recargo
            Factura.lst_Pago.Add(pagoNew)
            ' Each detail block is copied only when its pre-payment counterpart has an id above
            ' zero. The card detail gets Pago set so it refers back to the new payment.
            If plin1.PrePagoTarjeta.id > 0 Then
                With pagoNew.PagoTarjeta
                    .cuotas = plin1.PrePagoTarjeta.cuotas
                    .cupon = plin1.PrePagoTarjeta.cupon
                    .lote = plin1.PrePagoTarjeta.lote
                    .fecha = plin1.PrePagoTarjeta.fecha
                    .vencimiento = plin1.PrePagoTarjeta.vencimiento
                    .controlado = plin1.PrePagoTarjeta.controlado
                    .porcentaje_comercio = plin1.PrePagoTarjeta.porcentaje_comercio
                    .porcentaje_banco = plin1.PrePagoTarjeta.porcentaje_banco
                    .porcentaje_tarjeta = plin1.PrePagoTarjeta.porcentaje_tarjeta
                    .tope_cliente = plin1.PrePagoTarjeta.tope_cliente
                    .lote_id = plin1.PrePagoTarjeta.lote_id
                    .tarjeta_cobro_id = plin1.PrePagoTarjeta.tarjeta_cobro_id
                    .tarjeta_banco_id = plin1.PrePagoTarjeta.tarjeta_banco_id
                    .tarjeta_promocion_id = plin1.PrePagoTarjeta.tarjeta_promocion_id
                    .adicionales = plin1.PrePagoTarjeta.adicionales
                    .Pago = pagoNew
                End With
            End If
            ' Only the cheque's own fields are copied. No cheque id or payment back-reference is
            ' set here.
            If plin1.PreCheque.id > 0 Then
                With pagoNew.ChequeMovimiento.Cheque
                    .importe = plin1.PreCheque.importe
                    .banco = plin1.PreCheque.banco
                    .fecha_emision = plin1.PreCheque.fecha_emision
                    .nro_cheque = plin1.PreCheque.nro_cheque
                    .pertenece = plin1.PreCheque.pertenece
                    .vencimiento = plin1.PreCheque.vencimiento
                End With
            End If

            If plin1.PrepagoCtacte.id > 0 Then
                With pagoNew.PagoCtaCte
                    .cuotas = plin1.PrepagoCtacte.cuotas
                    .vencimiento = plin1.PrepagoCtacte.vencimiento
                    .pago_id = plin1.id
                    .Pago = pagoNew
                End With
            End If
            If plin1.PrepagoCuenta.id > 0 Then
                With pagoNew.PagoCuenta
                    .banco_sucursal_cuenta_id = plin1.PrepagoCuenta.banco_sucursal_cuenta_id
                    .fechahora = plin1.PrepagoCuenta.fechahora
                    .nro_referencia = plin1.PrepagoCuenta.nro_referencia
                    .pago_id = plin1.id
                    .Pago = pagoNew
                End With
            End If

            ' Withholdings are detected by retencion_id rather than by id, so a withholding row
            ' with a zero retencion_id is not copied.
            If plin1.PrepagoRetencion.retencion_id > 0 Then
                With pagoNew.PagoRetencion
                    .fecha = plin1.PrepagoRetencion.fecha
                    .importe_neto = plin1.PrepagoRetencion.importe_neto
                    .importe_retenido = plin1.PrepagoRetencion.importe_retenido
                    .nro_retencion = plin1.PrepagoRetencion.nro_retencion
                    .retencion_id = plin1.PrepagoRetencion.retencion_id
                    .pago_id = plin1.id
                    .Pago = pagoNew
                End With
            End If

            ' Vouchers are detected by a non-zero entidad_id. Each voucher line gets pago_vale_id
            ' from the pre-voucher's id and is linked back to the new voucher.
            If plin1.PrepagoVale.entidad_id > 0 Then
                With pagoNew.PagoVale
                    .cuotas = plin1.PrepagoVale.cuotas
                    .entidad_id = plin1.PrepagoVale.entidad_id
                    .pago_id = plin1.id
                    .Pago = pagoNew
                End With
                For Each plin2 In plin1.PrepagoVale.lstPrepagoValeLinea
                    Dim pagoValeLin As New pago_vale_linea

                    With pagoValeLin
                        .cobrado = plin2.cobrado
                        .cuota = plin2.cuota
                        .importe = plin2.importe
                        .nro_comprobante = plin2.nro_comprobante
                        .vencimiento = plin2.vencimiento
                        .pago_vale_id = plin1.PrepagoVale.id
                        pagoNew.PagoVale.lstPagoValeLinea.Add(pagoValeLin)
                        .Pago_vale = pagoNew.PagoVale
                    End With
                Next
            End If
        Next
        ' True is reached only after every line and payment has been processed without an early
        ' return.
        Return True
    End Function

End Class
