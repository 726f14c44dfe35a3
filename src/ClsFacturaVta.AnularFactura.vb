' Voids a sales invoice (also used for credit notes and "ORDEN BENEFICIO" documents) held in the
' class's Factura. Each write passes getConn and gettrn. The method first asks the user to confirm
' or blocks the void, and makes no writes until these checks pass. It then writes an audit log and
' an optional communication record, and inserts an annulment proceso whose id tags the reversed
' accounting entries and becomes Factura.anulado. After that it undoes delivery orders, remitos
' and stock, frees prefacturas, deletes payment records and reverts gift cards. Option Compare
' Text makes the = and <> string tests below case-insensitive; String.Contains and ToUpper are not
' affected by it.
Option Compare Text

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain


    ''' <summary>
    ''' The three deposit ids choose where returned goods go; 0 means not supplied, and the line's
    ''' own data or parameters decide instead. cajaOpId is stored on the annulment proceso.
    ''' strMotivo is appended to the audit text when not blank. strErrElvafen receives any error
    ''' from the online store update.
    ''' </summary>
    Public Sub AnularFactura(Optional DepositoProdOTId As Integer = 0, Optional DepositoProdSinOTId As Integer = 0, Optional tieneOrdenesEntrega As Boolean = False, Optional cajaOpId As Integer = 0, Optional strMotivo As String = "", Optional DepositoReservadosId As Integer = 0, Optional ByRef strErrElvafen As String = "")
