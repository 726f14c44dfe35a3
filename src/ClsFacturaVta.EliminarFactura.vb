' Deletes the invoice or credit note held in Factura, together with the records that depend on it.
' It first runs checks: a linked credit note, route sheet or receipt stops the deletion, and
' linked orders, work orders or prefacturas ask the user to confirm. After confirmation it writes
' a log row and deletes child records before their parents, passing the getConn/gettrn pair to
' most calls. It also reverses stock, restores work order and prefactura states, and finally
' removes the invoice, its communication, bill movements, journal entries and process. Option
' Compare Text makes every literal comparison here, such as "VENTA" or "SUPERVISADA",
' case-insensitive.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports modEntities.ClsEnumerados
Imports modEntities.ClsVariablesSesion
Imports modEntities.dbCOLUMNS
Imports modFunciones
Imports modImagenes
Imports modStock

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Returns False with nothing written when a check blocks or the user answers No, and True
    ''' after every step has run. The two Throw statements further down fire after many deletes have
    ''' already been issued, and nothing here catches them, so any rollback is up to the caller.
    ''' </summary>
    Public Function EliminarFactura() As Boolean
        ' The checks run in a set order: the hard blocks (credit note, route sheet, receipts) only
        ' show a message and exit, and the confirmation prompts come after them.
        If Factura.v_isHaveNotaCredito = True Then
            'IMPEDIMOS ELIMINAR SI ESTA ASOCIADA A UNA NC
            Dim NroNC As String = Factura.vNroNotaCredito
            MessageBox.Show($"La Factura está asociada a la Nota de Crédito Nro: {NroNC}. Primero debe eliminar la NC para poder continuar.")
            Return False
        Else
            ' Route sheet numbers are deduplicated. For example, three links to sheet 12 and one
            ' to sheet 15 show "12 | 15".
            If Factura.lstHojaRutaComprobante.Any Then
                'CONTROLAMOS SI TIENE ASOCIADO ALGUNA HR
                Dim strHR As String = String.Join(" | ", Factura.lstHojaRutaComprobante.Select(Function(x) x.Hoja_ruta.nro).Distinct)
                MessageBox.Show($"La Factura está asociada a la Hoja de Ruta Nro: {strHR}. Primero debe quitar la Factura de la HR para poder continuar.")
                Return False
            Else
                ' Receipts block the deletion in the same way, and the user must delete them
                ' first.
                If Factura.vTieneReciboAsociado Then
                    Dim strRecibos As String = Factura.vNroReciboStr
                    MessageBox.Show($"La Factura está asociada a los siguientes Recibos: {strRecibos}. Primero debe eliminar los Recibos para poder continuar.")
                    Return False
                End If

                'VERIFICAMOS SI LA FACTURA TIENE PEDIDOS ASOCIADOS
                If Factura.lst_FacturaLinea.Exists(Function(x) x.Pedido_linea.id > 0) Then
                    ' Only lines tied to an order line (id > 0) contribute, and each order number
                    ' appears once because of Distinct.
                    Dim strPedidosNro As String = String.Join(" | ", Factura.lst_FacturaLinea.FindAll(Function(x) x.Pedido_linea.id > 0).Select(Function(x) x.Pedido_linea.Pedido.nro).Distinct)
                    ' Button2 is the default, so pressing Enter answers No and cancels.
                    If MessageBox.Show($"La factura está asociada al pedido Nro: {strPedidosNro}. Si elimina la factura, el pedido quedará pendiente de facturar. ¿Desea continuar?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        Return False
                    End If
                End If

                ' This notice about the work order state is shown only when there is no prefactura
                ' (Nothing or id 0). Invoices that come from a prefactura get the prefactura
                ' prompt further down instead.
                If Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0) Then
                    Dim strLeyenda As String
                    If IsNothing(Factura.vUltimaPrefactura) OrElse Factura.vUltimaPrefactura.id = 0 Then
                        strLeyenda = ""
                        ' Deleting a sale sends the work order back to SUPERVISADA, which is the
                        ' same rule applied later by VolverEstadoAnterior.
                        If factura.tipo_factura = "VENTA" Then
                            strLeyenda = "SUPERVISADA. Sus productos volverán al depósito de la orden."
                        ElseIf Factura.tipo_factura = "NOTA DE CREDITO" Then
                            ' For a credit note, only the first line that carries a work order is
                            ' inspected.
                            Dim fdv = Factura.lst_FacturaLinea.Find(Function(x) x.orden_id > 0)
                            ' The order's invoice lines are sorted newest invoice date first, and
                            ' the first non-voided invoice is taken. If that invoice is
                            ' FacturaDeNota and the order is SUPERVISADA, the order will return to
                            ' ENTREGADA.
                            If (From l In fdv.Orden.lst_FacturaLinea Order By l.Factura.fecha Descending).ToList.Find(Function(l) l.Factura.anulado = 0).Factura.id = FacturaDeNota.id AndAlso fdv.Orden.v_Estado = "SUPERVISADA" Then
                                strLeyenda = "ENTREGADA. Sus productos saldrán del depósito de la orden."
                            End If
                        End If
                        ' An empty legend shows no message. Otherwise the dialog is informational,
                        ' and any answer other than OK stops the deletion.
                        If strLeyenda <> "" AndAlso MessageBox.Show($"La orden de trabajo asociada se colocará en estado {strLeyenda}", "Atención", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) <> DialogResult.OK Then
                            Return False
                        End If
                    End If
                End If

                With Factura
                    'VERIFICAMOS SI LA FACTURA TIENE ORDENES ASOCIADA
                    If .tipo_factura = "VENTA" Then
                        ' This applies to sale lines tied to a work order but not to a service,
                        ' where the order has already been delivered. As with the earlier notice,
                        ' it is skipped when a prefactura exists.
                        If .lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 And x.servicio_id = 0 AndAlso x.Orden.v_Estado = "ENTREGADA") Then
                            If IsNothing(.vUltimaPrefactura) OrElse .vUltimaPrefactura.id = 0 Then
                                If MessageBox.Show("La factura corresponde a una o más órdenes de trabajo que ya fueron entregadas. ¿Desea eliminar la factura de todas formas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                                    Return False
                                End If
                            End If
                        End If
                    End If

                    'VERIFICAMOS SI VIENE DE PREFACTURA
                    If IsNothing(.vUltimaPrefactura) = False AndAlso .vUltimaPrefactura.id > 0 Then
                        ' The prefactura is not deleted. Its lines are set back to pending further
                        ' down.
                        If MessageBox.Show($"La factura está asociada a la Prefactura Nro {.vUltimaPrefactura.v_PrefijoNro}. Si elimina la factura, la prefactura quedará pendiente a facturar. ¿Desea eliminar la factura de todas formas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                            Return False
                        End If
                    End If

                    ' This builds the log summary, for example "ELIMINACION FACTURA 123. Fecha: …
                    ' Entidad: … Importe: $1500".
                    Dim strResumen As String = "ELIMINACION FACTURA " & .nro_factura & ". Fecha: " & .fecha & ". Entidad: " & .AyNentidad & ". Importe: $" & .v_TotalFactura
                    Dim objLog As New modEntities.log("ELIMINACION FACTURA", "factura", .id, strResumen)
                    ' The log row is inserted before any delete, through the same connection and
                    ' transaction pair.
                    objLog.Insert(getConn, gettrn)
                    'EN ESTA PRIMERO ELIMINAMOS : CREDITOS/DEBITOS - PAGOS (SEGUN SU TIPO) - ORDENES DE ENTREGA Y SUS PRODUCTOS
                    Dim lstOECheck As New List(Of modEntities.orden_entrega)

                    ' For each payment, every sub-record is deleted before its parent: card
                    ' movements before the card, cheque movements before the cheque, voucher lines
                    ' before the voucher, and finally the payment itself. The card,
                    ' current-account, cheque and voucher parts are deleted unconditionally. The
                    ' digital part is deleted only for the CUENTA DIGITAL form, and the account
                    ' part only when its id > 0.
                    For Each pago As modEntities.pago In .lst_Pago
                        For Each movTarjeta In pago.PagoTarjeta.lst_MovimientoComprobante
                            movTarjeta.Delete(getConn, gettrn)
                        Next
                        pago.PagoTarjeta.Delete(getConn, gettrn)
                        pago.PagoCtaCte.Delete(getConn, gettrn)
                        For Each mov In pago.ChequeMovimiento.Cheque.lstChequeMovimiento
                            mov.Delete(getConn, gettrn)
                        Next
                        pago.ChequeMovimiento.Cheque.Delete(getConn, gettrn)
                        For Each pvl In pago.PagoVale.lstPagoValeLinea
                            pvl.Delete(getConn, gettrn)
                        Next
                        pago.PagoVale.Delete(getConn, gettrn)
                        If pago.Forma_pago.tipo.ToUpper = "CUENTA DIGITAL" Then pago.PagoDigital.Delete(getConn, gettrn)
                        If pago.PagoCuenta.id > 0 Then
                            pago.PagoCuenta.Delete(getConn, gettrn)
                            ' When the account payment came from a supplier payment order, that
                            ' order is removed through ClsLiquidacionProv. This call gets no
                            ' connection or transaction argument.
                            If pago.PagoCuenta.orden_pago_id > 0 Then
                                Dim objLiquidacionProv As New modTesoreria.ClsLiquidacionProv()
                                objLiquidacionProv.EliminarOrdenPagoProv(pago.PagoCuenta.OrdenPago)
                            End If
                        End If
                        pago.Delete(getConn, gettrn)
                    Next

                    'ELIMINAMOS LOTÉS FISCALES
                    With New modEntities.fiscal_lote_linea
                        ' The fiscal lot lines are loaded by invoice id using only the connection,
                        ' and then deleted inside the transaction.
                        .FillByFactura(Factura.id, getConn)
                        .Delete(getConn, gettrn)
                    End With

                    '20/01/2021 SI LA FACTURA TIENE CUALQUIER CRED_DEB O PRODUCTO SERVICIO CON ORDEN DE ENTREGA NO SALIMOS
                    For Each fl As modEntities.factura_linea In .lst_FacturaLinea
                        'Eliminamos el crédito debito
                        fl.CredDeb.Delete(getConn, gettrn)
                        'ELIMINAMOS TODOS LOS CREDITOS Y DEBITOS ASOCIADOS A UNA FC
                        For Each cd In fl.lst_CredDeb
                            cd.Delete(getConn, gettrn)
                        Next
                        ' The order line is unlinked (factura_linea_id = 0) rather than deleted,
                        ' which leaves the order pending to invoice, as the earlier prompt warned.
                        If fl.Pedido_linea.id > 0 Then
                            fl.Pedido_linea.factura_linea_id = 0
                            fl.Pedido_linea.Update(getConn, gettrn)
                        End If
                        ' Delivery orders are processed when the invoice has any delivery order or
                        ' when this line has a nonzero vRemitoLineaIdAdic.
                        If .v_TieneOrdenDeEntrega OrElse fl.vRemitoLineaIdAdic <> 0 Then
                            'ELIMINAMOS LA ORDEN DE ENTREGA COMPLETA
                            For Each oels In fl.lst_OrdenEntregaLinea.OrderBy(Function(oel) oel.Orden_entrega.v_lstRemitos.Count).ToList
                                ' A line counts as physically delivered if it has pickup lines or
                                ' if its pending quantity differs from its quantity. For example,
                                ' quantity 10 with 4 pending means 6 left, so its remitos are
                                ' reversed.
                                If oels.lstOrdenEntregaRetiroLinea.Any OrElse oels.v_CantidadPendienteEntrega <> oels.cantidad Then
                                    'YA FUE ENTREGADA FISICAMENTE POR LO QUE SACAMOS DEL STOCK E INGRESA CANTIDAD AL SISTEMA
                                    For Each remito As modEntities.remito In oels.Orden_entrega.v_lstRemitos
                                        ' With vRemitoLineaIdAdic = 0, the whole remito is
                                        ' annulled through AnularRemito(True, True). Otherwise the
                                        ' remito is kept, and only its lines that point at any
                                        ' line of this invoice are unlinked.
                                        If fl.vRemitoLineaIdAdic = 0 Then
                                            'QUITAMOS LA MERCADERIA DE STOCK Y LO PASA TODO A CANTIDAD EN EL SISTEMA
                                            Dim objRemito As New modStock.ClsRemito With {.Remito = remito}
                                            objRemito.AnularRemito(True, True)
                                        Else
                                            For Each rl As modEntities.remito_linea In remito.lst_RemitoLinea
                                                ' The match is against all lines of the invoice, not
                                                ' only fl, so a remito line tied to a sibling line
                                                ' is also unlinked here.
                                                If .lst_FacturaLinea.Exists(Function(x) x.id = rl.factura_linea_id) Then
                                                    rl.factura_linea_id = 0
                                                    rl.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                                                End If
                                            Next
                                        End If

                                    Next
                                End If
                                ' The same rule applies as for the remitos: a delivery order line
                                ' is deleted when there is no additional remito, and only unlinked
                                ' from the invoice line otherwise.
                                If fl.vRemitoLineaIdAdic = 0 Then
                                    oels.Delete(getConn, gettrn)
                                Else
                                    oels.factura_linea_id = 0
                                    oels.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                                End If
                                ' Only delivery orders whose lines were deleted are queued, once
                                ' per id, for the check after the loop.
                                If lstOECheck.Exists(Function(x) x.id = oels.Orden_entrega.id) = False AndAlso fl.vRemitoLineaIdAdic = 0 Then
                                    lstOECheck.Add(oels.Orden_entrega)
                                End If
                            Next

                        End If
                        ' The serialized stock item is marked as not sold so it can be sold again.
                        ' This is skipped for lines that come through an additional remito.
                        If fl.producto_stk_id > 0 AndAlso fl.vRemitoLineaIdAdic = 0 Then
                            fl.Producto_stk.vendido = False
                            fl.Producto_stk.Update(getConn, gettrn)
                        End If
                        If fl.Cheque_Movimiento.cheque_id > 0 Then
                            fl.Cheque_Movimiento.Delete(getConn, gettrn)
                            ' If the cheque's rejection date equals this movement's timestamp, the
                            ' rejection was recorded by this movement. The code then writes
                            ' 1900-01-01 into rechazado and saves the cheque.
                            If fl.Cheque_Movimiento.Cheque.rechazado = fl.Cheque_Movimiento.fechahora Then
                                fl.Cheque_Movimiento.Cheque.rechazado = CDate("1900-01-01 00:00:00")
                                fl.Cheque_Movimiento.Cheque.Update(getConn, gettrn)
                            End If
                        End If
                        ' For the line that the credit/debit points to, each delivery order line
                        ' is un-annulled. Its delivery order is also un-annulled when it is marked
                        ' annulled, so those deliveries become active again.
                        If IsNothing(fl.CredDeb) = False AndAlso fl.CredDeb.Factura_linea.lst_OrdenEntregaLinea.Any Then
                            For Each oel In fl.CredDeb.Factura_linea.lst_OrdenEntregaLinea
                                ' The anulada field is set to whatever getDefaultValue returns for
                                ' the field's own type.
                                oel.anulada = getDefaultValue(oel.anulada.GetType)
                                If oel.Orden_entrega.vEstaAnulada Then
                                    oel.Orden_entrega.anulada = getDefaultValue(oel.anulada.GetType)
                                    oel.Orden_entrega.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                                End If
                                oel.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                            Next
                        End If
                        ' The invoice line row is deleted only after all records that depend on it
                        ' have been handled.
                        fl.Delete(getConn, gettrn)
                    Next

                    'CHECKEAMOS SI LAS ORDENES ESTAN ANULADAS POR TENER TODAS SUS LINEAS SUPERVISADAS
                    'y tambien si la entregamos y se le da salida al stock la entrega
                    For Each oec In lstOECheck
                        ' This applies to queued delivery orders that are still active. IIf with a
                        ' True condition always passes -cantidad, so a line of 3 units lowers that
                        ' deposit's quantity by 3. Lines without a deposit are skipped.
                        If oec.vEstaAnulada = False Then
                            For Each oels In oec.lstOrdenEntregaLinea.Where(Function(x) x.producto_id > 0 AndAlso x.Producto.es_producto_stk = False).ToList
                                Dim cantidad As Decimal = oels.cantidad
                                'ACTUALIZAMOS STOCK
                                If oels.deposito_id > 0 Then modEntities.producto_cantidad.ActualizarStkCantidad(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn, oels.producto_id, IIf(True, -cantidad, cantidad), oels.deposito_id)
                            Next
                        End If
                        ' The line list is cleared before the delivery order row is deleted. Its
                        ' lines were already deleted in the loop above.
                        oec.lstOrdenEntregaLinea = Nothing
                        oec.Delete(getConn, gettrn)
                    Next

                    If Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 And x.servicio_id = 0) Then
                        Dim objServ As New modServicios.ClsServicios
                        Dim strLeyenda As String

                        ' Lines are grouped by orden_id, and the first line's Orden is taken, so
                        ' each work order is processed once. For example, three lines on order 7
                        ' and one on order 9 give two iterations.
                        For Each iOrden In (From fl In Factura.lst_FacturaLinea Where fl.orden_id > 0 And fl.servicio_id = 0 Group fl By fl.orden_id Into Group).Select(Function(x) x.Group.First.Orden).ToList
                            objServ.Orden = iOrden
                            strLeyenda = ""
                            ' Deleting a sale returns the order to SUPERVISADA. Deleting a credit
                            ' note returns it to ENTREGADA only when it is currently SUPERVISADA.
                            ' Any other case leaves the order unchanged.
                            If factura.tipo_factura = "VENTA" Then
                                strLeyenda = "SUPERVISADA"
                            ElseIf factura.tipo_factura = "NOTA DE CREDITO" Then
                                If objServ.Orden.v_Estado = "SUPERVISADA" Then
                                    strLeyenda = "ENTREGADA"
                                End If
                            End If
                            If strLeyenda <> "" Then
                                objServ.VolverEstadoAnterior(strLeyenda)
                            End If
                        Next
                    End If

                    ' Merchandise movements are removed only for invoices where vRealAdic is set.
                    ' Every movement in lst_movimiento is deleted.
                    If Factura.vRealAdic Then
                        'ELIMINAMOS TODOS LOS MOVIMIENTOS DE MERCADERIA ASOCIADOS A LA FACTURA
                        For Each produm In .lst_movimiento
                            If produm.producto_stk_id = 0 Then
                                produm.Delete(getConn, gettrn)
                            Else
                                produm.Delete(getConn, gettrn)
                            End If
                        Next
                    End If
                    ' The quantity-based stock is reversed when either configuration flag is on.
                    If modEntities.cfg_Configuracion.Param_USA_PRODUCTO_CANTIDAD OrElse modEntities.cfg_Configuracion.Param_COMBINA_PRODUCTO_STOCK_Y_CANTIDAD Then
                        Dim lstPC As New List(Of modEntities.producto_cantidad)
                        Dim deposito_id_reserva As Integer = 0
                        'vemos si esta facturando una entrega de productos stock reservados en el deposito general
                        If Factura.vRealAdic AndAlso IsNothing(Factura.vUltimaPrefactura) = False AndAlso Factura.vUltimaPrefactura.id > 0 AndAlso factura.vUltimaPrefactura.tipo_factura <> "NOTA DE CREDITO" Then
                            ' The parameter is read per branch (sucursal) and must match one of
                            ' the branch's deposits.
                            Dim idDepReserv = modEntities.parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", modEntities.ClsVariablesSesion.Instancia.Sucursal.id)
                            If modEntities.ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(x) x.id = idDepReserv) = False Then
                                ' This exception fires after payments, lines and delivery orders
                                ' have already been deleted in this call.
                                Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." + vbCrLf + "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                            End If
                            deposito_id_reserva = idDepReserv
                        End If

                        If Factura.vRealAdic Then
                            'AJUSTAMOS EL STOCK POR PRODUCTO CANTIDAD
                            For Each fl In Factura.lst_FacturaLinea.FindAll(Function(x) x.producto_id > 0 AndAlso x.Producto.es_producto_stk = False AndAlso x.vRemitoLineaIdAdic = 0).ToList
                                Dim ProdStkCant = New modEntities.producto_cantidad
                                ' The New instance is replaced at once by the line's own
                                ' ProductoCantidad object, and the changes below are made on that
                                ' object.
                                ProdStkCant = fl.ProductoCantidad
                                ' Lines that came from a prefactura line with a deposit are moved
                                ' to the reserved deposit instead of their own.
                                If deposito_id_reserva > 0 AndAlso fl.prefactura_linea_id > 0 AndAlso fl.PrefacturaLinea.deposito_id > 0 Then
                                    ProdStkCant.deposito_id = deposito_id_reserva
                                End If
                                ProdStkCant.v_factura_linea_id = fl.id
                                If fl.Producto.control_lote Then
                                    ProdStkCant.npVencimientoLote = fl.vVencimientoLote
                                    ProdStkCant.npNroLote = fl.vAdicNroLote
                                    ProdStkCant.npProductoLoteId = fl.ProductoCantidad.npProductoLoteId
                                End If
                                ' Entries with no deposit are left out of the stock update.
                                If ProdStkCant.deposito_id > 0 Then lstPC.Add(ProdStkCant)
                            Next
                        End If

                        If lstPC.Any Then
                            ' Deleting a sale puts the goods back (INGRESO), and deleting a credit
                            ' note takes them out (EGRESO). Nothing is called when the list is
                            ' empty.
                            modStock.ClsProductoCantidad.ActualizarStock(If(.tipo_factura = "VENTA", "INGRESO", "EGRESO"), "", True, lstPC, Factura, Nothing, Nothing, True)
                        End If
                    End If
                    'ELIMINAMOS LAS BONIFICACIONES DE LA FACTURA ACTUAL
                    'LAS BONIFICACIONES APLICADAS A OTRAS FACTURAS SE ELIMINAN EN LA ELIMINACION DE SUS FACTURAS
                    For Each bon In .lst_FacturaImpuesto
                        ' Only this invoice's own rows in lst_FacturaImpuesto are deleted here.
                        bon.Delete(getConn, gettrn)
                    Next
                    '19-07-2021 GUARDAMOS LA FACTURACION EN PREFACTURA POR SI SE ARREPIENTEN
                    For Each pfl In .lst_Prefactura
                        ' Prefactura lines are unlinked and un-cancelled so they can be invoiced
                        ' again.
                        pfl.factura_id = 0
                        pfl.baja = False
                        pfl.Update(getConn, gettrn)
                    Next

                    ' This undoes the devengamiento. The parent devengamiento is deleted once its
                    ' process list is empty after this delete.
                    If IsNothing(.DevengamientoProceso) = False AndAlso .DevengamientoProceso.proceso_id > 0 Then
                        '16/02/2024 DESHACEMOS EL DEVENGAMIENTO
                        .DevengamientoProceso.Delete(getConn, gettrn)
                        If .DevengamientoProceso.Devengamiento.lst_DevengamientoProceso.Any = False Then
                            .DevengamientoProceso.Devengamiento.Delete(getConn, gettrn)
                        End If
                    End If

                    ' For a credit note, its links to route sheets are cleared. The deletion is
                    ' refused if any of those sheets already has a validated discharge.
                    If .lstHojaRutaComprobanteNC.Any() Then
                        If .lstHojaRutaComprobanteNC.Exists(Function(x) x.Hoja_ruta.v_descargaValidada) Then
                            ' This also throws after most dependent rows have already been
                            ' deleted.
                            Throw New Exception("No es posible eliminar la Nota de Crédito." + vbCrLf + "Está asociada a una o más HR que ya fueron Descargadas/Liquidadas.")
                        Else
                            For Each hrc In .lstHojaRutaComprobanteNC
                                hrc.nota_credito_id = 0
                                hrc.Update(getConn, gettrn)
                            Next
                        End If
                    End If

                    ' The invoice row itself is deleted. The remaining steps clean up records that
                    ' the invoice referenced.
                    .Delete(getConn, gettrn)

                    ' Without a prefactura, the communication line is removed only when no invoice
                    ' still references it. Its communication is removed when no lines are left.
                    If IsNothing(Factura.vUltimaPrefactura) OrElse Factura.vUltimaPrefactura.id = 0 Then
                        '06/11/2023 DESHACEMOS LA COMUNICACION ASOCIADA A LA FC
                        If modEntities.factura.FillListByComunicacion_linea(.comunicacion_linea_id, getConn).Count = 0 Then
                            .Comunicacion_linea.Delete(getConn, gettrn)
                            If .Comunicacion_linea.Comunicacion.lst_ComunicacionLinea.Count = 0 Then
                                .Comunicacion_linea.Comunicacion.Delete(getConn, gettrn)
                            End If
                        End If
                    ElseIf IsNothing(Factura.vUltimaPrefactura) = False AndAlso Factura.vUltimaPrefactura.id <> 0 Then
                        ' When the invoice came from a prefactura, the first task of the
                        ' prefactura's communication line is reopened as INICIADA, and a note
                        ' naming the deleted invoice number is appended.
                        With Factura.vUltimaPrefactura
                            If .id > 0 And .comunicacion_linea_id > 0 AndAlso .Comunicacion_linea.lst_Tarea.Count <> 0 Then
                                .Comunicacion_linea.lst_Tarea.First.estado = "INICIADA"
                                .Comunicacion_linea.lst_Tarea.First.descripcion &= vbCrLf & "Vuelve al estado INICIADA ya que se eliminó la factura Nro.: " & Factura.nro_factura
                                .Comunicacion_linea.lst_Tarea.First.Update(getConn, gettrn)
                            End If

                        End With
                    End If

                    '12/02/2019 ELIMINAMOS LOS MOVIMIENTOS DE BILLETE DE ESTA FACTURA
                    For Each bm In .Proceso.lstBilleteMovimiento
                        ' After each bill movement is deleted, its bill is removed when it has no
                        ' movements left.
                        bm.Delete(getConn, gettrn)
                        If bm.Billete.lst_BilleteMovimiento.Count = 0 Then
                            bm.Billete.Delete(getConn, gettrn)
                        End If
                    Next

                    ' The journal entries of the invoice's process are deleted before the process
                    ' itself.
                    For Each ld In .Proceso.lst_libro_diario
                        ld.Delete(getConn, gettrn)
                    Next

                    ' A voided invoice (anulado > 0) also has a voiding process. Its journal
                    ' entries and the process row are removed.
                    If .anulado > 0 Then
                        For Each ld In .ProcesoAnulacion.lst_libro_diario
                            ld.Delete(getConn, gettrn)
                        Next
                        .ProcesoAnulacion.Delete(getConn, gettrn)
                    End If

                    ' The process row is deleted last, after everything that hangs from it.
                    .Proceso.Delete(getConn, gettrn)
                End With

                ' Reached only when no check stopped the deletion and no exception was thrown.
                Return True
            End If
        End If
    End Function


End Class
