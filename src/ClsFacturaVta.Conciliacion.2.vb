' Turns an existing sales invoice into a conciliated, definitive one and handles related pending
' stock and advance-payment credit notes, all on the shared Factura and saved through
' getConn/gettrn. ConciliarFacturaPrueba normalizes line VAT and recalculates taxes. It then gets
' a new number through EnviarFacturaFiscalOElectronica, and only after that writes the invoice,
' process, lines, fiscal batch, accounting entries, delivery order and log, so each of them
' records the new number. EnviarFacturaFiscalOElectronica picks electronic web service, Epson
' ticket or other fiscal device from the point of sale. Option Compare Text makes every string
' comparison here case-insensitive.
Option Compare Text

Imports modFiscal
Imports modEntities
Imports modFunciones
Imports modFiscal.wsfev1

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

#Region "CONCILIACION"
    ''' <summary>
    ''' The order of steps matters: VAT and taxes are settled before the number is requested, and
    ''' the number exists before any Update copies nro_factura. nroFacturaAnterior is used only in
    ''' the log text.
    ''' </summary>
    Public Sub ConciliarFacturaPrueba(nroFacturaAnterior As String)
        Try
            With Factura

                .conciliado = True
                .fecha = FechaHoy
                .vencimiento = .fecha

                'Se valida si el iva de la factura no está cargado y
                'se vuelven a calcular montos y el iva
                For Each fl In .lst_FacturaLinea
                    ' Product and stock-product lines reread VAT from the product's calculation
                    ' list, and service lines take it from the service. Any other line keeps the
                    ' rate it already has.
                    If fl.producto_id > 0 Or fl.producto_stk_id > 0 Then
                        fl.iva = fl.vProducto.ObtenerIVA(fl.Producto.lstProductoCalculo, True, 0, Date.MinValue, 0, 0)
                        fl.vTipoIvaAdic = fl.vProducto.vTipoIvaAdic
                    ElseIf fl.servicio_id > 0 Then
                        fl.iva = fl.Servicio.iva
                        fl.vTipoIvaAdic = fl.Servicio.vTipoIvaAdic
                    End If

                    Dim iva0 As Boolean = False
                    ' A line counts as having no VAT when its rate is 0 and its type is blank or
                    ' "G". For example, iva 0 with type "G" takes the default, while iva 0 with
                    ' type "E" keeps 0. Lines with trabajo_precio_id always take the default.
                    If fl.iva = 0 AndAlso (String.IsNullOrWhiteSpace(fl.vTipoIvaAdic) OrElse fl.vTipoIvaAdic = "G") _
                    Then iva0 = True

                    If fl.trabajo_precio_id > 0 Then iva0 = True

                    If iva0 Then
                        ' A numeric default becomes the rate with type "G". A non-numeric default
                        ' is stored as the VAT type and leaves the rate unchanged.
                        Dim iv As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                        If IsNumeric(iv) Then
                            fl.iva = iv
                            fl.vTipoIvaAdic = "G"
                        Else
                            fl.vTipoIvaAdic = iv
                        End If
                    End If

                Next

                'Se valida si el iva de la factura no está cargado y
                'se vuelve a calcular el iva con las lineas de factura correspondientes a la cabecera
                Dim lstResumenIva = (From x As factura_linea In Factura.lst_FacturaLinea
                                     Group By x.iva, x.vTipoIvaAdic
                                     Into montoIva = Sum(x.v_montoIvaPeso - x.v_iva_bonificacion),
                                          montoBruto = Sum(x.v_Subtotal)
                                     Select iva, montoIva, montoBruto, vTipoIvaAdic
                                     Where montoBruto > 0
                                     Order By montoBruto Descending
                                     Select iva, montoIva, montoBruto, vTipoIvaAdic).ToList

                ' Groups with a positive gross subtotal are sorted by gross, largest first, and
                ' the first group's rate and type go to every product, stock-product or service
                ' line. For example, 21% on 1000 and 10.5% on 300 makes all of them 21%. Other
                ' lines keep their own rate.
                If lstResumenIva IsNot Nothing AndAlso lstResumenIva.Any Then

                    'Set all IVA To the one with more weight
                    For Each flinea In .lst_FacturaLinea.FindAll(Function(x) x.producto_id > 0 Or x.producto_stk_id > 0 Or x.servicio_id > 0)
                        flinea.iva = lstResumenIva.First.iva
                        flinea.vTipoIvaAdic = lstResumenIva.First.vTipoIvaAdic
                    Next

                End If

                ' Taxes are recalculated with both flag values after the rates are unified, so the
                ' fiscal document is built from the normalized lines.
                RecalcularImpuestos(Factura, False)
                RecalcularImpuestos(Factura, True)

                ' False keeps the invoice from being saved inside the call; the Update that
                ' follows saves it together with the new number.
                EnviarFacturaFiscalOElectronica(False)

                .Update(getConn, gettrn)

                ''PAGO
                For Each pg In .lst_Pago
                    ''necesita estar la RECIBO.factura o no trae nro_factura?
                    pg.Factura = Factura
                Next


                'PROCESO
                .Proceso.comprobante = .nro_factura
                .Proceso.Update(getConn, gettrn)

                ''FACTURA LINEA
                For Each flinea As factura_linea In Factura.lst_FacturaLinea
                    flinea.Update(getConn, gettrn)
                Next

                Dim esFiscal As Boolean = .Pto_vta.vEsFiscal
                Dim v_FEWebService As Boolean = .Pto_vta.v_FEWebService
                Dim tieneFiscal As Boolean = iFiscal.ControlarSiTieneFiscal(.Pto_vta.PtoVtaFiscal)

                ''ELECTRONICAS O FISCAL
                If esFiscal AndAlso Not v_FEWebService Then

                    ' Only fiscal points of sale that don't use the web service add a line to the
                    ' fiscal batch FiscalLote, marked with state "N".
                    .FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
                    .FiscalLoteLinea.factura_id = .id
                    .FiscalLoteLinea.EstadoFila = "N"c

                    ModificaFiscalLote(.FiscalLoteLinea)

                End If


                'COMPROBANTE CONTABLE = reasigna el comprobante a la factura
                ReAsiento()


                'ORDEN_ENTREGA
                'Controlar si hay orden_entrega
                If .lst_FacturaLinea.First.lst_OrdenEntregaLinea.Count > 0 Then
                    ' Only the first invoice line's first delivery-order line is checked, and the
                    ' invoice needs at least one line because First throws on an empty list. The
                    ' matching delivery order is reloaded and given the new invoice number.
                    Dim _OrdenEntrega As New orden_entrega
                    _OrdenEntrega.FillByorden_entrega(Factura.lst_FacturaLinea.First.lst_OrdenEntregaLinea.First.orden_entrega_id, getConn)
                    _OrdenEntrega.nro_factura = .nro_factura
                    _OrdenEntrega.Update(getConn, gettrn)
                End If

                ' The log records the change of number as old -> new, with the invoice id as an
                ' extra field.
                Dim _mensajeLog = "Concilio Factura: " & nroFacturaAnterior & " -> " & .nro_factura

                'LOG
                Dim log As New log("CONCILIAR FACTURA PRUEBA", "factura", _mensajeLog)
                log.setAdicional("id", CStr(.id))
                log.Insert(getConn, gettrn)

                ' Accounting entity entries are rewritten only when a guarantee invoice with a
                ' nonzero id is linked. Each entry gets the new number and the point of sale's
                ' conciliado flag.
                If .FacturaGarantia IsNot Nothing AndAlso .FacturaGarantia.id <> 0 Then
                    For Each obj In .v_LstLibroDiarioComprobanteEntidad
                        obj.comprobante = .nro_factura
                        obj.conciliado = .Pto_vta.conciliado
                        obj.InsertUpdate(getConn, gettrn)
                    Next
                End If

            End With

        Catch ex As Exception
            ' Only the message moves into the new exception; the inner exception and stack trace
            ' are not attached.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The point of sale chooses one branch: electronic when its TIPO_FACTURA extra is "E", Epson
    ''' ticket, or any other fiscal device. Nothing happens otherwise. msgResponse receives the
    ''' first web-service observation when the electronic call reports an error.
    ''' </summary>
    Sub EnviarFacturaFiscalOElectronica(hacerUpdateFacturaElectronica As Boolean,
                                        Optional ByRef msgResponse As String = "")
        With Factura
            If .Pto_vta.hasAdicional("TIPO_FACTURA", "E") Then

                If Not iFiscal.ControlarSiTieneFiscal(.Pto_vta.PtoVtaFiscal) Then
                    Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje)
                End If

                ' The accounting voucher number is captured before FacturaFiscal. If that call
                ' changes it, a separate ClsFacturaVta sharing the same Factura renumbers the
                ' existing entry from the old number.
                Dim nro_factura_COMPANY As String = .vNroComprobanteContable
                .nro_factura = iFiscal.FacturaFiscal(Factura)

                ' Any non-Nothing Errmensaje counts as failure. Before throwing, the first
                ' observation of the first detail response is copied to msgResponse when present.
                If iFiscal.oFiscalElectronica.Errmensaje IsNot Nothing Then
                    If iFiscal.oFiscalElectronica._objFECAEResponse IsNot Nothing Then
                        If iFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp IsNot Nothing Then
                            If CType(iFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp(0), FEDetResponse).Observaciones IsNot Nothing Then
                                msgResponse = DirectCast(CType(iFiscal.oFiscalElectronica._objFECAEResponse.FeDetResp(0), FEDetResponse).Observaciones, Obs()).First.Msg
                            End If
                        End If
                    End If
                    Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje)
                End If


                If nro_factura_COMPANY <> .vNroComprobanteContable Then


                    Dim clase As New ClsFacturaVta
                    clase.Factura = Factura
                    ''copia de ModificacComprobanteAsientoFc

                    clase.ModificaComprobanteAsientoFc(nro_factura_COMPANY)

                End If

                ' The electronic branch saves the invoice here only when the caller asks; the
                ' Epson branch always saves it.
                If hacerUpdateFacturaElectronica Then .Update(getConn, gettrn)

            ElseIf .Pto_vta.vEsFiscal AndAlso Factura.Pto_vta.PtoVtaFiscal.marca = "EPSON_TICKET" Then

                Dim oFiscalEpson As New ClsFiscalEPSONTICKET(Factura.Pto_vta)
                ' The last ticket number is read before printing, and the invoice gets the
                ' point-of-sale number, a dash and that number plus one, formatted by CerosAIzq
                ' with width argument 8. For example, a last ticket of 41 gives 42.
                Dim nroTck As Integer = oFiscalEpson.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura)
                oFiscalEpson.GenerarDocumentoFiscalCantidad(Factura)
                .fecha = FechaHoy
                .nro_factura = .Pto_vta.vNro & "-" & CerosAIzq(nroTck + 1, 8, 0, True)
                .Proceso.fecha_operacion = .fecha
                .Proceso.Update(getConn, gettrn)
                .Update(getConn, gettrn)

            ' For other fiscal devices the connection is checked first, then the call depends on
            ' tipo_factura. A credit note passes the type and number of the invoice referenced by
            ' the first line's CredDeb. Any other tipo_factura sends nothing.
            ElseIf .Pto_vta.vEsFiscal Then

                If Not iFiscal.ControlarSiTieneFiscal(.Pto_vta.PtoVtaFiscal) Then
                    Throw New Exception(iFiscal.oFiscalElectronica.Errmensaje & " Verifique la conexión, seleccione otro punto de venta, o guarde sin imprimir.")
                End If

                ''CASO FACTURA
                If .tipo_factura = "VENTA" Then
                    'obtiene el punto de venta fiscal del grupo de facturacion y saca el nro de factura q corresponde
                    iFiscal.FacturaFiscal(Factura)

                    ''CASO NOTA CREDITO
                ElseIf .tipo_factura = "NOTA DE CREDITO" Then
                    iFiscal.NotaCreditoFiscal(Factura, .lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.tipo,
                                              .lst_FacturaLinea.First.CredDeb.Factura_linea.Factura.nro_factura)
                    ''CASO NOTA DEBITO
                ElseIf .tipo_factura = "NOTA DE DEBITO" Then
                    iFiscal.NotaDebitoFiscal(Factura)

                End If
            End If
        End With

    End Sub

    ''Se puede hacer el ORDER_BY en el DAO
    Public Sub CargarFacturasPendientes(desde As Date, hasta As Date, sucId As Integer)
        ' Replaces lstFacturaLinea with the pending lines for the branch and date range.
        lstFacturaLinea = factura_linea.FillListPendientesBySucursal(desde, hasta, sucId)
    End Sub

    ''' <summary>
    ''' Only zero stock in the deposit is rejected. The requested cantidad is then logged as a
    ''' "CONCILIADO PENDIENTE" egress movement, taken off the deposit stock and off the pending
    ''' quantity.
    ''' </summary>
    Public Sub ConciliarProductosPendientes(cantidad As Integer, FacturaPendiente As factura_pendiente, depositoId As Integer)
        Dim ppc As producto_cantidad
        ppc = FacturaPendiente.Producto.v_ProductoCantidadSucursalDeposito(depositoId)
        If ppc.cantidad = 0 Then
            Throw New Exception("No se encuentra stock del producto " & FacturaPendiente.Producto.descripcion)
        End If
        With FacturaPendiente
            Dim movimiento_cantidad As New movimiento_cantidad
            movimiento_cantidad.producto_id = .producto_id
            movimiento_cantidad.cantidad = cantidad
            movimiento_cantidad.fechahora = FechaHora
            movimiento_cantidad.movimiento_estado_id = movimiento_estado.getIdEstado("CONCILIADO PENDIENTE", "EGRESO")
            movimiento_cantidad.deposito_id = depositoId
            movimiento_cantidad.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            movimiento_cantidad.factura_id = .Factura_linea.factura_id
            movimiento_cantidad.Insert(getConn, gettrn)

            .Producto.v_ProductoCantidadSucursalDeposito(depositoId).cantidad -= cantidad
            .Producto.v_ProductoCantidadSucursalDeposito(depositoId).Update(getConn, gettrn)

            .cantidad -= cantidad
            ' pendiente is cleared only at exactly zero, so a pending quantity below zero stays
            ' pending.
            If .cantidad = 0 Then .pendiente = False
            ''quedaria pendiente 0 = false, NO FUNCIONA COMO EL SALDO DE CTACTE
            .Update(getConn, gettrn)
        End With
    End Sub

    ''' <summary>
    ''' Builds a credit note for an advance, adds it to lstNCAnticipos, and returns a positive
    ''' payment on the current Factura that reduces the client's balance. The source invoice is
    ''' loaded by vFacturaAnticipoIdAdic when that is above 0, and is the advance's own invoice
    ''' otherwise.
    ''' </summary>
    Function NotaCreditoDeAnticipo(Anticipo As factura_linea) As pago
        Dim fact_origen As factura
        Dim cred_deb_origen As factura_linea
        ''Seteo la fact_origen, por Anticipo Id
        If Anticipo.vFacturaAnticipoIdAdic > 0 Then
            fact_origen = New factura
            fact_origen.FillByfactura(Anticipo.vFacturaAnticipoIdAdic, getConn)
        Else : fact_origen = Anticipo.Factura
        End If
        ''Linea de nota credito de Anticipo buscada en las lineas de la factura de Anticipo
        cred_deb_origen = fact_origen.lst_FacturaLinea.Find(Function(x) x.CredDeb.Cred_Deb_Linea.Factura_linea.Factura.tipo = "FACTURA-NOTA DE CREDITO")
        ''Cabecera NOTA CREDITO
        Dim factura_nc As New factura
        ' The header is cloned from the source. Type, date, branch and the point of sale of type
        ' "PTO_VTA_NOTA_CREDITO" are then replaced, and the cloned lines are dropped.
        factura_nc = fact_origen.Clone
        ''lo mismo q dice en clonar menos:
        factura_nc.tipo_factura = "NOTA DE CREDITO"
        factura_nc.fecha = FechaHoy
        factura_nc.Pto_vta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) x.Tipo.nombre = "PTO_VTA_NOTA_CREDITO")
        factura_nc.pto_vta_id = factura_nc.Pto_vta.id
        factura_nc.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
        factura_nc.lst_FacturaLinea.Clear()

        ''Linea NOTA CREDITO
        If cred_deb_origen IsNot Nothing Then
            Dim fl_nc As New factura_linea
            fl_nc = cred_deb_origen.Clone
            fl_nc.precio = Anticipo.precio
            ' The price is forced negative, so 500 becomes -500 and -500 stays -500.
            If fl_nc.precio > 0 Then fl_nc.precio *= -1
            fl_nc.Factura = factura_nc
            fl_nc.v_LibroDiario = Anticipo.v_LibroDiario
            factura_nc.lst_FacturaLinea.Add(fl_nc)
            ' The new line's CredDeb points to the origin line as Factura_linea and to the new
            ' line itself as Cred_Deb_Linea.
            fl_nc.CredDeb = Nothing
            fl_nc.CredDeb.Factura_linea = cred_deb_origen
            fl_nc.CredDeb.Cred_Deb_Linea = fl_nc
        End If
        factura_nc.lst_Pago.Clear()
        Dim pgo_nc As New pago

        ' The note's single payment is cash in currency id 1, for the negative advance amount,
        ' attached to the advance's invoice.
        pgo_nc.Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "EFECTIVO" And x.moneda_id = 1)
        pgo_nc.forma_pago_id = pgo_nc.Forma_pago.id
        pgo_nc.importe = Anticipo.precio
        If pgo_nc.importe > 0 Then pgo_nc.importe *= -1
        pgo_nc.Factura = Anticipo.Factura
        factura_nc.lst_Pago.Add(pgo_nc)
        lstNCAnticipos.Add(factura_nc)
        ''El pago para descontar del saldo del cliente
        Dim pgo_sld_cli = pgo_nc.Clone
        ' The returned clone is made positive, so -500 becomes 500, and it is attached to the
        ' invoice being conciliated.
        If pgo_sld_cli.importe < 0 Then pgo_sld_cli.importe *= -1
        pgo_sld_cli.Factura = Factura
        Return pgo_sld_cli
    End Function

#End Region
    Protected Property ReciboCreditoFavor As recibo
        Get
            ' Created on first read, so the getter never returns Nothing. Setting Nothing makes
            ' the next read create a new recibo.
            If _ReciboCreditoFavor Is Nothing Then _ReciboCreditoFavor = New recibo
            Return _ReciboCreditoFavor
        End Get
        Set(value As recibo)
            _ReciboCreditoFavor = value
        End Set
    End Property

    Protected Property PagoEfectivoCreditoFavor As pago
        Get
            ' Same lazy creation as ReciboCreditoFavor, producing a new pago when empty.
            If _PagoEfectivoCreditoFavor Is Nothing Then _PagoEfectivoCreditoFavor = New pago
            Return _PagoEfectivoCreditoFavor
        End Get
        Set(value As pago)
            _PagoEfectivoCreditoFavor = value
        End Set
    End Property

End Class
