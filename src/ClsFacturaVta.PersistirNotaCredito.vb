' Records a credit note built from the current invoice (or from the invoice behind a pre-invoice).
' It clones that invoice, assigns a fresh number when needed, and saves the note and its lines. It
' then links route-sheet rows, puts returned stock back into a chosen depot and takes reserved
' stock out of RESERVADOS. It rebuilds taxes, syncs the web store, saves payments and fiscal batch
' rows, and posts accounting entries per currency. Every write shares getConn/gettrn, and the
' order of steps matters because later steps read ids that earlier inserts produce. Option Compare
' Text makes literal comparisons such as "EPSON_TICKET" and "NOTA DE CREDITO" case-insensitive.
Option Compare Text

Imports modEntities
Imports modFiscal
Imports modFunciones
Imports modStock
Imports modWebServices
Imports StringFunctions = Microsoft.VisualBasic.Strings
Imports MySql.Data.MySqlClient

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' strErrores collects errors from the web stock sync. strErrElvafen only decides whether the
    ''' note is flagged as synced. anularLineasRemitoDirecto chooses whether direct delivery-note
    ''' lines that the note covers are voided. When the method ends, Factura points to the saved
    ''' note.
    ''' </summary>
    Public Sub PersistirNotaCredito(Optional ByRef strErrores As String = "", Optional ByVal strErrElvafen As String = "", Optional ByVal anularLineasRemitoDirecto As Boolean = False)
        ' ByRef callers may pass Nothing, so it is normalized before it reaches
        ' ActualizarStockSimpleCommerce.
        If strErrores Is Nothing Then strErrores = ""

        Dim proc As New proceso(Factura.tipo_factura, Factura.nro_factura, Factura.fecha)
        proc.observacion = Factura.observacion

        ' The process row is inserted first because the note needs proc.id as its proceso_id
        ' before its own insert.
        proc.Insert(getConn, gettrn)

        Dim NotaCred As New factura
        ' The note starts as a copy of the source header, so type, point of sale, number and
        ' branch come from the invoice being credited.
        NotaCred = Factura.Clone
        NotaCred.proceso_id = proc.id

        ' When the copied number is already taken, the next one is built from the point of sale.
        ' EPSON ticket printers are asked for their last number, other fiscal points use iFiscal,
        ' and non-fiscal points use ReturnLastNro. For example, point "0003" with a last printed
        ' number of 41 gives "0003-" followed by 42 passed through CerosAIzq with width 8.
        If NotaCred.get_nroRepetido Then
            With NotaCred.Pto_vta
                If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                    If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                        Dim fiscal = New ClsFiscalEPSONTICKET(NotaCred.Pto_vta)
                        NotaCred.nro_factura = NotaCred.Pto_vta.vNro & "-" & FuncUtiles.CerosAIzq(fiscal.BuscarUltimoNroGenerado(NotaCred.tipo, NotaCred.tipo_factura) + 1, 8)
                    Else
                        NotaCred.nro_factura = NotaCred.Pto_vta.vNro & "-" & FuncUtiles.CerosAIzq(iFiscal.getUltimoNroFactura(NotaCred) + 1, 8)
                    End If
                Else
                    NotaCred.nro_factura = NotaCred.Pto_vta.vNro & "-" & FuncUtiles.CerosAIzq(NotaCred.ReturnLastNro(NotaCred.sucursal_id, NotaCred.tipo, NotaCred.conciliado, NotaCred.pto_vta_id), 8)
                End If
            End With
        End If


        ' The note must be inserted before its lines, because each cloned line takes NotaCred.id
        ' as its factura_id.
        NotaCred.Insert(getConn, gettrn)

        ' Holds the ids of delivery orders being returned, pipe-separated: "12|15" becomes [12,
        ' 15]. An empty or non-numeric token makes CInt throw, which aborts the whole save.
        Dim sOrdenDevueltaId As String = Factura.getAdicional("orden_devuelta_id")
        Dim lstOrdenDevueltaId As List(Of Integer) = New List(Of Integer) 'se guardan los Ids de las ordenes de entrega cuyos productos han sido devueltos en el comprobante
        If Not String.IsNullOrWhiteSpace(sOrdenDevueltaId) Then
            Dim arr = sOrdenDevueltaId.Split("|")
            lstOrdenDevueltaId = arr.Select(Function(x) CInt(x.Trim)).ToList
        End If

        'UPDATE HOJA RUTA
        If Not Factura Is Nothing AndAlso Factura.id <> 0 Then
            ' If one of the invoice's route-sheet rows has no credit note yet, that row takes the
            ' new note id and is saved. The second Find locates that same row by the id just set.
            If Factura.vTieneHRC AndAlso Factura.lstHojaRutaComprobante.Count > 0 Then
                If Factura.lstHojaRutaComprobante.Exists(Function(c) c.nota_credito_id = 0) Then
                    Factura.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = 0).nota_credito_id = NotaCred.id
                    Factura.lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = NotaCred.id).InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                Else
                    ' If every row already has a credit note, a new row is added. It copies the
                    ' route sheet and state of the first row and gets nro_orden equal to the
                    ' highest existing order plus one: orders 1 and 3 give 4. Val turns a
                    ' non-numeric order into 0.
                    Dim oHojaRutaComp As New hoja_ruta_comprobante With
                                                                    {.hoja_ruta_id = Factura.lstHojaRutaComprobante.First.hoja_ruta_id,
                                                                     .remito_id = 0,
                                                                     .factura_id = Factura.id,
                                                                     .nota_credito_id = NotaCred.id,
                                                                     .EstadoFila = "N"c,
                                                                     .estado = Factura.lstHojaRutaComprobante.First.estado}
                    oHojaRutaComp.setAdicional("nro_orden", CInt(Factura.lstHojaRutaComprobante.Max(Function(x) Val(x.vOrdenAdic))) + 1)
                    oHojaRutaComp.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If

            End If
        ElseIf Not Prefactura Is Nothing AndAlso Prefactura.id <> 0 Then
            ' For a pre-invoice, the route sheet comes from the invoice of the first non-deleted
            ' line that has an origin invoice line. Only that one invoice is handled.
            If Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0) Then
                With Prefactura.lst_PrefacturaLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0).vFacturaLineaOrigen.Factura
                    If .vTieneHRC AndAlso .lstHojaRutaComprobante.Count > 0 Then
                        If .lstHojaRutaComprobante.Exists(Function(c) c.nota_credito_id = 0) Then
                            .lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = 0).nota_credito_id = NotaCred.id
                            .lstHojaRutaComprobante.Find(Function(c) c.nota_credito_id = NotaCred.id).InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        Else
                            Dim oHojaRutaComp As New hoja_ruta_comprobante With
                                                                        {.hoja_ruta_id = .lstHojaRutaComprobante.First.hoja_ruta_id,
                                                                         .remito_id = 0,
                                                                         .factura_id = .id,
                                                                         .nota_credito_id = NotaCred.id,
                                                                         .EstadoFila = "N"c,
                                                                         .estado = .lstHojaRutaComprobante.First.estado}
                            oHojaRutaComp.setAdicional("nro_orden", CInt(.lstHojaRutaComprobante.Max(Function(x) Val(x.vOrdenAdic))) + 1)
                            oHojaRutaComp.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                        End If
                    End If
                End With
            End If
        End If

        ' lstProdStk gathers non-serialized products to re-enter in one batch. lstProdStkSinc
        ' gathers serialized items to push to the web store.
        Dim lstProdStk As New List(Of producto_cantidad)
        Dim lstProdStkSinc As New List(Of producto_stk)
        Dim lstProdCantOrdenRes As New List(Of producto_cantidad) 'La usaré para reingresar productos de stock que fueron entregados una Orden de Entrega al depósito "RESERVADOS"

        ' The cloned line list is emptied here and refilled at the end of each iteration with the
        ' lines actually inserted for the note.
        NotaCred.lst_FacturaLinea.Clear()

        ' Promotion amounts are spread over the source lines before cloning, so each new line
        ' carries its share.
        DistribuirPromocionEnLineas(Factura.lst_FacturaLinea)

        For Each lin As factura_linea In Factura.lst_FacturaLinea

            ' Crediting a credit note whose line was already returned is refused. The process, the
            ' note and any lines inserted earlier have already been written on the transaction by
            ' this point.
            If Factura.tipo_factura = "NOTA DE CREDITO" AndAlso lin.vFueDevuelta Then
                Throw New Exception("Ya se ha devuelto un producto de esta Nota de Crédito")
            End If

            ' The cred_deb record ties the original line to the new note line, and it is stored
            ' only when the original line has an id.
            Dim c As cred_deb = lin.CredDeb
            Dim linNuevo As New factura_linea
            linNuevo = lin.Clone
            linNuevo.factura_id = NotaCred.id
            linNuevo.moneda_id = lin.moneda_id
            linNuevo.Insert(getConn, gettrn)
            c.factura_linea_id = c.Factura_linea.id
            c.cred_deb_linea_id = linNuevo.id
            If c.factura_linea_id > 0 Then c.Insert(getConn, gettrn)

            ' Serialized stock items are handled here only on a real note and only when the line
            ' did not come from a delivery-note line. Those lines are handled by the direct
            ' delivery-note voiding below.
            If NotaCred.vRealAdic AndAlso linNuevo.producto_stk_id > 0 AndAlso linNuevo.vRemitoLineaIdAdic = 0 Then '-Si es producto de stk
                Dim mov As New movimiento
                mov.fechahora = FechaHora
                mov.movimiento_estado_id = movimiento_estado.getIdEstado("NC-INGRESO", "INGRESO")
                mov.producto_stk_id = linNuevo.Producto_stk.id
                Dim DepositoIn As Integer

                ' A returned delivery-order item goes back to the depot of its most recent
                ' incoming movement. If it has none, DepositoIn stays 0 and the check below
                ' throws.
                If linNuevo.orden_id > 0 AndAlso lstOrdenDevueltaId.Contains(linNuevo.orden_id) Then
                    'SE USA EL DEPÓSITO DEL ÚLTIMO INGRESO SI ES UNA DEVOLUCIÓN DE UNA ORDEN ENTREGA
                    Dim oDep = (From m In linNuevo.Producto_stk.lst_Movimiento
                               Where m.movimiento_estado.es_ingreso
                               Order By m.fechahora Descending
                               Select m.Deposito)
                    If Not oDep Is Nothing AndAlso oDep.Count > 0 Then
                        DepositoIn = oDep.First.id
                    End If
                Else
                    ' Otherwise a depot chosen on the invoice, deposito_devolucion_id, takes
                    ' precedence. The line is saved with it and the branch parameter lookup is
                    ' skipped.
                    Dim DestinoNotaCred As String = Factura.getAdicional("deposito_devolucion_id")
                    If Not String.IsNullOrWhiteSpace(DestinoNotaCred) AndAlso IsNumeric(DestinoNotaCred) Then
                        If linNuevo.orden_id = 0 OrElse Not lstOrdenDevueltaId.Contains(linNuevo.orden_id) Then
                            DepositoIn = Val(DestinoNotaCred)
                            linNuevo.deposito_id = DepositoIn
                            linNuevo.Update(getConn, gettrn)
                            GoTo siga
                        End If
                    End If
                    ' The branch parameter is the fallback when no return depot was chosen.
                    Dim dep_recepcion_produc As String = parametro.GetValor("DEPOSITO RECEPCION PRODUCTOS", "", "Depósito para ingreso de productos.", ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Sucursal)
                    If Not String.IsNullOrWhiteSpace(dep_recepcion_produc) AndAlso IsNumeric(dep_recepcion_produc) Then
                        DepositoIn = Val(dep_recepcion_produc)
                    End If
                End If
