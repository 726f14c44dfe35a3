' Annuls a loaded sales document (invoice, benefit order or credit note) and undoes its effects.
' It first asks the user to confirm the consequences for card, cheque, rejected-cheque and
' linked-process data; a No answer throws "Operación cancelada." before anything is written. It
' then records a log entry, an optional communication line and a new annulment process, and
' reverses the ledger entries. Next it restores stock line by line, choosing a deposit for each,
' and reverts delivery orders and remitos. Finally it unlinks prefacturas, stamps the invoice as
' annulled, deletes payment records and reverses gift cards. Because of Option Compare Text,
' literal comparisons such as tipo_factura = "NOTA DE CREDITO" ignore case.
Option Compare Text

Imports modEntities
Imports modEntities.ClsEnumerados.Acceso

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' The deposit ids use 0 to mean "not supplied", which sends a line to the fallback deposit
    ''' rules further down. strErrElvafen is ByRef and carries back any error text from the web
    ''' stock sync. Factura must already be loaded with its payments, lines and processes.
    ''' </summary>
    Public Sub AnularFactura(Optional DepositoProdOTId As Integer = 0, Optional DepositoProdSinOTId As Integer = 0, Optional tieneOrdenesEntrega As Boolean = False, Optional cajaOpId As Integer = 0, Optional strMotivo As String = "", Optional DepositoReservadosId As Integer = 0, Optional ByRef strErrElvafen As String = "")
        Dim strComentario As String
        With Factura
            ' All confirmation prompts run before the first database write, so cancelling at any
            ' of them leaves the invoice untouched.
            If .lst_Pago.Exists(Function(x) x.Forma_pago.tipo = "TARJETA") Then
                If MessageBox.Show("La factura contiene pagos con Tarjeta. Estos cupones serán eliminados. ¿Desea anular la factura de todas formas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                    Throw New Exception("Operación cancelada.")
                End If
            End If
            ' Every cheque payment is checked before the user is asked, so the error lists all
            ' cheques already moved to another cash box rather than stopping at the first one.
            If .lst_Pago.Exists(Function(x) x.Forma_pago.tipo.Contains("CHEQUE")) Then
                Dim strChequeNoAnular As New List(Of String)
                For Each pago In .lst_Pago
                    ' A cheque counts as transferred when transferencia_linea holds any row for
                    ' its id; payments whose cheque id is 0 are skipped.
                    If pago.ChequeMovimiento.Cheque.id > 0 AndAlso transferencia_linea.FillListByCheque(pago.ChequeMovimiento.Cheque.id, getConn).Any Then
                        strChequeNoAnular.Add(pago.ChequeMovimiento.Cheque.nro_cheque)
                    End If
                Next
                If strChequeNoAnular.Any Then
                    Throw New Exception("No se puede anular la factura porque los siguientes cheques ya fueron transferidos a otra caja: " & String.Join(", ", strChequeNoAnular) & ".")
                End If
                If MessageBox.Show("La factura contiene pagos con Cheques. Estos cheques serán eliminados. ¿Desea anular la factura de todas formas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                    Throw New Exception("Operación cancelada.")
                End If
            End If
            ' Lines carrying a cheque movement come from a debit note for a rejected cheque; the
            ' cheque branch of the line loop deletes that movement and clears the rejection.
            If .lst_FacturaLinea.Exists(Function(x) x.Cheque_Movimiento.cheque_id > 0) Then
                If MessageBox.Show("La nota de débito contiene un cheque rechazado. Se va a deshacer el movimiento de rechazo del cheque. ¿Desea anular la factura de todas formas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                    Throw New Exception("Operación cancelada.")
                End If
            End If
            ' The invoice's child processes are collected, plus its own parent process when
            ' proceso_id is set, so the prompt covers both directions.
            Dim lstProceso As New List(Of proceso)
            lstProceso.AddRange(.Proceso.lstProceso)
            If .Proceso.proceso_id > 0 Then
                lstProceso.Add(.Proceso.Proceso)
            End If
            If lstProceso.Count > 0 Then
                Dim strProcesos As String = "Existen uno o más procesos relacionados a la factura: "
                Dim strSeparador As String = ","
                ' With two processes the message reads, for example, "Existen uno o más procesos
                ' relacionados a la factura: RECIBO 0001,REMITO 0002." followed by the question.
                If MessageBox.Show(strProcesos & String.Join(strSeparador, lstProceso.Select(Function(x) x.v_CategoriaNombre & " " & x.comprobante).ToArray) & "." & vbCrLf & "¿Desea continuar?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                    Throw New Exception("Operación cancelada.")
                End If
            End If
            Dim strEstado As String
            ' Only ORDEN BENEFICIO gets its own label; every other type, credit notes included, is
            ' labelled FACTURA VENTA. The label builds the log title, the communication motivo
            ' name and the process category, so those names must exist with exactly this text.
            If Factura.tipo_factura = "ORDEN BENEFICIO" Then
                strEstado = "ORDEN BENEFICIO"
            Else
                strEstado = "FACTURA VENTA"
            End If

            ' The same comment text goes into the log, the communication observaciones and the
            ' process observacion. A motivo, when given, is appended on a new line after trimming.
            strComentario = "ANULACION " & strEstado & " " & .nro_factura & ". Fecha: " & .fecha & ". Entidad: " & .AyNentidad & ". Importe: $" & .v_TotalFactura
            If Not String.IsNullOrWhiteSpace(strMotivo) Then strComentario = strComentario & vbNewLine & "MOTIVO: " & strMotivo.Trim
            ' The invoice id is stored as an additional log field so the entry can be traced back
            ' to the invoice.
            With New log(String.Format("ANULACION {0}", strEstado), "factura", strComentario)
                .setAdicional("id", CStr(Factura.id))
                .Insert(getConn, gettrn)
            End With

            ' The parameter defaults to "0", so communications are written only when it has been
            ' set to "1". A line is added only when the invoice already belongs to a
            ' communication.
            If parametro.GetValor("USA COMUNICACIONES", "0", "Si el sistema utiliza o no comunicaciones en los procesos.") = "1" Then
                If .Comunicacion_linea.comunicacion_id <> 0 Then
                    With New comunicacion_linea
                        .comunicacion_id = Factura.Comunicacion_linea.comunicacion_id
                        .entidad_id = Factura.Cliente.id
                        .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                        ' The motivo is looked up under the same "ANULACION ..." name; a result of
                        ' 0 aborts the annulment with an exception.
                        Dim intMotivoId = motivo.getMotivoId(String.Format("ANULACION {0}", strEstado), 0, "")
                        If intMotivoId = 0 Then Throw New Exception("No se encontró el motivo de comunicación ANULACION FACTURA VENTA")
                        .motivo_id = intMotivoId
                        .valoracion = Factura.Comunicacion_linea.valoracion
                        .observaciones = strComentario
                        .Insert(getConn, gettrn)
                    End With
                End If
            End If

            ' This process stands for the annulment. Its id later becomes the owner of the
            ' reversed ledger rows and the value stored in anulado.
            Dim prc As New proceso(String.Format("ANULACION {0}", strEstado), .nro_factura, .fecha, "")
            prc.observacion = strComentario
            prc.caja_operacion_id = cajaOpId
            prc.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            prc.Insert(getConn, gettrn)

            If Factura.vRealAdic Then
                ' The original process's ledger rows are reloaded, both sides are negated, their
                ' ids are cleared and they are pointed at the new process. For example, debe 100
                ' and haber 0 become debe -100 and haber 0, which cancels the original entry when
                ' it is posted again.
                prc.lst_libro_diario = libro_diario.FillListByProceso(.proceso_id, getConn)
                For Each rowLibroDiario In prc.lst_libro_diario
                    With rowLibroDiario
                        .haber = .haber * -1
                        .debe = .debe * -1
                        .id = 0
                        .proceso_id = prc.id
                    End With
                Next
                libro_diario.AsientoContableTodo(prc.lst_libro_diario, getConn, gettrn)
            End If

            Dim lstProducto_StockIngreso As New List(Of producto_cantidad)
            Dim lstProductoStockIngresoOT As New List(Of producto_cantidad)
            Dim lstRemitoAnulados As New List(Of remito)
            Dim strStock As String
            ' Annulling a credit note takes stock out again (EGRESO). Annulling any other type
            ' puts stock back (INGRESO).
            If .tipo_factura = "NOTA DE CREDITO" Then
                strStock = "EGRESO"
            Else
                strStock = "INGRESO"
            End If
            If Factura.vRealAdic Then
                ' Only lines not tied to a remito line are handled, and only when the caller says
                ' delivery orders exist.
                For Each flRow In .lst_FacturaLinea.FindAll(Function(x) x.vRemitoLineaIdAdic = 0)
                    If tieneOrdenesEntrega Then

                        ' One timestamp is shared by every delivery-order line and order annulled
                        ' for this invoice line, so their annulment dates match.
                        Dim dtmPendientes = ClsMain.FechaHora
                        Dim orden_entreg_lin_Pend As New List(Of orden_entrega)
                        Dim lst_remito_Pend As New List(Of remito)

                        ' Non-annulled delivery-order lines are processed in ascending order of
                        ' how many remitos their order has.
                        For Each rowOrdenEntregaLinea In (From oel As orden_entrega_linea In flRow.lst_OrdenEntregaLinea Where Not oel.Orden_entrega.vEstaAnulada Order By oel.Orden_entrega.v_lstRemitos.Count).ToList

                            ' A pending quantity different from the line quantity means something
                            ' was already delivered, so every non-annulled remito of that order is
                            ' annulled through the stock module.
                            If rowOrdenEntregaLinea.v_CantidadPendienteEntrega <> rowOrdenEntregaLinea.cantidad Then
                                'Revertir remitos
                                For Each rowRemito In rowOrdenEntregaLinea.Orden_entrega.v_lstRemitos.Where(Function(re) Not re.anulado)
                                    Dim objRemito = New modStock.ClsRemito
                                    objRemito.Remito = rowRemito
                                    objRemito.AnularRemito(False, True)
                                    ' The remito and order lists are deduplicated by id, because
                                    ' several lines can point to the same remito or order.
                                    If Not lst_remito_Pend.Exists(Function(re) re.id = rowRemito.id) Then lst_remito_Pend.Add(rowRemito)
                                Next
                            End If

                            rowOrdenEntregaLinea.anulada = dtmPendientes
                            rowOrdenEntregaLinea.Update(getConn, gettrn)
                            If Not orden_entreg_lin_Pend.Exists(Function(x) x.id = rowOrdenEntregaLinea.Orden_entrega.id) Then orden_entreg_lin_Pend.Add(rowOrdenEntregaLinea.Orden_entrega)
                        Next
                        For Each rowOrden_entr In orden_entreg_lin_Pend
                            rowOrden_entr.lstOrdenEntregaLinea = Nothing
                            ' An order is closed and marked annulled only when none of its lines
                            ' remains non-annulled after the updates above.
                            If Not rowOrden_entr.lstOrdenEntregaLinea.Exists(Function(x) Not x.vEstaAnulada) Then
                                rowOrden_entr.anulada = dtmPendientes
                                rowOrden_entr.cerrada = True
                                rowOrden_entr.estado = "CERRADA"
                                rowOrden_entr.Update(getConn, gettrn)
                            End If
                        Next
                        For Each rowRemito In lst_remito_Pend
                            rowRemito.lst_RemitoLinea = Nothing
                            ' A remito is flagged as annulled only when every one of its lines is
                            ' annulled.
                            If Not rowRemito.lst_RemitoLinea.Exists(Function(x) Not x.vEstaAnulada) Then
                                rowRemito.anulado = True
                                rowRemito.Update(getConn, gettrn)
                            End If
                        Next
                    End If
                Next
                ' Each line takes at most one branch: a serialized stock item, a non-serialized
                ' product, a billed work order without a service, or a rejected-cheque movement.
                For Each rowFacturaLinea In .lst_FacturaLinea.FindAll(Function(x) x.vRemitoLineaIdAdic = 0)
                    If rowFacturaLinea.producto_stk_id > 0 AndAlso rowFacturaLinea.Producto_stk.Producto.es_producto_stk Then
                        'El producto puede estar vendido
                        Dim intDepositoId As Integer
                        Dim rowMovimientoPS As New movimiento
                        rowMovimientoPS.fechahora = ClsMain.FechaHora
                        rowMovimientoPS.movimiento_estado_id = movimiento_estado.getIdEstado("ANULACION", strStock)
                        rowMovimientoPS.producto_stk_id = rowFacturaLinea.Producto_stk.id

                        ' Deposit precedence: the caller's no-order deposit, then the order
                        ' deposit, then the reserved deposit for prefactura lines, then the line's
                        ' own deposit for credit notes. After that come the line's deposit when it
                        ' has no order, and finally the deposit of the item's latest movement of
                        ' type strStock. For example, orden_id 5, prefactura 0 and
                        ' DepositoProdOTId 3 give deposit 3.
                        If DepositoProdSinOTId > 0 AndAlso rowFacturaLinea.orden_id = 0 AndAlso rowFacturaLinea.prefactura_linea_id = 0 Then
                            intDepositoId = DepositoProdSinOTId
                        ElseIf DepositoProdOTId > 0 AndAlso rowFacturaLinea.orden_id > 0 AndAlso rowFacturaLinea.prefactura_linea_id = 0 Then
                            intDepositoId = DepositoProdOTId
                        ElseIf DepositoReservadosId > 0 AndAlso rowFacturaLinea.prefactura_linea_id > 0 Then
                            intDepositoId = DepositoReservadosId
                        ElseIf rowFacturaLinea.Factura.tipo_factura = "NOTA DE CREDITO" Then
                            intDepositoId = rowFacturaLinea.deposito_id
                        Else
                            If rowFacturaLinea.deposito_id > 0 AndAlso rowFacturaLinea.orden_id = 0 Then
                                intDepositoId = rowFacturaLinea.deposito_id
                            Else
                                ' Movements are ordered newest first, so First picks the deposit
                                ' of the most recent INGRESO or EGRESO, matching strStock.
                                Dim mvPrim = rowFacturaLinea.Producto_stk.lst_Movimiento.Where(Function(mov) mov.movimiento_estado.tipo = strStock).OrderByDescending(Function(mov) mov.fechahora)
                                Dim depXMov = mvPrim.Select(Function(mov) mov.Deposito)
                                If depXMov IsNot Nothing AndAlso depXMov.Count > 0 Then intDepositoId = depXMov.First.id
                            End If
                        End If


                        ' The chosen deposit must be non-zero and present in lst_Deposito;
                        ' otherwise the exception aborts the whole annulment.
                        If IsNumeric(intDepositoId) AndAlso intDepositoId <> 0 AndAlso ClsEnumerados.Instancia.lst_Deposito.Exists(Function(depx) depx.id = intDepositoId) Then
                            rowMovimientoPS.deposito_id = intDepositoId
                        Else
                            Throw New Exception("No se encontró el depósito para reingresar el producto.")
                        End If


                        rowMovimientoPS.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                        rowMovimientoPS.factura_id = rowFacturaLinea.Factura.id

                        Dim blnStockautomatico = False
                        ' When isStock(0) is true the item is handled as a returnable container.
                        ' An EGRESO movement from the deposit of its last movement is written
                        ' first, and the re-entry movement below is then shifted by
                        ' IncrementarSegundos.
                        If rowFacturaLinea.Producto_stk.isStock(0) Then
                            'Es envase retornable
                            Dim rowMovimientoPS_ER As New movimiento
                            rowMovimientoPS_ER.fechahora = ClsMain.FechaHora
                            rowMovimientoPS_ER.movimiento_estado_id = movimiento_estado.getIdEstado("ANULACION", "EGRESO")
                            rowMovimientoPS_ER.producto_stk_id = rowFacturaLinea.Producto_stk.id

                            rowMovimientoPS_ER.deposito_id = rowFacturaLinea.Producto_stk.vUltimoMovimiento.deposito_id
                            rowMovimientoPS_ER.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            rowMovimientoPS_ER.factura_id = rowFacturaLinea.Factura.id
                            rowMovimientoPS_ER.Insert(getConn, gettrn)
                            blnStockautomatico = True ' segundos para que tenga un momento de diferencia con el ingreso
                        End If
                        ' Annulling a credit note writes no movement for the serialized item; only
                        ' its vendido flag changes.
                        If .tipo_factura <> "NOTA DE CREDITO" Then
                            rowMovimientoPS.Insert(getConn, gettrn)
                            If blnStockautomatico Then rowMovimientoPS.IncrementarSegundos(getConn, gettrn)
                        End If
                        ' Annulling a credit note marks the item as sold again; annulling any
                        ' other type frees it.
                        If .tipo_factura = "NOTA DE CREDITO" Then
                            rowFacturaLinea.Producto_stk.vendido = True
                            rowFacturaLinea.Producto_stk.Update(getConn, gettrn)
                        Else
                            rowFacturaLinea.Producto_stk.vendido = False
                            rowFacturaLinea.Producto_stk.Update(getConn, gettrn)
                        End If
                    ElseIf rowFacturaLinea.producto_id > 0 AndAlso Not rowFacturaLinea.Producto.es_producto_stk Then

                        ' Works like the serialized branch, but every caller-supplied or
                        ' credit-note deposit is skipped when vExcluirMovStockAdic is set. If the
                        ' line has its own deposit, the DEPOSITO RECEPCION PRODUCTOS parameter is
                        ' used instead. If nothing matches, intDepositoId stays 0 and the line is
                        ' left out of the stock update.
                        Dim intDepositoId As Integer

                        If DepositoProdSinOTId > 0 AndAlso rowFacturaLinea.orden_id = 0 AndAlso rowFacturaLinea.prefactura_linea_id = 0 AndAlso Not rowFacturaLinea.vExcluirMovStockAdic Then
                            intDepositoId = DepositoProdSinOTId
                        ElseIf DepositoProdOTId > 0 AndAlso rowFacturaLinea.orden_id > 0 AndAlso rowFacturaLinea.prefactura_linea_id = 0 AndAlso Not rowFacturaLinea.vExcluirMovStockAdic Then
                            intDepositoId = DepositoProdOTId
                        ElseIf DepositoReservadosId > 0 AndAlso rowFacturaLinea.prefactura_linea_id > 0 AndAlso Not rowFacturaLinea.vExcluirMovStockAdic Then
                            intDepositoId = DepositoReservadosId
                        ElseIf rowFacturaLinea.Factura.tipo_factura = "NOTA DE CREDITO" AndAlso Not rowFacturaLinea.vExcluirMovStockAdic Then
                            intDepositoId = rowFacturaLinea.deposito_id
                        ElseIf rowFacturaLinea.deposito_id > 0 Then
                            Dim strDepositorecepcionpredetermiado As String = parametro.GetValor("DEPOSITO RECEPCION PRODUCTOS", "", "Depósito para ingreso de productos.", ClsVariablesSesion.Instancia.Sucursal.id, Logica)
                            ' The parameter must be non-empty, numeric and a known deposit; a
                            ' misconfigured value throws instead of falling back.
                            If Not String.IsNullOrWhiteSpace(strDepositorecepcionpredetermiado) AndAlso IsNumeric(strDepositorecepcionpredetermiado) AndAlso ClsEnumerados.Instancia.lst_Deposito.Exists(Function(de) de.id = strDepositorecepcionpredetermiado) Then
                                intDepositoId = CInt(Val(strDepositorecepcionpredetermiado))
                            Else
                                Throw New Exception("No se encuentra correctamente configurado el parámetro: DEPOSITO RECEPCION PRODUCTOS.")
                            End If
                        End If

                        ' The line's own producto_cantidad receives the chosen deposit plus the
                        ' lot number, expiry and lot id, so the stock update can restore the right
                        ' lot.
                        Dim rowProductoCantidad As New producto_cantidad
                        rowProductoCantidad = rowFacturaLinea.ProductoCantidad
                        rowProductoCantidad.deposito_id = intDepositoId
                        rowProductoCantidad.npVencimientoLote = rowFacturaLinea.vVencimientoLote
                        rowProductoCantidad.npNroLote = rowFacturaLinea.vAdicNroLote
                        rowProductoCantidad.npProductoLoteId = rowFacturaLinea.ProductoCantidad.npProductoLoteId
                        rowProductoCantidad.v_factura_linea_id = rowFacturaLinea.id
                        If intDepositoId > 0 Then lstProducto_StockIngreso.Add(rowProductoCantidad)
                        ' Lines with live delivery-order lines and a deposit are also queued, so
                        ' their reserved quantity can be taken out of the reserved deposit.
                        If rowFacturaLinea.lst_OrdenEntregaLinea.Count > 0 AndAlso rowFacturaLinea.lst_OrdenEntregaLinea.FindAll(Function(x) Not x.vEstaAnulada).Count > 0 AndAlso rowFacturaLinea.deposito_id > 0 Then 'es una entrega
                            lstProductoStockIngresoOT.Add(rowProductoCantidad)
                        End If
                    ElseIf .tipo_factura = "VENTA" And rowFacturaLinea.orden_id > 0 And rowFacturaLinea.servicio_id = 0 Then
                        'Cuando la venta se vuelve a facturar
                        rowFacturaLinea.Orden.facturada = False
                        ' This step applies only to VENTA invoices, and only to lines with an
                        ' order and no service.
                        rowFacturaLinea.Orden.Update(getConn, gettrn)
                    ElseIf rowFacturaLinea.Cheque_Movimiento.cheque_id > 0 Then
                        'Cuando es un cheque
                        rowFacturaLinea.Cheque_Movimiento.Delete(getConn, gettrn)
                        ' The rejection date is reset to 1900-01-01 only when it equals this
                        ' movement's timestamp, meaning the rejection was recorded by the movement
                        ' just deleted.
                        If rowFacturaLinea.Cheque_Movimiento.Cheque.rechazado = rowFacturaLinea.Cheque_Movimiento.fechahora Then
                            rowFacturaLinea.Cheque_Movimiento.Cheque.rechazado = CDate("1900-01-01 00:00:00")
                            rowFacturaLinea.Cheque_Movimiento.Cheque.Update(getConn, gettrn)
                        End If
                    End If
                Next

            End If

            ' When reserved quantities exist, they are taken out of the reserved deposit first,
            ' before the main stock movement for all queued lines runs.
            If lstProducto_StockIngreso.Any Then
                If lstProductoStockIngresoOT.Any Then
                    ' The reserved deposit is read per branch and must belong to the branch's
                    ' deposit list, or the annulment stops.
                    Dim intDepositoReservados = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)
                    If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(x) x.id = intDepositoReservados) Then Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbNewLine & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                    Dim lstProducto_StockIngreso_OT As New List(Of producto_cantidad)
                    For Each prodStk In lstProductoStockIngresoOT
                        ' The reserved-deposit copies carry only product, quantity and invoice
                        ' line id, without lot data.
                        lstProducto_StockIngreso_OT.Add(New producto_cantidad With {.producto_id = prodStk.producto_id, .cantidad = prodStk.cantidad, .deposito_id = CInt(intDepositoReservados), .v_factura_linea_id = prodStk.v_factura_linea_id})
                    Next
                    modStock.ClsProductoCantidad.ActualizarStock("EGRESO", "ANULACION", False, lstProducto_StockIngreso_OT, Factura, Nothing, Nothing, True)
                End If
                modStock.ClsProductoCantidad.ActualizarStock(strStock, "ANULACION", False, lstProducto_StockIngreso, Factura, Nothing, Nothing, True)
            End If
            ' The web stock sync runs only when that configuration flag is on, and its outcome
            ' decides whether the invoice is marked as synced.
            If cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
                actualizarElvafenSimpleCommerce(Factura, Nothing, strErrElvafen, False)
                ' The invoice is flagged as synced only when no error text came back. Any
                ' error text is returned to the caller through strErrElvafen.
                If String.IsNullOrWhiteSpace(strErrElvafen) Then
                    Factura.vElvafenActualizadosAdic = 1
                    Factura.Update(getConn, gettrn)
                End If
            End If
            ' Linked prefacturas are detached and reactivated, so they can be billed again.
            For Each rowPrefactura In .lst_Prefactura
                With rowPrefactura
                    .factura_id = 0
                    .baja = False
                    .Update(getConn, gettrn)
                End With
            Next
            ' anulado stores the annulment process id; a non-zero value marks the invoice as
            ' annulled.
            .anulado = prc.id
            .Update(getConn, gettrn)

            AnularFacturasTransporteDeHoja()

            'Anular los movimientos de pago
            For Each rowPago In .lst_Pago
                ' For each payment, card voucher movements and the card payment are deleted, then
                ' every movement of the cheque and the cheque itself.
                For Each rowMovComp In rowPago.PagoTarjeta.lst_MovimientoComprobante
                    rowMovComp.Delete(getConn, gettrn)
                Next
                rowPago.PagoTarjeta.Delete(getConn, gettrn)

                For Each rowChequeMov In rowPago.ChequeMovimiento.Cheque.lstChequeMovimiento
                    rowChequeMov.Delete(getConn, gettrn)
                Next
                rowPago.ChequeMovimiento.Cheque.Delete(getConn, gettrn)

                ' A payment on account that is tied to a payment order has that order annulled
                ' through the supplier liquidation class.
                If rowPago.PagoCuenta.id > 0 AndAlso rowPago.PagoCuenta.orden_pago_id > 0 Then
                    Dim objLiq As New modTesoreria.ClsLiquidacionProv
                    objLiq.OrdenPago = rowPago.PagoCuenta.OrdenPago
                    objLiq.AnularOrdenDePago()
                End If

                ' A gift card used as payment is credited back with the payment amount,
                ' referencing the original process id.
                If ClsGiftCard.Activo AndAlso rowPago.Forma_pago.tipo.ToUpper = "GIFT CARD" AndAlso rowPago.PagoGiftCard.GiftCard?.id > 0 Then
                    rowPago.PagoGiftCard.GiftCard.Revertir(rowPago.importe, .proceso_id, $"Anulación de la factura {.v_PrefijoTipoNro}", ClsVariablesSesion.Instancia.FechaHora, getConn, gettrn)
                End If
            Next

            If ClsGiftCard.Activo Then
                Dim lstProblemas As New List(Of String)
                For Each rowFacLinea In .lst_FacturaLinea
                    ' Gift cards issued by the invoice lines fall into three cases. Already
                    ' annulled cards are skipped, and partly used ones are only reported: saldo 60
                    ' against importe_inicial 100 is listed. Untouched cards are annulled.
                    For Each gc In gift_card.FillListByFacturaLinea(rowFacLinea.id, getConn)
                        If gc.estado = "ANULADA" Then
                            'Ya está anulada, no hay nada para hacer
                        ElseIf gc.saldo < gc.importe_inicial Then
                            'Se emitió gift card y ya fue utilizado - hay que avisar que deben efectuar la anulación desde la administración gift card.
                            lstProblemas.Add(gc.codigo)
                        Else
                            gc.Anular($"Anulación de la factura {.v_PrefijoTipoNro}", ClsVariablesSesion.Instancia.FechaHora, getConn, gettrn)
                        End If
                    Next
                Next
                If lstProblemas.Any Then
                    ' The warning appears after all other changes have been made and does not
                    ' abort the annulment.
                    MessageBox.Show("La factura emitió gift cards que ya fueron usadas total o parcialmente, así que NO se anularon: " & String.Join(", ", lstProblemas) & "." & vbCrLf & vbCrLf & "Revisá esos casos a mano desde la administración de Gift Cards.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End With

    End Sub
End Class