#Region "Control"
        ' Everything up to the log insert only reads data or asks the user, so throwing here
        ' aborts before anything has been written.
        With Factura
            ' The confirmation is asked only when a card payment exists; AndAlso skips the dialog
            ' otherwise. Button2 makes "No" the default answer.
            If .lst_Pago.Exists(Function(x) x.Forma_pago.tipo = "TARJETA") _
                AndAlso MessageBox.Show("La factura contiene pagos con Tarjeta. Estos cupones serán eliminados. ¿Desea anular la factura de todas formas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                ' Cancelling is signalled by throwing; the caller receives the exception with this
                ' text.
                Throw New Exception("Operación cancelada.")
            End If

            ' Contains is an ordinal, case-sensitive substring test, so any payment type whose
            ' text includes "CHEQUE" in capitals matches.
            If .lst_Pago.Exists(Function(x) x.Forma_pago.tipo.Contains("CHEQUE")) Then

                ' Holds check numbers (nro_cheque), not ids; they only feed the error message.
                Dim lstChequeIdProcTransf As List(Of String) = New List(Of String)
                For Each i_pago In .lst_Pago

                    ' Payments whose check id is not positive carry no check and are skipped.
                    If i_pago.ChequeMovimiento.Cheque.id > 0 Then

                        ' A transfer line referencing the check means it already moved to another
                        ' cash box. Every such check is collected before failing, so one message
                        ' names all of them.
                        If modEntities.transferencia_linea.FillListByCheque(i_pago.ChequeMovimiento.Cheque.id, getConn).Any Then
                            lstChequeIdProcTransf.Add(i_pago.ChequeMovimiento.Cheque.nro_cheque)
                        End If

                    End If

                Next

                ' Transferred checks block the void outright, with no option to continue, and the
                ' prompt below is shown only when none were transferred.
                If lstChequeIdProcTransf.Any Then
                    Throw New Exception("No se puede anular la factura porque los siguientes cheques ya fueron transferidos a otra caja: " & String.Join(", ", lstChequeIdProcTransf) & ".")
                End If


                If MessageBox.Show("La factura contiene pagos con Cheques. Estos cheques serán eliminados. ¿Desea anular la factura de todas formas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Throw New Exception("Operación cancelada.")
                End If
            End If

            ' Invoice lines that carry a check movement belong to a bounced-check debit note; that
            ' movement is deleted and the rejection date reset in the stock/lines pass further
            ' down.
            If .lst_FacturaLinea.Exists(Function(x) x.Cheque_Movimiento.cheque_id > 0) _
                AndAlso MessageBox.Show("La nota de débito contiene un cheque rechazado. Se va a deshacer el movimiento de rechazo del cheque. ¿Desea anular la factura de todas formas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Throw New Exception("Operación cancelada.")
            End If
        End With

        ' Gathers the processes listed on Factura.Proceso plus the parent process itself when
        ' proceso_id is positive. For example, two listed processes and a parent give three names
        ' in the prompt.
        Dim lstProceso As New List(Of modEntities.proceso)
        lstProceso.AddRange(Factura.Proceso.lstProceso)
        If Factura.Proceso.proceso_id > 0 Then
            lstProceso.Add(Factura.Proceso.Proceso)
        End If

        If lstProceso.Count > 0 Then
            Dim strMsgProcRelacionados As String = "Existen uno o más procesos relacionados a la factura: "
            Dim strSeparador As String = ","
            ' Names are joined with a bare comma; each one is the category name, a space and the
            ' comprobante.
            If MessageBox.Show(strMsgProcRelacionados & String.Join(strSeparador, lstProceso.Select(Function(x) x.v_CategoriaNombre & " " & x.comprobante).ToArray) & "." & vbCrLf & "¿Desea continuar?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Throw New Exception("Operación cancelada.")
            End If
        End If
#End Region

        Dim strCatTit As String = ""
        ' Only "ORDEN BENEFICIO" gets its own title; every other type, credit notes included, uses
        ' "FACTURA VENTA". This title feeds the log name, the motivo lookup and the proceso
        ' category.
        If Factura.tipo_factura = "ORDEN BENEFICIO" Then
            strCatTit = "ORDEN BENEFICIO"
        Else
            strCatTit = "FACTURA VENTA"
        End If

        ' The same text is stored on the log, the communication line and the annulment proceso.
        Dim observaciones As String = "ANULACION " & strCatTit & " " & Factura.nro_factura & ". Fecha: " & Factura.fecha & ". Entidad: " & Factura.AyNentidad & ". Importe: $" & Factura.v_TotalFactura
        If Not String.IsNullOrWhiteSpace(strMotivo) Then
            observaciones &= vbCrLf & "MOTIVO: " & strMotivo.Trim
        End If

        With New modEntities.log("ANULACION " & strCatTit, "factura", observaciones)
            .setAdicional("id", Factura.id)
            .Insert(getConn, gettrn)
        End With

        Dim iMotivoId As Integer

        ' The parameter defaults to "0", so communications are recorded only when it is set to "1"
        ' and the invoice already has a communication.
        If modEntities.parametro.GetValor("USA COMUNICACIONES", "0", "Si el sistema utiliza o no comunicaciones en los procesos.") = "1" AndAlso Factura.Comunicacion_linea.comunicacion_id <> 0 Then
            Dim AuditGral As New modEntities.comunicacion_linea
            AuditGral.comunicacion_id = Factura.Comunicacion_linea.comunicacion_id
            AuditGral.entidad_id = Factura.Cliente.id
            AuditGral.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
            ' The motivo is looked up by the same "ANULACION " + title name; a result of 0 means
            ' it does not exist and stops the void.
            iMotivoId = modEntities.motivo.getMotivoId("ANULACION " & strCatTit, 0, "")
            If iMotivoId = 0 Then
                Throw New Exception("No se encontró el motivo de comunicación ANULACION FACTURA VENTA")
            End If
            AuditGral.motivo_id = iMotivoId
            AuditGral.valoracion = Factura.Comunicacion_linea.valoracion
            AuditGral.observaciones = observaciones
            AuditGral.Insert(getConn, gettrn)
        End If

        ' After Insert, the id held by this proceso is used to tag the reversed accounting entries
        ' and is finally written into Factura.anulado.
        Dim procAnulacion As New modEntities.proceso("ANULACION " & strCatTit, Factura.nro_factura, Factura.fecha, "")
        With procAnulacion

            .observacion = observaciones
            .caja_operacion_id = cajaOpId
            .sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
            .Insert(getConn, gettrn)

            ' Accounting and stock are reversed only when Factura.vRealAdic is true.
            If (Factura.vRealAdic) Then

                ' Loads the diary entries of the original invoice process. Each entry's debe and
                ' haber are negated, its id is zeroed so it is inserted as a new row, and it is
                ' attached to the annulment proceso. An entry with debe 100 and haber 0 becomes
                ' debe -100 and haber 0, which cancels the original.
                .lst_libro_diario = modEntities.libro_diario.FillListByProceso(Factura.proceso_id, getConn)
                For Each iLd As modEntities.libro_diario In .lst_libro_diario
                    With iLd
                        .haber *= -1
                        .debe *= -1
                        .id = 0
                        .proceso_id = procAnulacion.id
                    End With
                Next

                modEntities.libro_diario.AsientoContableTodo(.lst_libro_diario, getConn, gettrn)

            End If

#Region "Stock"

            ' lstProductoCantidad gathers quantity-based products to move back into stock.
            ' lstProductoCantidadOE gathers the subset that still has live delivery order lines,
            ' which are first taken out of the reserved deposit.
            Dim lstProductoCantidad As New List(Of modEntities.producto_cantidad)
            Dim lstProductoCantidadOE As New List(Of modEntities.producto_cantidad)

            ' Voiding a credit note takes the goods back out of stock (EGRESO); voiding any other
            ' type puts them back in (INGRESO).
            Dim TipoMovStk = If(Factura.tipo_factura = "NOTA DE CREDITO", "EGRESO", "INGRESO")

            If (Factura.vRealAdic) Then
                ' Lines with a nonzero vRemitoLineaIdAdic are excluded here and in the stock pass
                ' below.
                For Each iFl As modEntities.factura_linea In Factura.lst_FacturaLinea.FindAll(Function(x) x.vRemitoLineaIdAdic = 0)

                    If tieneOrdenesEntrega Then

                        ' One timestamp is shared by every order line, order and remito annulled
                        ' for this invoice line.
                        Dim fecha As Date = modEntities.ClsMain.FechaHora

                        Dim lstOrdenEntregaAnular As New List(Of modEntities.orden_entrega)
                        Dim lstRemitoAnular As New List(Of modEntities.remito)

                        ' Already-annulled orders are skipped, and orders with fewer remitos are
                        ' handled first.
                        For Each iOel As modEntities.orden_entrega_linea In iFl.lst_OrdenEntregaLinea.Where(Function(oel) Not oel.Orden_entrega.vEstaAnulada).OrderBy(Function(oel) oel.Orden_entrega.v_lstRemitos.Count).ToList

                            With iOel

                                ' A pending quantity different from the ordered one means part was
                                ' delivered, so every non-annulled remito of that order is voided
                                ' through ClsRemito.
                                If .v_CantidadPendienteEntrega <> .cantidad Then

                                    For Each iRem As modEntities.remito In .Orden_entrega.v_lstRemitos.Where(Function(re) Not re.anulado)
                                        With New modStock.ClsRemito
                                            .Remito = iRem
                                            .AnularRemito(False, True)
                                        End With
                                        ' A remito can be reached from several order lines; it is
                                        ' kept once, by id.
                                        If Not lstRemitoAnular.Exists(Function(re) re.id = iRem.id) Then
                                            lstRemitoAnular.Add(iRem)
                                        End If
                                    Next

                                End If

                                .anulada = fecha
                                .Update(getConn, gettrn)

                                ' Orders are also kept once, by id, for the closing check below.
                                If Not lstOrdenEntregaAnular.Exists(Function(oe) oe.id = iOel.Orden_entrega.id) Then
                                    lstOrdenEntregaAnular.Add(.Orden_entrega)
                                End If

                            End With

                        Next

                        For Each iOr As modEntities.orden_entrega In lstOrdenEntregaAnular

                            ' The property is read again right after being set to Nothing, so the
                            ' check relies on it supplying the order's current lines, including
                            ' those just annulled.
                            iOr.lstOrdenEntregaLinea = Nothing

                            ' An order is closed and annulled only when no line of it is left
                            ' un-annulled; partly annulled orders stay open.
                            If Not iOr.lstOrdenEntregaLinea.Exists(Function(x) Not x.vEstaAnulada) Then
                                iOr.anulada = fecha
                                iOr.cerrada = True
                                iOr.estado = "CERRADA"
                                iOr.Update(getConn, gettrn)
                            End If

                        Next

                        For Each iRe As modEntities.remito In lstRemitoAnular
                            ' Same rule for remitos: one is flagged anulado only when all of its
                            ' lines are annulled.
                            iRe.lst_RemitoLinea = Nothing
                            If Not iRe.lst_RemitoLinea.Exists(Function(x) Not x.vEstaAnulada) Then
                                iRe.anulado = True
                                iRe.Update(getConn, gettrn)
                            End If
                        Next

                    End If

                Next
            End If


            If (Factura.vRealAdic) Then

                For Each i_facturalinea As modEntities.factura_linea In Factura.lst_FacturaLinea.FindAll(Function(x) x.vRemitoLineaIdAdic = 0)

                    With i_facturalinea
                        ' Lines for individual stock items (Producto_stk) get their own movements.
                        ' Quantity-based products are batched into lstProductoCantidad. Remaining
                        ' lines undo order billing or bounced checks.
                        If .producto_stk_id > 0 AndAlso .Producto_stk.Producto.es_producto_stk Then

                            'reingresar al stock

                            Dim movReingreso As New modEntities.movimiento
                            movReingreso.fechahora = modEntities.ClsMain.FechaHora
                            movReingreso.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("ANULACION", TipoMovStk)
                            movReingreso.producto_stk_id = .Producto_stk.id

                            Dim iDepId As Integer

                            ' The first matching rule picks the deposit. The explicit parameters
                            ' are used first: without order → DepositoProdSinOTId, with order →
                            ' DepositoProdOTId, from prefactura → DepositoReservadosId. Then
                            ' credit notes use the line's deposit, and lines without an order use
                            ' their deposit if set. Otherwise the item goes to the deposit of its
                            ' most recent movement that has one.
                            If DepositoProdSinOTId > 0 AndAlso .orden_id = 0 AndAlso .prefactura_linea_id = 0 Then
                                iDepId = DepositoProdSinOTId
                            ElseIf DepositoProdOTId > 0 AndAlso .orden_id > 0 AndAlso .prefactura_linea_id = 0 Then
                                iDepId = DepositoProdOTId
                            ElseIf DepositoReservadosId > 0 AndAlso .prefactura_linea_id > 0 Then
                                iDepId = DepositoReservadosId
                            ElseIf .Factura.tipo_factura = "NOTA DE CREDITO" Then
                                iDepId = .deposito_id
                            ElseIf .deposito_id > 0 AndAlso .orden_id = 0 Then
                                iDepId = .deposito_id
                            Else
                                ' The query result is never Nothing; an item with no movement in
                                ' any deposit leaves iDepId at 0 and the void fails below.
                                Dim DepositoLast = .Producto_stk.lst_Movimiento.Where(Function(x) x.deposito_id > 0).OrderByDescending(Function(mov) mov.fechahora).Select(Function(mov) mov.Deposito)
                                If DepositoLast IsNot Nothing AndAlso DepositoLast.Count > 0 Then
                                    iDepId = DepositoLast.First.id
                                End If
                            End If

                            ' IsNumeric is always true for an Integer, so the real conditions are
                            ' a nonzero id that exists in the known deposits. Credit notes also
                            ' pass this check even though they insert no reingreso.
                            If IsNumeric(iDepId) AndAlso iDepId <> 0 AndAlso modEntities.ClsEnumerados.Instancia.lst_Deposito.Exists(Function(x) x.id = iDepId) Then
                                movReingreso.deposito_id = iDepId
                            Else
                                Throw New Exception("No se encontró el depósito para reingresar el producto.")
                            End If

                            movReingreso.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                            movReingreso.factura_id = .Factura.id

                            Dim moviEgresado As Boolean = False
                            'Revisar Paso de Producto Hijo
                            If .Producto_stk.isStock(0) Then
                                Dim m_move As New modEntities.movimiento
                                m_move.fechahora = modEntities.ClsMain.FechaHora
                                m_move.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("ANULACION", "EGRESO")
                                m_move.producto_stk_id = .Producto_stk.id
                                m_move.deposito_id = .Producto_stk.vUltimoMovimiento.deposito_id
                                m_move.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                                m_move.factura_id = .Factura.id
                                m_move.Insert(getConn, gettrn)

                                moviEgresado = True
                            End If

                            ' Credit notes get no reingreso. IncrementarSegundos runs only when
                            ' the egress was written just before in this pass.
                            If Factura.tipo_factura <> "NOTA DE CREDITO" Then
                                movReingreso.Insert(getConn, gettrn)
                                If moviEgresado Then movReingreso.IncrementarSegundos(getConn, gettrn)
                            End If

                            ' Voiding a credit note marks the item sold again; voiding any other
                            ' type makes it available.
                            If Factura.tipo_factura = "NOTA DE CREDITO" Then
                                .Producto_stk.vendido = True
                                .Producto_stk.Update(getConn, gettrn)
                            Else
                                .Producto_stk.vendido = False
                                .Producto_stk.Update(getConn, gettrn)
                            End If

                        ElseIf .producto_id > 0 AndAlso Not .Producto.es_producto_stk Then
                            'reingresar a stock si pertenece a un deposito

                            Dim DepositoId As Integer = 0

                            ' Same rule order as for stock items, but vExcluirMovStockAdic
                            ' disables the first four rules. The deposit-based rule then uses the
                            ' per-branch parameter "DEPOSITO RECEPCION PRODUCTOS" instead of the
                            ' line's deposit, and must find a valid deposit or throw. A line that
                            ' matches no rule keeps DepositoId 0 and is not moved.
                            If DepositoProdSinOTId > 0 AndAlso .orden_id = 0 AndAlso .prefactura_linea_id = 0 AndAlso Not .vExcluirMovStockAdic Then
                                DepositoId = DepositoProdSinOTId
                            ElseIf DepositoProdOTId > 0 AndAlso .orden_id > 0 AndAlso .prefactura_linea_id = 0 AndAlso Not .vExcluirMovStockAdic Then
                                DepositoId = DepositoProdOTId
                            ElseIf DepositoReservadosId > 0 AndAlso .prefactura_linea_id > 0 AndAlso Not .vExcluirMovStockAdic Then
                                DepositoId = DepositoReservadosId
                            ElseIf .Factura.tipo_factura = "NOTA DE CREDITO" AndAlso Not .vExcluirMovStockAdic Then
                                DepositoId = .deposito_id
                            ElseIf .deposito_id > 0 Then

                                Dim FacturaVentaConfirmarProdNotStock_DepositoRecepProd = modEntities.parametro.GetValor("DEPOSITO RECEPCION PRODUCTOS", "", "Depósito para ingreso de productos.", modEntities.ClsVariablesSesion.Instancia.Sucursal.id, modEntities.ClsEnumerados.Acceso.Desarrollador)
                                If Not String.IsNullOrWhiteSpace(FacturaVentaConfirmarProdNotStock_DepositoRecepProd) AndAlso
                                        IsNumeric(FacturaVentaConfirmarProdNotStock_DepositoRecepProd) AndAlso
                                        modEntities.ClsEnumerados.Instancia.lst_Deposito.Exists(Function(x) x.id = Val(FacturaVentaConfirmarProdNotStock_DepositoRecepProd)) Then
                                    DepositoId = CInt(Val(FacturaVentaConfirmarProdNotStock_DepositoRecepProd))
                                Else
                                    Throw New Exception("No se encuentra correctamente configurado el parámetro: DEPOSITO RECEPCION PRODUCTOS.")
                                End If
                            End If

                            Dim npProductoCant As New modEntities.producto_cantidad
                            ' The line's own ProductoCantidad is reused, with its deposit, lot,
                            ' expiry and line id filled in; the New instance above is replaced.
                            npProductoCant = .ProductoCantidad
                            npProductoCant.deposito_id = DepositoId
                            npProductoCant.npVencimientoLote = .vVencimientoLote
                            npProductoCant.npNroLote = .vAdicNroLote
                            npProductoCant.npProductoLoteId = .ProductoCantidad.npProductoLoteId

                            npProductoCant.v_factura_linea_id = .id

                            If DepositoId > 0 Then
                                lstProductoCantidad.Add(npProductoCant)
                            End If

                            ' Lines with live delivery order lines and a deposit also go to the OE
                            ' list, even when DepositoId is 0. That list is only processed when
                            ' lstProductoCantidad has entries.
                            If .lst_OrdenEntregaLinea.Count > 0 AndAlso .lst_OrdenEntregaLinea.FindAll(Function(oel) Not oel.vEstaAnulada).Count > 0 Then
                                If .deposito_id > 0 Then
                                    lstProductoCantidadOE.Add(npProductoCant)
                                End If
                            End If

                        Else

                            ' And does not short-circuit, so all three conditions are evaluated. A
                            ' VENTA line tied to an order with no service marks the order as not
                            ' invoiced.
                            If Factura.tipo_factura = "VENTA" And .orden_id > 0 And .servicio_id = 0 Then

                                .Orden.facturada = False
                                .Orden.Update(getConn, gettrn)

                            ElseIf .Cheque_Movimiento.cheque_id > 0 Then

                                ' The bounced-check movement is deleted. The check's rejection
                                ' date is reset to 1900-01-01 only if it equals that movement's
                                ' time.
                                .Cheque_Movimiento.Delete(getConn, gettrn)

                                If .Cheque_Movimiento.Cheque.rechazado = .Cheque_Movimiento.fechahora Then
                                    .Cheque_Movimiento.Cheque.rechazado = "1900-01-01 00:00:00"
                                    .Cheque_Movimiento.Cheque.Update(getConn, gettrn)
                                End If

                            End If
                        End If
                    End With

                Next
            End If

            If lstProductoCantidad.Any Then

                If lstProductoCantidadOE.Any Then

                    ' The reserved deposit comes from a per-branch parameter; its string value is
                    ' compared with deposit ids and must exist among the branch's deposits.
                    Dim iDepReservadosId As String = modEntities.parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", modEntities.ClsVariablesSesion.Instancia.Sucursal.id)

                    If Not modEntities.ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(x) x.id = iDepReservadosId) Then
                        Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf &
                                            "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                    End If

                    Dim lstProdCantEgrRev As New List(Of modEntities.producto_cantidad)

                    For Each iProdCant As modEntities.producto_cantidad In lstProductoCantidadOE
                        ' Each OE quantity is mirrored as an egress from the reserved deposit,
                        ' with the same product, quantity and invoice line id.
                        lstProdCantEgrRev.Add(New modEntities.producto_cantidad With {
                                                  .producto_id = iProdCant.producto_id,
                                                  .cantidad = iProdCant.cantidad,
                                                  .deposito_id = iDepReservadosId,
                                                  .v_factura_linea_id = iProdCant.v_factura_linea_id
                                                                                               })
                    Next

                    ' The egress from the reserved deposit runs before the main movement below.
                    modStock.ClsProductoCantidad.ActualizarStock("EGRESO", "ANULACION", False, lstProdCantEgrRev, Factura, Nothing, Nothing, True)

                End If

                ' All collected quantities are moved in the direction given by TipoMovStk.
                modStock.ClsProductoCantidad.ActualizarStock(TipoMovStk, "ANULACION", False, lstProductoCantidad, Factura, Nothing, Nothing, True)

            End If

#End Region

            ' An error from the online store update comes back through strErrElvafen and does not
            ' abort. The invoice is flagged as updated only when no error text came back.
            If modEntities.cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
                actualizarElvafenSimpleCommerce(Factura, Nothing, strErrElvafen, False)
                If String.IsNullOrWhiteSpace(strErrElvafen) Then
                    Factura.vElvafenActualizadosAdic = 1
                    Factura.Update(getConn, gettrn)
                End If
            End If

            ' Prefacturas are detached (factura_id 0, baja False) so they can be invoiced again.
            For Each i_pf As modEntities.prefactura In Factura.lst_Prefactura
                i_pf.factura_id = 0
                i_pf.baja = False
                i_pf.Update(getConn, gettrn)
            Next

            ' The invoice is marked annulled with the annulment proceso's id and saved.
            Factura.anulado = .id
            Factura.Update(getConn, gettrn)

            AnularFacturasTransporteDeHoja()

            ' Card coupon movements, the card payment, check movements and the check are deleted
            ' for every payment, whatever its form of payment.
            For Each iPg As modEntities.pago In Factura.lst_Pago

                For Each PagTcmo As modEntities.movimiento_comprobante In iPg.PagoTarjeta.lst_MovimientoComprobante
                    PagTcmo.Delete(getConn, gettrn)
                Next

                iPg.PagoTarjeta.Delete(getConn, gettrn)

                For Each cheqM As modEntities.cheque_movimiento In iPg.ChequeMovimiento.Cheque.lstChequeMovimiento
                    cheqM.Delete(getConn, gettrn)
                Next
                iPg.ChequeMovimiento.Cheque.Delete(getConn, gettrn)

                ' A payment on account linked to a payment order annuls that order through
                ' ClsLiquidacionProv.
                If iPg.PagoCuenta.id > 0 AndAlso iPg.PagoCuenta.orden_pago_id > 0 Then

                    With New modTesoreria.ClsLiquidacionProv
                        .OrdenPago = iPg.PagoCuenta.OrdenPago
                        .AnularOrdenDePago()
                    End With

                End If

                ' Gift card payments are credited back by the paid amount against the original
                ' invoice process.
                If modEntities.ClsGiftCard.Activo AndAlso iPg.Forma_pago.tipo.ToUpper = "GIFT CARD" Then
                    Dim GC = iPg.PagoGiftCard.GiftCard
                    If GC IsNot Nothing AndAlso GC.id > 0 Then
                        GC.Revertir(iPg.importe, Factura.proceso_id, $"Anulación de la factura {Factura.v_PrefijoTipoNro}", modEntities.ClsVariablesSesion.Instancia.FechaHora, getConn, gettrn)
                    End If
                End If

            Next

            ' Gift cards sold on the invoice are handled next. Cards already annulled are skipped.
            ' A card with saldo below importe_inicial, for example 300 of 500, has been used, so
            ' it is listed and left as is, while unused cards are annulled.
            If modEntities.ClsGiftCard.Activo Then
                Dim lstNotAnulables As New List(Of String)
                For Each iFctLn As modEntities.factura_linea In Factura.lst_FacturaLinea
                    Dim facturaLineaId = iFctLn.id
                    Dim lstGC = modEntities.gift_card.FillListByFacturaLinea(facturaLineaId, getConn)

                    For Each iGC In lstGC

                        If iGC.estado = "ANULADA" Then Continue For

                        If iGC.saldo < iGC.importe_inicial Then
                            lstNotAnulables.Add(iGC.codigo)
                        Else
                            iGC.Anular($"Anulación de la factura {Factura.v_PrefijoTipoNro}", modEntities.ClsVariablesSesion.Instancia.FechaHora, getConn, gettrn)
                        End If
                    Next
                Next

                ' The warning does not stop the void; the listed cards remain for manual handling.
                If lstNotAnulables.Any Then
                    MessageBox.Show("La factura emitió gift cards que ya fueron usadas total o parcialmente, así que NO se anularon: " &
                                    String.Join(", ", lstNotAnulables) & "." & vbCrLf & vbCrLf & "Revisá esos casos a mano desde la administración de Gift Cards.",
                                    "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If

        End With

    End Sub

End Class
