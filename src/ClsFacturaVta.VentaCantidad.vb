' Saves a quantity-stock sales invoice and all its related records, using the session connection
' and transaction. PersistirFacturaVentaCantidad drives the flow in this order: it inserts a new
' client if needed and saves the advance credit notes through PersistirNotaCreditoCantidad. It
' then creates the process record, renumbers the invoice if its number is taken, and inserts the
' invoice and its lines. After that it updates stock, optionally reserves stock and builds a
' delivery order through GenerarOrdenEntrega, and finally writes payments, accounting and fiscal
' links. For reconciled invoices it then sends the document and, if the number changed, rewrites
' that number where it was already stored.
Option Compare Text
Imports modEntities
Imports modFiscal
Imports modFunciones
Imports modStock
Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' hacerOrdenDeEntrega turns on the stock reservation, the delivery order and its date window.
    ''' mensajesPorConsola turns an invalid reserved-deposit parameter into a console message
    ''' instead of an exception, and also echoes caught errors.
    ''' </summary>
    Public Sub PersistirFacturaVentaCantidad(hacerOrdenDeEntrega As Boolean, mensajesPorConsola As Boolean)

        Try

            With Factura
                ' And evaluates all three conditions, so Cliente must be set even when entidad_id
                ' is 0. Because of Option Compare Text, "n" also matches "N".
                If .entidad_id > 0 And .Cliente.id = 0 And .Cliente.EstadoFila_cliente = "N" Then
                    .Cliente.Insert(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
                End If

                PrepararNCPorAnticipos()

                'Grabamos las Notas de Credito por Anticipos
                Dim cfv As New ClsFacturaVta
                For Each ncv In lstNCAnticipos
                    cfv.Factura = ncv
                    cfv.PersistirNotaCreditoCantidad()
                Next

                'Grabamos la factura
                .Proceso = New proceso("FACTURA VENTA", Factura.nro_factura, Factura.fecha, "")
                .Proceso.observacion = Factura.observacion
                .Proceso.Insert(getConn, gettrn)
                .proceso_id = .Proceso.id
                ' A repeated number is replaced rather than rejected. Fiscal points take the last
                ' number from the Epson ticket printer or from iFiscal and add 1; other points use
                ' ReturnLastNro as returned. For example, point 0003 with a last fiscal number of
                ' 41 passes 42 to CerosAIzq with width 8 and fill "0".
                If .get_nroRepetido(0) Then
                    Dim pv As pto_vta = Factura.Pto_vta
                    If pv.vEsFiscal = True AndAlso pv.PtoVtaFiscal.pto_vta_id > 0 Then
                        If pv.PtoVtaFiscal.marca = "EPSON_TICKET" Then
                            Dim ifc As New ClsFiscalEPSONTICKET(Factura.Pto_vta)
                            Factura.nro_factura = Factura.Pto_vta.vNro & "-" & FuncUtiles.CerosAIzq((ifc.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura) + 1), 8, "0", True)
                        Else
                            Factura.nro_factura = Factura.Pto_vta.vNro & "-" & FuncUtiles.CerosAIzq((iFiscal.getUltimoNroFactura(Factura) + 1), 8, "0", True)
                        End If

                    Else
                        Factura.nro_factura = Factura.Pto_vta.vNro & "-" & FuncUtiles.CerosAIzq(Factura.ReturnLastNro(Factura.sucursal_id, Factura.tipo, Factura.conciliado, Factura.pto_vta_id), 8, "0", True)
                    End If
                    pv = Nothing
                End If

                ' The invoice is inserted only after its number is final, so its id is available
                ' to the lines and links below.
                .Insert(getConn, gettrn)

                For Each fa As factura In lstNCAnticipos
                    fa.Proceso.proceso_id = .proceso_id
                    fa.Proceso.Update(getConn, gettrn)
                Next

                ' When AjustarFacturaCero returns False, the method returns without writing lines,
                ' stock, payments or accounting.
                If Not AjustarFacturaCero(mensajesPorConsola) Then Exit Sub

                For Each fl As factura_linea In .lst_FacturaLinea
                    fl.factura_id = .id
                    ' Lines with no currency are saved in pesos.
                    If fl.moneda_id = 0 Then fl.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                    fl.Insert(getConn, gettrn)
                Next

                ' Stock is touched only if at least one line has a product and is not pending
                ' stock. The whole invoice is then handed to ActualizarStockYMovimientos.
                Dim bdocontroldestock As Boolean = .lst_FacturaLinea.Exists(Function(x) x.producto_id > 0 _
                                                                            AndAlso x.v_PendienteStock = False)

                If bdocontroldestock Then
                    Dim stkc As New ClsProductoCantidad
                    stkc.Factura = Factura
                    Dim ACCION As String = ""
                    ' The comparison is case-insensitive under Option Compare Text. Any other
                    ' tipo_factura leaves ACCION as an empty string.
                    Select Case Factura.tipo_factura
                        Case "VENTA" : ACCION = "VENTA"
                        Case "NOTA DE CREDITO" : ACCION = "NC"
                        Case "NOTA DE DEBITO" : ACCION = "ND"
                    End Select
                    stkc.ActualizarStockYMovimientos(ACCION, 0)

                End If

                If hacerOrdenDeEntrega Then

                    If bdocontroldestock Then

                        ' The parameter defaults to "51" and is read for the session branch.
                        Dim depositoReservado As String = parametro.GetValor("DEPOSITO RESERVADOS", "51",
                                                                   "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega",
                                                                   ClsVariablesSesion.Instancia.Sucursal.id)
                        'Validamos el parámetro DEPOSITO RESERVADOS
                        If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(x) x.id = depositoReservado) Then
                            ' In console mode the invalid deposit is only reported, and the
                            ' reservation still goes ahead with that value.
                            If mensajesPorConsola Then
                                Console.WriteLine("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbNewLine &
                                            "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores." & vbNewLine)
                            Else
                                Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbNewLine &
                                            "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                            End If
                        End If

                        Dim ACCION_RESERVA As String = "INGRESO"
                        Dim TIPO_RESERVA As String = "RESERVADO"

                        Dim lstCantReserva As New List(Of producto_cantidad)
                        For Each fl As factura_linea In .lst_FacturaLinea
                            ' Only quantity-controlled product lines (producto_stk_id = 0) that
                            ' name a real or virtual deposit are reserved. Each one keeps its
                            ' quantity but is redirected to the reserved deposit.
                            If fl.producto_id > 0 And fl.producto_stk_id = 0 AndAlso (fl.deposito_id > 0 Or fl.v_deposito_id > 0) Then
                                Dim pc As New producto_cantidad
                                pc.producto_id = fl.producto_id
                                pc.deposito_id = depositoReservado
                                pc.cantidad = fl.cantidad
                                pc.v_factura_linea_id = fl.id
                                ' Lot data is copied only when the global USA CONTROL LOTE
                                ' parameter is "1" and the product tracks lots. The parameter is
                                ' read again for every line.
                                If parametro.GetValor("USA CONTROL LOTE", "0", "") = "1" AndAlso fl.Producto.control_lote Then
                                    pc.npNroLote = fl.vAdicNroLote
                                    pc.npVencimientoLote = fl.vAdicVencimientoLote
                                End If
                                lstCantReserva.Add(pc)
                            End If
                        Next
                        ' All reservations are posted in one call as an INGRESO of type RESERVADO.
                        ClsProductoCantidad.ActualizarStock(ACCION_RESERVA, TIPO_RESERVA, False, lstCantReserva, Factura, Nothing, Nothing, True)

                    End If

                End If

                ' Payments are written after the invoice and its lines have ids.
                PersistirPagos()

            End With

            ' Only reconciled invoices that are type "T", or that come from a fiscal point not
            ' using the electronic web service, are linked to the fiscal lot. Pto_vta must be set,
            ' because And does not short-circuit.
            If Factura.conciliado And (Factura.tipo = "T" OrElse (Factura.Pto_vta.vEsFiscal And Not Factura.Pto_vta.v_FEWebService)) Then
                'tabla relacional con el lote factura
                FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
                FiscalLoteLinea.factura_id = Factura.id
                FiscalLoteLinea.Insert(getConn, gettrn)
            End If

            ' Currency 1 is always included, plus the currency of each payment's form of payment.
            ' Grouping by id runs the accounting once per currency, so payments in currencies 1, 2
            ' and 2 give runs for 1 and 2.
            Dim lst_Monedas As New List(Of moneda)
            lst_Monedas.Add(New moneda(1))
            lst_Monedas.AddRange((From p As pago In Factura.lst_Pago Select p.Forma_pago.Moneda).ToList)

            For Each m In (From mo As moneda In lst_Monedas
                           Group mo By id = mo.id Into Group Select Group.First).ToList
                ClsVentaContable.VentaContable(Factura, m, ClsVariablesSesion.Instancia, Nothing)
            Next

            Dim dom As orden_entrega
            If hacerOrdenDeEntrega Then
                dom = GenerarOrdenEntrega()

                ' The time slot is expected as "HH..-HH..". Both indexes find the same first dash.
                ' For example, "09:00-13:00" gives primerIndice 5 and hour "09"; lenN1 is
                ' 11-5-1=5, so Substring(6,5) is "13:00" and the hour is "13". A slot without "-"
                ' makes Substring throw, which the Catch rethrows.
                Dim fechaEntrega As Date = CType(Factura.getAdicional("fecha_envio_seleccionada"), Date)
                Dim franjaHoraria As String = Factura.getAdicional("franja_horaria")
                Dim primerIndice = franjaHoraria.IndexOf("-")
                Dim horaDesdeCadena = franjaHoraria.Substring(0, primerIndice).Substring(0, 2)
                Dim segundoIndice = franjaHoraria.IndexOf("-")
                Dim lenFranja = franjaHoraria.Length
                Dim lenN1 = lenFranja - segundoIndice - 1
                Dim horaHastaCadena = franjaHoraria.Substring(primerIndice + 1, lenN1).Substring(0, 2)
                ' The order starts at the slot's first hour on the selected date, and horaHasta
                ' marks the end of the window.
                dom.fecha_entrega = New Date(fechaEntrega.Year, fechaEntrega.Month, fechaEntrega.Day, CInt(horaDesdeCadena), 0, 0)

                Dim horaHasta As New Date(fechaEntrega.Year, fechaEntrega.Month, fechaEntrega.Day, CInt(horaHastaCadena), 0, 0)
                dom.vHoraHastaAdic = horaHasta
                dom.cliente_sucursal_id = Factura.vIdClienteSucEntregaAdic

                dom.Update(getConn, gettrn)

            End If

            ' When the pre-printed paper limits the invoice, the extra invoices are generated
            ' before any fiscal or electronic sending.
            If esUnaFacturaLimitadaPorPapelPreImpreso() Then
                GenerarFacturasExtrasDebidoAlPreImpreso()
            End If

            If Factura.conciliado Then

                Dim c As String = Factura.nro_factura

                Dim primerIntento As Boolean = True
                Dim cError As String = ""
                EnviarFacturaFiscalOElectronica(primerIntento, cError)

                If c <> Factura.nro_factura Then
                    ModificaComprobanteAsientoFc(c)
                    If hacerOrdenDeEntrega Then
                        ModificarComprobanteOrdenEntrega(c, dom)
                    End If
                End If

            End If

        Catch ex As Exception
            ' In console mode the error is also printed. It is rethrown with the message alone,
            ' losing type and stack trace.
            If mensajesPorConsola Then
                Console.WriteLine(ex.Message)
            End If
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The header is inserted first because its id is written on every line. The number is the
    ''' branch number with width 4, a dash, and the value of orden_entrega.ReturnLastNro with width
    ''' 8, both through CerosAIzq. Both dates are set to FechaHora, and the order's state is NUEVA.
    ''' </summary>
    Private Function GenerarOrdenEntrega() As orden_entrega

        Dim v_OE_POR_TRABAJO As String = parametro.GetValor("USA ORDEN ENTREGA TRABAJO", "0", "1=Si el sistema utiliza Ordenes de Entrega de Trabajos. 0=No utiliza")

        Dim ord_ent As New orden_entrega
        Dim suc As sucursal = Factura.Sucursal
        With Factura
            ord_ent.EstadoFila = "N"
            ord_ent.entidad_id = .entidad_id
            ord_ent.Entidad = .Entidad
            ord_ent.nro_factura = .nro_factura
            ord_ent.usuario_id = .usuario_id
            ord_ent.Usuario = .Usuario
            ord_ent.nro_orden = FuncUtiles.CerosAIzq(suc.nro, 4, "0", True) & "-" &
                FuncUtiles.CerosAIzq(orden_entrega.ReturnLastNro(suc.id), 8, "0", True)
            ord_ent.sucursal_id = suc.id
            ord_ent.fechahora = FechaHora
            ord_ent.fecha_entrega = FechaHora
            ord_ent.tipo = "ENTREGA"
            ord_ent.observacion = .observacion
            ord_ent.estado = "NUEVA"
            ord_ent.vPieAdic = .vPieAdic
            ord_ent.Insert(getConn, gettrn)

            'Determinamos las Lineas Entregables
            Dim lst_fl As New List(Of factura_linea)
            ' CBool turns "1" into True and "0" into False; a non-numeric value such as "Si"
            ' throws.
            If CBool(v_OE_POR_TRABAJO) Then
                ' Lines already tied to a remito line are left out. Work-price lines are included
                ' only when the trabajo parameter is on. The rest are processed in vOrdenAdic
                ' order.
                lst_fl = Factura.lst_FacturaLinea.FindAll(Function(x) (x.producto_stk_id > 0 Or x.producto_id > 0 Or x.trabajo_precio_id > 0) AndAlso x.vRemitoLineaIdAdic = 0)
            Else
                lst_fl = Factura.lst_FacturaLinea.FindAll(Function(x) (x.producto_stk_id > 0 Or x.producto_id > 0) AndAlso x.vRemitoLineaIdAdic = 0)
            End If

            For Each fl As factura_linea In (From cc As factura_linea In lst_fl Order By cc.vOrdenAdic).ToList
                Dim orl As New orden_entrega_linea
                orl.cantidad = fl.cantidad
                orl.cod_bar = fl.cod_bar

                'Por un bug producido porque se seteo el usuario_id del Producto
                If fl.Producto.id = 0 Then
                    fl.Producto = Nothing
                End If

                orl.descripcion = fl.descripcion
                orl.producto_id = fl.producto_id
                orl.Producto = fl.Producto
                orl.deposito_id = 0
                orl.trabajo_precio_id = fl.trabajo_precio_id
                orl.Trabajo_Precio = fl.TrabajoPrecio
                'Introduce el deposito reservado por si la Factura tambien controla Stock tambien por Cantidad
                If fl.producto_stk_id > 0 Or (fl.producto_id > 0 AndAlso fl.deposito_id > 0) Then
                    ' This reads the parameter for the invoice's branch, while
                    ' PersistirFacturaVentaCantidad reads it for the session branch. When the two
                    ' branches differ, the lookups can return different deposits.
                    orl.deposito_id = CInt(parametro.GetValor("DEPOSITO RESERVADOS", "51",
                                                              "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega",
                                                              suc.id))
                End If

                orl.factura_linea_id = fl.id
                orl.Factura_linea = fl
                orl.EstadoFila = "N"
                ' String.Contains is case-sensitive and ignores Option Compare Text, so only
                ' "REPARTO" in capitals selects home delivery.
                orl.tipo_entrega = If(ord_ent.vPieAdic.Contains("REPARTO"), "ENTREGA A DOMICILIO", "RETIRA DE DEPOSITO")
                orl.fecha_entrega = FechaHora
                orl.orden_entrega_id = ord_ent.id
                orl.Insert(getConn, gettrn)
                orl = Nothing
            Next
        End With
        Return ord_ent
    End Function

    ''' <summary>
    ''' Invoice lines that came from a remito line are linked back: the remito line and its pickup
    ''' order line both get the invoice line id. It needs fl.id, so it is useful only after the
    ''' lines are inserted. The remito line is read without the transaction but written inside it.
    ''' </summary>
    Private Sub GenerarRelacionOrdenEntregaRetiroLinea()
        For Each fl As factura_linea In Factura.lst_FacturaLinea.FindAll(Function(x) x.vRemitoLineaIdAdic > 0)
            Dim rml As New remito_linea
            rml.FillByremito_linea(fl.vRemitoLineaIdAdic, ClsVariablesSesion.Instancia.getConn)
            If rml IsNot Nothing AndAlso rml.id > 0 Then
                rml.factura_linea_id = fl.id
                rml.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)

                rml.OrdenEntregaRetiroLinea.Orden_entrega_linea.factura_linea_id = fl.id
                rml.OrdenEntregaRetiroLinea.Orden_entrega_linea.Update(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The deposit comes from the product's most recent quantity movement. First throws if the
    ''' product has none. The movement state is EGRESO for sales and NC-INGRESO for credit-note
    ''' returns.
    ''' </summary>
    Private Sub PersistirMovimientoCantidad(fl As factura_linea, movimientoEgreso As Boolean)

        Dim mc As New movimiento_cantidad
        mc.fechahora = FechaHora
        mc.cantidad = fl.cantidad
        mc.producto_id = fl.producto_id
        mc.factura_id = fl.Factura.id
        mc.deposito_id = (From m In fl.Producto.lst_Movimiento_cantidad Order By m.fechahora Descending).First.deposito_id
        mc.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
        If movimientoEgreso Then
            mc.movimiento_estado_id = movimiento_estado.getIdEstado("EGRESO", "EGRESO")
        Else
            mc.movimiento_estado_id = movimiento_estado.getIdEstado("NC-INGRESO", "INGRESO")
        End If

        mc.Insert(getConn, gettrn)
        mc = Nothing

    End Sub

    Public Sub PersistirNotaCreditoCantidad()

        Try

            ' The process name joins tipo_factura and " VENTA", for example "NOTA DE CREDITO
            ' VENTA".
            Dim p As New proceso(Factura.tipo_factura & " VENTA", "", Nothing, "")
            p.fecha_operacion = Factura.fecha
            p.Insert(getConn, gettrn)

            Dim nc As New factura
            nc = Factura.Clone
            nc.proceso_id = p.id
            ' Unlike the invoice, a credit note with a repeated number is rejected rather than
            ' renumbered.
            If nc.get_nroRepetido(0) Then
                Throw New Exception("Número de Nota de Crèdito repetido")
            End If
            nc.Insert(getConn, gettrn)

            For Each lc As factura_linea In Factura.lst_FacturaLinea
                Dim cd As New cred_deb
                Dim nblc As New factura_linea
                nblc = lc.Clone
                nblc.factura_id = nc.id
                ' Each cloned line takes the first currency in lst_Moneda.
                nblc.moneda_id = (From m In ClsEnumerados.Instancia.lst_Moneda Select m).First.id
                nblc.Insert(getConn, gettrn)
                ' Only lines that already have an id get a cred_deb link from the original line to
                ' the cloned one. For product lines, a modal dialog asks for the reason;
                ' cancelling stores an empty reason.
                If lc.id > 0 Then
                    cd.factura_linea_id = lc.id
                    cd.cred_deb_linea_id = nblc.id
                    'Si es producto se pide el motivo de la NC
                    If lc.producto_id > 0 Then
                        Using FRMMOT As New FrmMotivoNC(lc.descripcion)
                            If FRMMOT.ShowDialog = DialogResult.OK Then
                                cd.observaciones = CType(FRMMOT.Tag, String)
                            Else
                                cd.observaciones = ""
                            End If
                        End Using
                    End If
                    cd.Insert(getConn, gettrn)
                End If
            Next

            ' Taxes not marked "D" are moved onto the note, which changes the original tax objects
            ' themselves.
            For Each i As factura_impuesto In Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
                i.factura_id = nc.id
                i.Insert(getConn, gettrn)
            Next

            ' PersistirPagos works on Factura, so the original object takes the note's id and
            ' process before payments are written. Its payments are then moved onto nc, which
            ' becomes Factura for the accounting step.
            Factura.id = nc.id
            Factura.proceso_id = nc.proceso_id

            nc.lst_Pago.Clear()
            PersistirPagos()
            nc.lst_Pago.AddRange(Factura.lst_Pago)
            Factura = nc

            Dim mcte As New moneda
            mcte = (From m In ClsEnumerados.Instancia.lst_Moneda Select m).First
            ClsVentaContable.VentaContable(Factura, mcte, ClsVariablesSesion.Instancia, Nothing)

        Catch ex As Exception
            ' The error is rethrown with only its message, as in PersistirFacturaVentaCantidad.
            Throw New Exception(ex.Message)
        End Try

    End Sub

End Class
