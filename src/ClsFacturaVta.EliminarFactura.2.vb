' Deletes a sales invoice or credit note together with everything hanging from it: payments and
' their instruments, lines, delivery orders, stock, accruals, communications, cash bills and
' accounting entries. Option Compare Text makes every = and <> string test here, such as
' tipo_factura = "VENTA", case-insensitive. The function first runs guard checks. Some refuse
' outright and others ask for confirmation, and any refusal returns False before anything is
' written. It then logs the deletion and removes dependent records child-before-parent through the
' shared getConn/gettrn connection and transaction, ending with the invoice row and its accounting
' process.
Option Compare Text

Imports Telerik.WinControls
Imports System.Math
Imports Telerik.WinControls.UI
Imports modEntities
Imports modServicios
Imports modStock
Imports modReportes
Imports Newtonsoft.Json
Imports modWebServices
Imports System.Text.RegularExpressions
Imports modTesoreria
Imports modEntities.ClsEnumerados

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Elimina la factura y todo lo que tenga asociado como los pagos, comprobantes movimientos, cheques, vales, etc
    ''' </summary>
    Public Function EliminarFactura() As Boolean
        ' The first three guards are hard stops: they show the blocking document and return False
        ' with no database change, so the credit note must be deleted first.
        If Factura.v_isHaveNotaCredito Then
            Dim nro As String = Factura.vNroNotaCredito
            MessageBox.Show(String.Format("La Factura está asociada a la Nota de Crédito Nro: {0}. " &
                                          "Primero debe eliminar la NC para poder continuar.", nro))
            EliminarFactura = False
            Exit Function
        End If
        If Factura.lstHojaRutaComprobante.Any Then
            ' Distinct route sheet numbers are joined; lines on sheets 15, 15 and 20 produce "15 |
            ' 20".
            Dim hrStr As String = String.Join(" | ", Factura.lstHojaRutaComprobante.Select(Function(x) x.Hoja_ruta.nro).Distinct)
            MessageBox.Show(String.Format("La Factura está asociada a la Hoja de Ruta Nro: {0}. " &
                                          "Primero debe quitar la Factura de la HR para poder continuar.", hrStr))
            EliminarFactura = False
            Exit Function
        End If
        ' Receipts applied to this invoice must be deleted before the invoice can go.
        If Factura.vTieneReciboAsociado Then
            Dim nro As String = Factura.vNroReciboStr
            MessageBox.Show(String.Format("La Factura está asociada a los siguientes Recibos: {0}. " &
                                          "Primero debe eliminar los Recibos para poder continuar.", nro))
            EliminarFactura = False
            Exit Function
        End If
        ' A line whose Pedido_linea id is above zero came from a sales order; this is only a
        ' confirmation, and Button2 (No) is the default so pressing Enter cancels.
        If Factura.lst_FacturaLinea.Exists(Function(x) x.Pedido_linea.id > 0) Then
            Dim nro As String = String.Join(" | ", Factura.lst_FacturaLinea.FindAll(Function(x) x.Pedido_linea.id > 0) _
                                                                           .Select(Function(x) x.Pedido_linea.Pedido.nro).Distinct)
            If MessageBox.Show(String.Format("La factura está asociada al pedido Nro: {0}. " &
                                  "Si elimina la factura, el pedido quedará pendiente de facturar. ¿Desea continuar?", nro), "Atención",
                               MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                EliminarFactura = False
                Exit Function
            End If
        End If
        ' The work-order notice applies only when some line references an orden and there is no
        ' prefactura (Nothing or id 0); texto stays empty, and no dialog appears, unless one of
        ' the cases below matches.
        If Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0) AndAlso (Factura.vUltimaPrefactura Is Nothing OrElse
                                                                              Factura.vUltimaPrefactura.id = 0) Then
            Dim texto As String = ""
            If Factura.tipo_factura = "VENTA" Then
                texto = "SUPERVISADA. Sus productos volverán al depósito de la orden."
            ElseIf Factura.tipo_factura = "NOTA DE CREDITO" Then
                Dim flOrden As modEntities.factura_linea = Factura.lst_FacturaLinea.Find(Function(x) x.orden_id > 0)
                ' For a credit note, the order's invoice lines are sorted newest first and the
                ' first one whose invoice is not annulled is taken; only if that invoice is the
                ' one this note refers to (FacturaDeNota) and the order is SUPERVISADA is the
                ' order announced as going back to ENTREGADA.
                Dim flUltima As modEntities.factura_linea = flOrden.Orden.lst_FacturaLinea.OrderByDescending(Function(fl) fl.Factura.fecha).ToList.Find(Function(l) l.Factura.anulado = 0)
                If flUltima.Factura.id = FacturaDeNota.id Then
                    If flOrden.Orden.v_Estado = "SUPERVISADA" Then
                        texto = "ENTREGADA. Sus productos saldrán del depósito de la orden."
                    End If
                End If
            End If
            If texto <> "" Then
                ' Shown with an OK button only, so it acts as a notice; the function stops only if
                ' the dialog returns something other than OK.
                If MessageBox.Show(String.Format("La orden de trabajo asociada se colocará en estado {0}", texto), "Atención",
                               MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) <> System.Windows.Forms.DialogResult.OK Then
                    EliminarFactura = False
                    Exit Function
                End If
            End If
        End If
        With Factura
            ' First branch: a VENTA with product lines (servicio_id = 0) of work orders already
            ' ENTREGADA and no prefactura. Second branch: any prefactura with id above zero,
            ' whatever the invoice type. Both default to No.
            If .tipo_factura = "VENTA" AndAlso
                    .lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 And x.servicio_id = 0 AndAlso x.Orden.v_Estado = "ENTREGADA") AndAlso
                    (If(.vUltimaPrefactura Is Nothing OrElse .vUltimaPrefactura.id = 0, True, False)) Then
                ' Acá llega si NO existe una Prefactura y la factura está asociada a una o más Orden de Trabajo ENTREGADAS:
                If MessageBox.Show("La factura corresponde a una o más órdenes de trabajo que ya fueron " &
                                   "entregadas. ¿Desea eliminar la factura de todas formas?", "Atención",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    EliminarFactura = False
                    Exit Function
                End If
            ElseIf .vUltimaPrefactura IsNot Nothing AndAlso .vUltimaPrefactura.id > 0 Then
                If MessageBox.Show(String.Format("La factura está asociada a la Prefactura Nro {0}. Si elimina la factura, " &
                                   "la prefactura quedará pendiente a facturar. ¿Desea eliminar la factura de todas formas?", .vUltimaPrefactura.v_PrefijoNro), "Atención",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    EliminarFactura = False
                    Exit Function
                End If
            End If
            ' The log is written before any deletion, while number, date, entity and total can
            ' still be read from the loaded invoice.
            Dim textoLog As String = "ELIMINACION FACTURA " & .nro_factura & ". Fecha: " & .fecha & ". Entidad: " & .AyNentidad & ". Importe: $" & .v_TotalFactura
            Dim log As New modEntities.log("ELIMINACION FACTURA", "factura", .id, textoLog)
            log.Insert(getConn, gettrn)
            'Primero los pagos:
            For Each pag As modEntities.pago In .lst_Pago
                ' Elimino movimiento_comprobante
                For Each mc As modEntities.movimiento_comprobante In pag.PagoTarjeta.lst_MovimientoComprobante
                    ' Each payment is dismantled bottom-up: comprobante movements of the card
                    ' coupon, the card coupon, the current-account coupon, cheque movements then
                    ' the cheque, vale lines then the vale, the digital payment, the pago_cuenta,
                    ' and only at the end the pago row itself.
                    mc.Delete(getConn, gettrn)
                Next
                ' Elimino cupon_tarjeta
                pag.PagoTarjeta.Delete(getConn, gettrn)
                ' Elimino cupon_ctacte
                pag.PagoCtaCte.Delete(getConn, gettrn)
                'Primero elimino los cheques_movimientos y después el cheque:
                For Each chmov As modEntities.cheque_movimiento In pag.ChequeMovimiento.Cheque.lstChequeMovimiento
                    ' Cheque movements go before the cheque so no movement still points to it when
                    ' the cheque is deleted.
                    chmov.Delete(getConn, gettrn)
                Next
                pag.ChequeMovimiento.Cheque.Delete(getConn, gettrn)
                ' Elimino los pago_vale_linea
                For Each vale_linea As modEntities.pago_vale_linea In pag.PagoVale.lstPagoValeLinea
                    vale_linea.Delete(getConn, gettrn)
                Next
                ' Elimino los vale
                pag.PagoVale.Delete(getConn, gettrn)
                ' Elimino pago_digital
                If pag.Forma_pago.tipo.ToUpper = "CUENTA DIGITAL" Then
                    ' The digital payment record is deleted only for payments whose form of
                    ' payment type is CUENTA DIGITAL.
                    pag.PagoDigital.Delete(getConn, gettrn)
                End If
                'Si es p_ctacte, tengo que eliminar el pago_cuenta:
                If pag.PagoCuenta.id > 0 Then
                    ' A pago_cuenta with id above zero marks a current-account payment; its record
                    ' is removed here.
                    pag.PagoCuenta.Delete(getConn, gettrn)
                    ' Y si este pago_cuenta estaba vinculado a una liquidación, tengo que anularlas:
                    If pag.PagoCuenta.orden_pago_id > 0 Then
                        ' Obtengo la orden_pago a liquidar:
                        Dim OrdenPago_Eliminar = New ClsLiquidacionProv
                        ' When that payment was settled in a provider payment order, the whole
                        ' order is removed through a fresh ClsLiquidacionProv.
                        OrdenPago_Eliminar.EliminarOrdenPagoProv(pag.PagoCuenta.OrdenPago)
                    End If
                End If
                ' The pago row goes last, after every instrument that references it.
                pag.Delete(getConn, gettrn)
            Next
            ' Elimino el fiscal_lote_linea:
            Dim flote As New modEntities.fiscal_lote_linea
            ' The fiscal batch line is loaded by invoice id on the connection alone and then
            ' deleted inside the transaction.
            flote.FillByFactura(.id, getConn)
            flote.Delete(getConn, gettrn)

            ' Collects delivery orders whose lines were deleted, at most once per id, so that each
            ' is processed and deleted a single time after the line loop.
            Dim lstOrdenAfectadas As New List(Of modEntities.orden_entrega)
            For Each fl As modEntities.factura_linea In .lst_FacturaLinea
                ' Elimino los créditos/débitos de las líneas de facturas, si los tuviese:
                fl.CredDeb.Delete(getConn, gettrn)
                ' A line can carry a single CredDeb plus a list of them; both are deleted.
                For Each clifldeb In fl.lst_CredDeb
                    clifldeb.Delete(getConn, gettrn)
                Next
                ' Clearing factura_linea_id makes the sales order line pending to invoice again,
                ' as the earlier prompt warned.
                If fl.Pedido_linea.id > 0 Then
                    fl.Pedido_linea.factura_linea_id = 0
                    fl.Pedido_linea.Update(getConn, gettrn)
                End If
                ' Two modes, chosen by vRemitoLineaIdAdic. Zero: the delivery order lines belong
                ' to this invoice, so remitos are annulled, lines deleted and the order queued.
                ' Non-zero: only the links to this invoice are cleared and nothing is deleted or
                ' queued.
                If .v_TieneOrdenDeEntrega OrElse fl.vRemitoLineaIdAdic <> 0 Then
                    ' Desvinculo la fac_linea de la orden_entrega_linea:
                    For Each oel As modEntities.orden_entrega_linea In fl.lst_OrdenEntregaLinea.OrderBy(Function(x) x.Orden_entrega.id).ToList
                        ' Retiro lines, or a pending quantity different from cantidad, mean goods
                        ' already left stock; cantidad 10 with 4 pending means 6 were delivered,
                        ' so the remitos are handled.
                        If oel.lstOrdenEntregaRetiroLinea.Any OrElse oel.v_CantidadPendienteEntrega <> oel.cantidad Then  ' Si entró acá es xq se descontó Stock, y hay que sumar nuevamente
                            For Each crem As modEntities.remito In oel.Orden_entrega.v_lstRemitos
                                If fl.vRemitoLineaIdAdic = 0 Then
                                    ' Se anulan los remitos
                                    Dim clsRem As New ClsRemito
                                    clsRem.Remito = crem
                                    ' Every remito of the delivery order is annulled through
                                    ' ClsRemito.
                                    clsRem.AnularRemito(True, True)
                                Else
                                    ' Se desvincula la fac_linea del CRL
                                    For Each crl As modEntities.remito_linea In crem.lst_RemitoLinea
                                        ' The test runs against all lines of this invoice, not
                                        ' only fl, so any remito line pointing at one of them is
                                        ' unlinked.
                                        If .lst_FacturaLinea.Exists(Function(x) x.id = crl.factura_linea_id) Then
                                            crl.factura_linea_id = 0
                                            crl.Update(ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                        If fl.vRemitoLineaIdAdic = 0 Then
                            oel.Delete(getConn, gettrn)
                        Else
                            oel.factura_linea_id = 0
                            oel.Update(ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                        End If
                        ' Only orders from the zero mode are queued, and each order only once
                        ' thanks to the id check.
                        If Not lstOrdenAfectadas.Exists(Function(x) x.id = oel.Orden_entrega.id) Then
                            If fl.vRemitoLineaIdAdic = 0 Then
                                lstOrdenAfectadas.Add(oel.Orden_entrega)
                            End If
                        End If
                    Next
                End If
                'Re_facturo los prod stk
                If fl.producto_stk_id > 0 Then
                    ' An individually tracked stock item is marked as not sold so it can be sold
                    ' again, except when the line is tied to an added remito line.
                    If fl.vRemitoLineaIdAdic = 0 Then
                        fl.Producto_stk.vendido = 0
                        fl.Producto_stk.Update(getConn, gettrn)
                    End If
                End If
                ' si tenia cheque ajustar su estado anes de eliminar la factura_linea porque quita fkey
                If fl.Cheque_Movimiento.cheque_id > 0 Then
                    ' If the cheque's rejected date equals this movement's timestamp, the
                    ' rejection came from this line and is reset to 1900-01-01.
                    fl.Cheque_Movimiento.Delete(getConn, gettrn)
                    If fl.Cheque_Movimiento.Cheque.rechazado = fl.Cheque_Movimiento.fechahora Then
                        'Si existe un rechazado que es el mismo de movimiento lo desmarca como rechazado
                        fl.Cheque_Movimiento.Cheque.rechazado = CDate("1900-01-01 00:00:00")
                        fl.Cheque_Movimiento.Cheque.Update(getConn, gettrn)
                    End If
                End If

                ' When the line's credit/debit points to an invoice line with delivery order
                ' lines, those lines, and their order if annulled, get anulada reset to the
                ' column's default value.
                If fl.CredDeb IsNot Nothing AndAlso fl.CredDeb.Factura_linea.lst_OrdenEntregaLinea.Any Then
                    For Each oel In fl.CredDeb.Factura_linea.lst_OrdenEntregaLinea
                        oel.anulada = dbCOLUMNS.getDefaultValue(oel.anulada.GetType)
                        If oel.Orden_entrega.vEstaAnulada Then
                            oel.Orden_entrega.anulada = dbCOLUMNS.getDefaultValue(oel.anulada.GetType)
                            oel.Orden_entrega.Update(ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                        End If
                        oel.Update(ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                    Next
                End If

                ' The invoice line is deleted only after every record that references it has been
                ' handled.
                fl.Delete(getConn, gettrn)
            Next

            For Each oe As modEntities.orden_entrega In lstOrdenAfectadas
                ' Only delivery orders that are not annulled get the stock adjustment, for non-stk
                ' product lines that carry a deposit; the order itself is deleted in both cases.
                If Not oe.vEstaAnulada Then
                    ' Si la OE no estaba anulada coloco en NULL se_envia_stk_a_cliente para que vuelva a mandar los productos que sean STOCK.
                    ' Lo de NULL es para que simplemente vuelva a enviar stk a cliente:
                    For Each oel As modEntities.orden_entrega_linea In oe.lstOrdenEntregaLinea.Where(Function(x) x.producto_id > 0 AndAlso Not x.Producto.es_producto_stk).ToList
                        Dim cantSumarStk As Decimal = oel.cantidad
                        ' Si el stk se había enviado al cliente, en esta anulación se retornará la cantidad enviada
                        If oel.deposito_id > 0 Then
                            modEntities.producto_cantidad.ActualizarStkCantidad(ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn, oel.producto_id, IIf(True, -cantSumarStk, cantSumarStk), oel.deposito_id)
                        End If
                    Next
                End If
                oe.lstOrdenEntregaLinea = Nothing
                oe.Delete(getConn, gettrn)
            Next

            'Re_Stockear servicios
            If Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 And x.servicio_id = 0) Then
                Dim srvClosOE As New ClsServicios
                ' Lines are grouped by orden_id so each work order reverts once; three lines of
                ' order 7 and one of order 9 give two VolverEstadoAnterior calls. VENTA reverts to
                ' SUPERVISADA, a credit note on a SUPERVISADA order to ENTREGADA, and any other
                ' case leaves the order as is.
                For Each cls In (From fl In Factura.lst_FacturaLinea Where fl.orden_id > 0 And fl.servicio_id = 0
                                Group fl By fl.orden_id Into Group).Select(Function(g) g.Group.First.Orden).ToList
                    ' One ClsServicios instance is reused, with Orden reassigned on each pass.
                    srvClosOE.Orden = cls
                    Dim accion As String = ""
                    If Factura.tipo_factura = "VENTA" Then
                        accion = "SUPERVISADA"
                    ElseIf Factura.tipo_factura = "NOTA DE CREDITO" AndAlso
                                srvClosOE.Orden.v_Estado = "SUPERVISADA" Then
                        accion = "ENTREGADA"
                    End If
                    If accion <> "" Then
                        srvClosOE.VolverEstadoAnterior(accion)
                    End If

                Next
            End If

            If Factura.vRealAdic Then
                ' Elimino los movimientos
                For Each m As modEntities.movimiento In .lst_movimiento
                    ' Movements are removed only when vRealAdic is set.
                    m.Delete(getConn, gettrn)
                Next
            End If

            ' Stock is restored only when either quantity-based stock parameter is on.
            ' deposito_reservados_id stays 0 unless the invoice is vRealAdic with a
            ' non-credit-note prefactura; then it is read from the branch parameter DEPOSITO
            ' RESERVADOS and must match one of the branch's deposits, or an exception is thrown.
            If modEntities.cfg_Configuracion.Param_USA_PRODUCTO_CANTIDAD OrElse modEntities.cfg_Configuracion.Param_COMBINA_PRODUCTO_STOCK_Y_CANTIDAD Then
                Dim deposito_reservados_id As Integer = 0
                If Factura.vRealAdic AndAlso Factura.vUltimaPrefactura IsNot Nothing AndAlso Factura.vUltimaPrefactura.id > 0 AndAlso Factura.vUltimaPrefactura.tipo_factura <> "NOTA DE CREDITO" Then
                    Dim deposito_reservadosTipo = modEntities.parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", modEntities.ClsVariablesSesion.Instancia.Sucursal.id)
                    If Not modEntities.ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(x) x.id = deposito_reservadosTipo) Then
                        Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf &
                                            "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                    End If
                    deposito_reservados_id = deposito_reservadosTipo
                End If
                Dim lst_producto_cantidad As New List(Of modEntities.producto_cantidad)
                If Factura.vRealAdic Then
                    ' Takes non-stk product lines that have no added remito line; each reuses its
                    ' ProductoCantidad, moves to the reserved deposit when its prefactura line had
                    ' a deposit, copies lot data for lot-controlled products, and is skipped if it
                    ' ends with no deposit.
                    For Each fl As modEntities.factura_linea In Factura.lst_FacturaLinea.FindAll(Function(x) x.producto_id > 0 AndAlso Not x.Producto.es_producto_stk AndAlso x.vRemitoLineaIdAdic = 0).ToList
                        Dim clm As New modEntities.producto_cantidad
                        clm = fl.ProductoCantidad
                        If deposito_reservados_id > 0 AndAlso fl.prefactura_linea_id > 0 AndAlso fl.PrefacturaLinea.deposito_id > 0 Then
                            clm.deposito_id = deposito_reservados_id
                        End If
                        clm.v_factura_linea_id = fl.id
                        If fl.Producto.control_lote Then
                            clm.npVencimientoLote = fl.vVencimientoLote
                            clm.npNroLote = fl.vAdicNroLote
                            clm.npProductoLoteId = fl.ProductoCantidad.npProductoLoteId
                        End If
                        If clm.deposito_id > 0 Then
                            lst_producto_cantidad.Add(clm)
                        End If
                    Next
                End If
                If lst_producto_cantidad.Any Then
                    ' Deleting a sale returns goods (INGRESO); deleting any other type takes them
                    ' out again (EGRESO). Deleting a sale of 5 units adds 5 back to the line's
                    ' deposit.
                    Dim tipo_movimiento_codigo As String = If(.tipo_factura = "VENTA", "INGRESO", "EGRESO")
                    ClsProductoCantidad.ActualizarStock(tipo_movimiento_codigo, "", True, lst_producto_cantidad, Factura, Nothing, Nothing, True)
                End If
            End If

            For Each fimp As modEntities.factura_impuesto In .lst_FacturaImpuesto
                ' Tax lines are deleted before the invoice row.
                fimp.Delete(getConn, gettrn)
            Next

            For Each ltp As modEntities.prefactura In .lst_Prefactura
                ' Each prefactura is unlinked and un-marked as baja so it becomes pending to
                ' invoice again.
                ltp.factura_id = 0
                ltp.baja = False
                ltp.Update(getConn, gettrn)
            Next

            ' Libero el DevengamientoProceso (la entidad Devengamiento no tiene FK, por lo que no necesita ser liberada):
            If .DevengamientoProceso IsNot Nothing AndAlso .DevengamientoProceso.proceso_id > 0 Then
                ' After removing this invoice's process link, the accrual itself is deleted when
                ' no process links remain on it.
                .DevengamientoProceso.Delete(getConn, gettrn)
                If Not .DevengamientoProceso.Devengamiento.lst_DevengamientoProceso.Any Then
                    .DevengamientoProceso.Devengamiento.Delete(getConn, gettrn)
                End If
            End If

            If .lstHojaRutaComprobanteNC.Any Then
                ' A credit note on a route sheet whose unloading was already validated cannot be
                ' removed and throws; otherwise its link on each route sheet is cleared.
                If .lstHojaRutaComprobanteNC.Exists(Function(x) x.Hoja_ruta.v_descargaValidada) Then
                    Throw New Exception("No es posible eliminar la Nota de Crédito." & vbCrLf &
                                    "Está asociada a una o más HR que ya fueron Descargadas/Liquidadas.")
                End If
                For Each hr_compr As modEntities.hoja_ruta_comprobante In .lstHojaRutaComprobanteNC
                    hr_compr.nota_credito_id = 0
                    hr_compr.Update(getConn, gettrn)
                Next
            End If

            ' The invoice row is deleted after its dependents but before its communication, cash
            ' and accounting records.
            .Delete(getConn, gettrn)

            If Factura.vUltimaPrefactura Is Nothing OrElse Factura.vUltimaPrefactura.id = 0 Then
                ' Without a prefactura, the communication line is deleted only when no invoice
                ' still references it, and its communication only when no lines remain.
                If modEntities.factura.FillListByComunicacion_linea(.comunicacion_linea_id, getConn).Count = 0 Then
                    .Comunicacion_linea.Delete(getConn, gettrn)
                    If .Comunicacion_linea.Comunicacion.lst_ComunicacionLinea.Count = 0 Then
                        .Comunicacion_linea.Comunicacion.Delete(getConn, gettrn)
                    End If
                End If
            ElseIf Factura.vUltimaPrefactura IsNot Nothing AndAlso Factura.vUltimaPrefactura.id <> 0 Then
                With Factura.vUltimaPrefactura
                    ' With a prefactura, the first task of its communication line goes back to
                    ' INICIADA, with a note naming the deleted invoice.
                    If .id > 0 And .comunicacion_linea_id > 0 AndAlso .Comunicacion_linea.lst_Tarea.Count <> 0 Then
                        .Comunicacion_linea.lst_Tarea.First.estado = "INICIADA"
                        .Comunicacion_linea.lst_Tarea.First.descripcion += vbNewLine & "Vuelve al estado INICIADA ya que se eliminó la factura Nro.: " & Factura.nro_factura
                        .Comunicacion_linea.lst_Tarea.First.Update(getConn, gettrn)
                    End If
                End With
            End If

            For Each bm As modEntities.billete_movimiento In .Proceso.lstBilleteMovimiento
                ' Each cash bill movement of the process is deleted, and a bill left with no
                ' movements is deleted too.
                bm.Delete(getConn, gettrn)
                If bm.Billete.lst_BilleteMovimiento.Count = 0 Then
                    bm.Billete.Delete(getConn, gettrn)
                End If
            Next

            For Each ldv As modEntities.libro_diario In .Proceso.lst_libro_diario
                ' Journal entries of the invoice's process are removed before the process itself.
                ldv.Delete(getConn, gettrn)
            Next


            ' An annulled invoice also has an annulment process, whose journal entries and the
            ' process itself are deleted.
            If .anulado > 0 Then
                For Each ldv As modEntities.libro_diario In .ProcesoAnulacion.lst_libro_diario
                    ldv.Delete(getConn, gettrn)
                Next
                .ProcesoAnulacion.Delete(getConn, gettrn)
            End If

            ' The process row goes last, once nothing references it.
            .Proceso.Delete(getConn, gettrn)

        End With

        ' True is reached only after every step ran; exceptions thrown above leave the function
        ' without a return value.
        EliminarFactura = True
    End Function
End Class