siga:
                ' The chosen depot must be non-zero and listed in lst_Deposito, or the item cannot
                ' be re-entered and the save aborts.
                If IsNumeric(DepositoIn) AndAlso DepositoIn <> 0 AndAlso ClsEnumerados.Instancia.lst_Deposito.Exists(Function(x) x.id = DepositoIn) Then
                    mov.deposito_id = DepositoIn
                Else
                    Throw New Exception("No se encontró el depósito para reingresar el producto.")
                End If
                mov.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                mov.factura_id = linNuevo.Factura.id
                Dim bEgresoPorNC As Boolean = False
                ' For items that track stock, an EGRESO from the depot of the item's last movement
                ' is written before the NC-INGRESO, so the item leaves its current place before
                ' re-entering.
                If linNuevo.Producto_stk.isStock Then '-Si usa stock sacamos el stock del pto.venta de la sucursal origen
                    Dim movE As New movimiento
                    movE.fechahora = FechaHora
                    movE.movimiento_estado_id = movimiento_estado.getIdEstado("EGRESO", "EGRESO")
                    movE.producto_stk_id = linNuevo.Producto_stk.id
                    movE.deposito_id = linNuevo.Producto_stk.vUltimoMovimiento.deposito_id
                    movE.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                    movE.factura_id = linNuevo.Factura.id
                    movE.Insert(getConn, gettrn)
                    bEgresoPorNC = True
                End If

                mov.Insert(getConn, gettrn)

                ' Both movements use the same FechaHora, so the incoming one is moved later only
                ' when an egreso was written just before it.
                If bEgresoPorNC Then mov.IncrementarSegundos(getConn, gettrn)

                ' The sold flag is cleared and saved. Price and cost are negated only after that
                ' Update, so the saved row keeps its signs.
                With linNuevo.Producto_stk
                    .vendido = False
                    .Update(getConn, gettrn)
                    .precio *= -1
                    .costo *= -1
                    lstProdStkSinc.Add(lin.Producto_stk)
                End With
            ElseIf linNuevo.servicio_id > 0 Then
                ' For a down-payment (seña) service line, the new line is linked to the Egreso
                ' journal entry of the original invoice's process.
                If linNuevo.servicio_id = ServicioSenia.id Then
                    Dim objLibroDiario = (From ldr In c.Factura_linea.Factura.Proceso.lst_libro_diario
                                          Where ldr.movimiento_tipo_id = modEntities.movimiento_tipo.Egreso)
                    If objLibroDiario.Count > 0 Then
                        linNuevo.v_LibroDiario = objLibroDiario.First
                    End If
                End If
            ElseIf NotaCred.vRealAdic AndAlso linNuevo.producto_id > 0 AndAlso Not linNuevo.Producto.es_producto_stk AndAlso _
                                linNuevo.deposito_id > 0 AndAlso linNuevo.vRemitoLineaIdAdic = 0 Then
                Dim depositoIngreso As Integer
                Dim destinoIntermedio As String = Factura.getAdicional("deposito_devolucion_id")
                If Not String.IsNullOrWhiteSpace(destinoIntermedio) AndAlso IsNumeric(destinoIntermedio) Then
                    If linNuevo.orden_id = 0 OrElse Not lstOrdenDevueltaId.Contains(linNuevo.orden_id) Then
                        depositoIngreso = Val(destinoIntermedio)
                        linNuevo.deposito_id = depositoIngreso
                        linNuevo.Update(getConn, gettrn)
                        GoTo sigue
                    End If
                End If

                Dim dep_recepcion_produc As String
                ' A line from a returned delivery order keeps its own depot, the one it left from.
                If linNuevo.orden_id > 0 AndAlso lstOrdenDevueltaId.Count > 0 AndAlso lstOrdenDevueltaId.Contains(linNuevo.orden_id) Then
                    'Si la NC viene de una Orden de Entrega, se devuelve el producto al lugar desde donde salió ("RESERVADOS")
                    depositoIngreso = linNuevo.deposito_id
                Else
                    dep_recepcion_produc = cfg_Configuracion.Param_DEPOSITO_RECEPCION_PRODUCTOS
                    If Not String.IsNullOrWhiteSpace(dep_recepcion_produc) AndAlso IsNumeric(dep_recepcion_produc) Then
                        depositoIngreso = Val(dep_recepcion_produc)
                    End If
                End If
sigue:
                Dim oProdCant As New producto_cantidad
                oProdCant = linNuevo.ProductoCantidad
                oProdCant.deposito_id = depositoIngreso
                ' For lot-controlled products the lot data is kept when the line has an expiry
                ' text. Otherwise the quantity is booked as "SIN LOTE" with no expiry.
                If oProdCant.Producto.control_lote Then
                    If Not String.IsNullOrWhiteSpace(linNuevo.vAdicVencimientoLote) Then
                        oProdCant.npNroLote = linNuevo.vAdicNroLote
                        oProdCant.npVencimientoLote = linNuevo.vVencimientoLote
                    Else
                        oProdCant.npNroLote = "SIN LOTE"
                        oProdCant.npVencimientoLote = Nothing
                    End If
                    oProdCant.npProductoLoteId = linNuevo.ProductoCantidad.npProductoLoteId
                End If
                ' The quantity keeps the original line id, not the new one, so stock movements
                ' point back to the credited invoice line.
                oProdCant.v_factura_linea_id = lin.id
                lstProdStk.Add(oProdCant)

                'Si es una nota de crédito por una orden de entrega, genera el Ingreso al depósito a donde pertenece el producto (en la orden
                'está el ID del Remito), para luego hacer el egreso de acuerdo al Depósito "RESERVADOS"
                If Not Factura Is Nothing AndAlso Factura.id <> 0 Then
                    ' If the original line was delivered through delivery-order lines from this
                    ' line's delivery note, the same quantity is also queued for removal from
                    ' RESERVADOS below.
                    If lin.lst_OrdenEntregaLinea.Count > 0 AndAlso _
                    lin.lst_OrdenEntregaLinea.FindAll(Function(x) x.Remito_linea.remito_id = linNuevo.remito_id).Count > 0 AndAlso _
                    linNuevo.deposito_id > 0 Then
                        lstProdCantOrdenRes.Add(oProdCant)
                    End If
                ElseIf Not Prefactura Is Nothing AndAlso Prefactura.id <> 0 Then
                    If Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0) Then
                        With Prefactura.lst_PrefacturaLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0).vFacturaLineaOrigen
                            If .lst_OrdenEntregaLinea.Count > 0 AndAlso _
                            .lst_OrdenEntregaLinea.FindAll(Function(x) x.Remito_linea.remito_id = linNuevo.remito_id).Count > 0 AndAlso _
                            linNuevo.deposito_id > 0 Then
                                lstProdCantOrdenRes.Add(oProdCant)
                            End If
                        End With
                    End If
                End If

            End If
            ' Lines from a direct delivery note that is still active are voided only when the
            ' caller asks for it, through ClsRemitoStkCliente, one line per call.
            If linNuevo.vRemitoLineaIdAdic > 0 AndAlso Not linNuevo.vRemitoDirectoLineaAdic.vEstaAnulada Then
                If anularLineasRemitoDirecto Then
                    Dim listLineas As New List(Of remito_linea)
                    listLineas.Add(linNuevo.vRemitoDirectoLineaAdic)
                    Dim objRemStkCliente = New ClsRemitoStkCliente
                    objRemStkCliente.Remito = linNuevo.vRemitoDirectoLineaAdic.Remito
                    objRemStkCliente.AnularLineasRemitoCliente(listLineas)
                End If
            End If

            NotaCred.lst_FacturaLinea.Add(linNuevo)

        Next
        ' Taxes are taken from the source invoice, or from the origin invoice of the pre-invoice,
        ' and then recalculated for the note once with False and once with True.
        If Not Factura Is Nothing AndAlso Factura.id <> 0 Then
            For Each factImp As factura_impuesto In Factura.lst_FacturaImpuesto
                NotaCred.lst_FacturaImpuesto.Add(factImp)
            Next
        ElseIf Not Prefactura Is Nothing AndAlso Prefactura.id <> 0 Then
            If Prefactura.lst_PrefacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0) Then
                For Each factImp As factura_impuesto In Prefactura.lst_PrefacturaLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id > 0).vFacturaLineaOrigen.Factura.lst_FacturaImpuesto
                    NotaCred.lst_FacturaImpuesto.Add(factImp)
                Next
            End If
        End If
        RecalcularImpuestos(NotaCred, False)
        RecalcularImpuestos(NotaCred, True)
        ' All non-serialized quantities are re-entered in one NC-INGRESO call, after every line
        ' has chosen its depot.
        If lstProdStk.Any Then
            ClsProductoCantidad.ActualizarStock("INGRESO", "NC-INGRESO", False, lstProdStk, NotaCred, Nothing)
            'Se genera Egreso del depósito RESERVADOS
            If lstProdCantOrdenRes.Any Then
                ' The RESERVADOS depot is a branch parameter, and it must belong to the branch's
                ' depots or the save aborts. Each queued quantity becomes an NC-EGRESO from that
                ' depot with the same product, quantity, line and lot.
                Dim DepReservados As String = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)
                If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(x) x.id = DepReservados) Then
                    Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf _
                    & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                Else
                    Dim lstProdCantEgr As New List(Of producto_cantidad)
                    For Each prodC In lstProdCantOrdenRes
                        Dim oProdCantEgr As New producto_cantidad
                        oProdCantEgr.producto_id = prodC.producto_id
                        oProdCantEgr.cantidad = prodC.cantidad
                        oProdCantEgr.deposito_id = DepReservados
                        oProdCantEgr.v_factura_linea_id = prodC.v_factura_linea_id
                        If prodC.Producto.control_lote Then
                            oProdCantEgr.npNroLote = prodC.npNroLote
                            oProdCantEgr.npVencimientoLote = prodC.npVencimientoLote
                        End If
                        lstProdCantEgr.Add(oProdCantEgr)
                    Next
                    ClsProductoCantidad.ActualizarStock("EGRESO", "NC-EGRESO", False, lstProdCantEgr, NotaCred, Nothing)
                End If
            End If
        End If


        ' Serialized items are synced to the web store only when at least one was re-entered.
        ' Failures are appended to strErrores and the save goes on.
        If lstProdStkSinc.Any Then
            ClsProductoStk.ActualizarStockSimpleCommerce(lstProdStkSinc, strErrores)
        End If


        ' The note is flagged as synced and saved again only when strErrElvafen is still empty
        ' after the web store update.
        If cfg_Configuracion.Param_USA_VENTA_WEB_SIMPLECOMMERCE Then
            actualizarElvafenSimpleCommerce(FacturaDeNota, NotaCred, strErrElvafen)
            If String.IsNullOrWhiteSpace(strErrElvafen) Then
                NotaCred.vElvafenActualizadosAdic = 1
                NotaCred.Update(getConn, gettrn)
            End If
        End If

        ' A copy of the source invoice is kept before Factura's id is overwritten, and it is
        ' passed to the accounting step as the original document.
        Dim f_salv As factura = Factura.Clone
        ' PersistirPagos works on Factura, so Factura takes the note's id and process first. Its
        ' payments are then copied onto the note.
        Factura.id = NotaCred.id
        Factura.proceso_id = NotaCred.proceso_id

        NotaCred.lst_Pago.Clear()
        PersistirPagos()
        NotaCred.lst_Pago.AddRange(Factura.lst_Pago)

        ' si la factura es conciliada la guarda en la tabla fiscal_lote_linea y no la envia a Fiscal
        If Factura.conciliado And (Factura.tipo = "T" OrElse (Factura.Pto_vta.vEsFiscal And Not Factura.Pto_vta.v_FEWebService)) Then
            FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
            FiscalLoteLinea.factura_id = Factura.id
            FiscalLoteLinea.Insert(getConn, gettrn)
        End If

        ' From here on, Factura is the saved note, which callers and the accounting step read.
        Factura = NotaCred

        ' One accounting entry is posted per distinct payment currency. Payments in pesos, pesos
        ' and dollars give two calls, and a note with no payments gives none.
        For Each mon In (From p In Factura.lst_Pago Select p.Forma_pago.Moneda).ToList.GroupBy(Function(mo) mo.id, Function(id, a) New With {id, .Group = a}).[Select](Function(a) a.Group.First).ToList
            ClsVentaContable.VentaContable(Factura, mon, ClsVariablesSesion.Instancia, f_salv)
        Next
    End Sub
End Class
