' Saves a sales invoice and everything attached to it, passing getConn and gettrn to every insert
' and update. It assigns a salesperson when enabled and persists advance credit notes. It then
' writes a process record, fixes the invoice number, and stores each line with its cost and stock
' work. Serialized items (producto_stk) get their own sale and optional reservation movements,
' while quantity products are gathered into one list for ActualizarStock. Order status, taxes,
' payments, the fiscal batch line and accounting entries per currency follow, in that order.
Option Compare Text

Imports modEntities.ClsEnumerados
Imports modFiscal
Imports modStock
Imports modStock.ClsProductoStk
Imports modEntities
Imports modEntities.cfg_Configuracion
Imports modFunciones.FuncUtiles
Imports MySql.Data.MySqlClient
Imports Telerik.Reporting.Processing
Imports modTesoreria
Imports modServicios
Imports modReportes
Imports modEcom
Imports Telerik.Reporting

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Public Functions"
    ''' <summary>
    ''' haceOrdenEntrega adds reservation movements and a delivery order; reservarStock False keeps
    ''' quantity lines out of stock work; strErrores is handed to the stock and e-commerce sync
    ''' calls.
    ''' </summary>
    Public Sub PersistirFacturaVenta(haceOrdenEntrega As Boolean, Optional mensajesPorConsola As Boolean = False, Optional ByRef strErrores As String = "", Optional ByVal VencimientoLotePrecargado As Boolean = False, Optional ByVal reservarStock As Boolean = True)
        ' An Optional ByRef argument can still arrive as Nothing, so it is normalized before being
        ' passed on.
        If strErrores Is Nothing Then strErrores = ""
        Try

            ' Only the value "1" enables the assignment; "0" is passed as the default.
            If parametro.GetValor("ASIGNAR VENDEDOR PRIMERA VENTA", "0", "1=Si el cliente aún no tiene un Vendedor asignado para la sucursal o empresa actual, se le asigna el usuario que cargó la factura. 0=No lo asigna automáticamente.", ClsEnumerados.Acceso.Oculto, "SISTEMA") = "1" Then
                ' Looks for an existing VENDEDOR role for the invoicing user in the invoice's
                ' branch; And evaluates all three conditions on every entry.
                If Not Factura.Cliente.lst_ClienteUsuarioSucursal.Exists(Function(cus As cliente_usuario_sucursal) cus.sucursal_id = Factura.sucursal_id And cus.usuario_id = Factura.usuario_id And cus.getPermisoRol("VENDEDOR") = 1) Then
                    Dim newCUS As New cliente_usuario_sucursal
                    newCUS.sucursal_id = Factura.sucursal_id
                    newCUS.usuario_id = Factura.usuario_id
                    newCUS.cliente_id = Factura.entidad_id
                    newCUS.setPermisoRol("VENDEDOR")
                    newCUS.empresa_id = ClsVariablesSesion.Instancia.Empresa.id
                    newCUS.Insert(getConn, gettrn)
                    ' Added to the in-memory list too, so later checks on this Cliente see it
                    ' without reloading.
                    Factura.Cliente.lst_ClienteUsuarioSucursal.Add(newCUS)
                End If
            End If

            ' The credit notes in lstNCAnticipos are persisted before the invoice; their process
            ' rows are linked to the invoice's process only after the invoice insert below.
            PrepararNCPorAnticipos()

            ' A single instance serves every credit note; only its Factura is replaced on each
            ' pass.
            Dim clsNC As New ClsFacturaVta

            For Each nc As factura In lstNCAnticipos
                clsNC.Factura = nc
                clsNC.PersistirNotaCredito()
            Next

            With Factura

                ' The process is inserted first because its id becomes the invoice's proceso_id.
                .Proceso = New proceso("FACTURA VENTA", .nro_factura, .fecha)
                .Proceso.observacion = .observacion
                .Proceso.Insert(getConn, gettrn)
                .entrega_local = True

                .proceso_id = .Proceso.id
                ' A repeated number is recomputed. Fiscal points of sale with a fiscal
                ' configuration read the printer's last number and add 1, EPSON_TICKET through its
                ' own class. Other points use ReturnLastNro as returned. For example, a last
                ' printer number of 41 passes 42 to CerosAIzq with width 8, and the result follows
                ' vNro and a hyphen.
                If .nroRepetido Then
                    With .Pto_vta
                        If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                            If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                                Dim epson As New ClsFiscalEPSONTICKET(Factura.Pto_vta)
                                Factura.nro_factura = Factura.Pto_vta.vNro & "-" & CerosAIzq(epson.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura) + 1, 8, "0", True)
                            Else
                                Factura.nro_factura = Factura.Pto_vta.vNro & "-" & CerosAIzq(iFiscal.getUltimoNroFactura(Factura) + 1, 8, "0", True)
                            End If
                        Else
                            Factura.nro_factura = Factura.Pto_vta.vNro & "-" & CerosAIzq(Factura.ReturnLastNro(Factura.sucursal_id, Factura.tipo, Factura.conciliado, Factura.pto_vta_id), 8, "0", True)
                        End If
                    End With

                End If
                ' Inserted once the number is final and before any line, since lines and movements
                ' need Factura.id.
                .Insert(getConn, gettrn)
                ' Each credit note's process is given the invoice's process as proceso_id, which
                ' exists only now.
                For Each ncCancel In lstNCAnticipos
                    ncCancel.Proceso.proceso_id = .proceso_id
                    ncCancel.Proceso.Update(getConn, gettrn)
                Next
            End With

            Dim lstpc As New List(Of producto_cantidad)
            Dim ltsProdStk As New List(Of producto_stk)

            ' Zeroing deposito_id makes the quantity branch below skip these lines, because it
            ' requires deposito_id > 0; serialized lines are not affected.
            If Not reservarStock Then
                For Each fal As factura_linea In Factura.lst_FacturaLinea
                    fal.deposito_id = 0
                Next
            End If

            ' Promotions are spread over the lines only for VENTA invoices, before costs are taken
            ' and lines inserted.
            If Factura.tipo_factura = "VENTA" Then
                DistribuirPromocionEnLineas(Factura.lst_FacturaLinea)
            End If

            For Each fl As factura_linea In Factura.lst_FacturaLinea


                ' For serialized lines the product id and brand come from the stock item rather
                ' than from the line.
                If fl.producto_stk_id > 0 Then
                    fl.producto_id = fl.Producto_stk.producto_id
                    fl.Producto.MarKa = CType(fl.Producto_stk, producto).MarKa
                End If

                fl.factura_id = Factura.id
                If fl.moneda_id = 0 Then
                    fl.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos
                End If

                ' Cost priority is stock item, then product, then work price (its cost or sale
                ' price per Param_USA_COSTOS_TRABAJOS); anything else costs 0.
                If fl.producto_stk_id > 0 Then
                    fl.costo = fl.Producto_stk.vCostoBruto
                ElseIf fl.producto_id > 0 Then
                    fl.costo = fl.Producto.vCostoBruto
                ElseIf fl.trabajo_precio_id > 0 Then
                    If Param_USA_COSTOS_TRABAJOS Then
                        fl.costo = fl.TrabajoPrecio.costo
                    Else
                        fl.costo = fl.TrabajoPrecio.precio_vta
                    End If
                Else
                    fl.costo = 0
                End If

                ' The line is inserted before the stock work so that fl.id can be stored in
                ' v_factura_linea_id.
                fl.Insert(getConn, gettrn)
                ' A serialized item is sold when it is in stock or tied to a remito line.
                ' Otherwise the error is printed in console mode or thrown.
                If fl.producto_stk_id > 0 Then
                    If fl.Producto_stk.isStock OrElse fl.vRemitoLineaIdAdic > 0 Then
                        fl.Producto_stk.vendido = True
                        fl.Producto_stk.Update(getConn, gettrn)

                        ' Only items not tied to a remito line get an egress; its deposit is the
                        ' one from the item's last movement.
                        If fl.vRemitoLineaIdAdic = 0 Then
                            Dim mov As New movimiento
                            mov.fechahora = FechaHora
                            mov.movimiento_estado_id = movimiento_estado.getIdEstado("VENTA", "EGRESO")
                            mov.producto_stk_id = fl.Producto_stk.id
                            mov.deposito_id = fl.Producto_stk.vUltimoMovimiento.deposito_id
                            mov.usuario_id = CType(ClsVariablesSesion.Instancia.Usuario, entidad).id
                            mov.factura_id = Factura.id
                            mov.propio = True
                            mov.Insert(getConn, gettrn)

                            ' With a delivery order, a second movement puts the item into the
                            ' DEPOSITO RESERVADOS deposit of the session branch. The default is
                            ' "51", converted to Integer.
                            If haceOrdenEntrega Then
                                mov = New movimiento
                                mov.fechahora = FechaHora
                                mov.movimiento_estado_id = movimiento_estado.getIdEstado("RESERVADO", "INGRESO")
                                mov.producto_stk_id = fl.Producto_stk.id
                                mov.deposito_id = CType(parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id), Integer)
                                If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(dep) dep.id = mov.deposito_id) Then
                                    ' In console mode a deposit missing from lst_DepositoSucursal
                                    ' is only reported, and the movement is still inserted with
                                    ' that id.
                                    If mensajesPorConsola Then
                                        Console.WriteLine("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores." & vbCrLf)
                                    Else
                                        Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                                    End If
                                End If
                                mov.usuario_id = CType(ClsVariablesSesion.Instancia.Usuario, entidad).id
                                mov.factura_id = Factura.id
                                mov.propio = True
                                mov.Insert(getConn, gettrn)
                                mov.IncrementarSegundos(getConn, gettrn)
                            End If
                        End If
                    Else
                        If mensajesPorConsola Then
                            Console.WriteLine("No se encuentra stock del producto " & CType(fl.Producto_stk, producto).vCodDesc & vbCrLf)
                        Else
                            Throw New Exception("No se encuentra stock del producto " & CType(fl.Producto_stk, producto).vCodDesc)
                        End If
                    End If

                    ' Items from remito lines are left out of the e-commerce stock sync.
                    If fl.vRemitoLineaIdAdic = 0 Then
                        ltsProdStk.Add(fl.Producto_stk)
                    End If

                ElseIf fl.producto_id > 0 And Not fl.Producto.es_producto_stk And fl.deposito_id > 0 Then
                    ' Quantity products with a deposit are staged from fl.ProductoCantidad.Clone,
                    ' with quantity and lot data taken from the line.
                    Dim pc As producto_cantidad = fl.ProductoCantidad.Clone
                    pc.cantidad = fl.cantidad
                    pc.npVencimientoLote = fl.vVencimientoLote
                    pc.npNroLote = fl.vAdicNroLote
                    pc.npProductoLoteId = fl.ProductoCantidad.npProductoLoteId

                    ' The deposit is overridden for work-order lines without a prefactura, which
                    ' use the service order deposit. Prefactura lines use the branch's DEPOSITO
                    ' RESERVADOS, where the default "0" throws. Otherwise the ProductoCantidad
                    ' deposit stays.
                    If fl.orden_id > 0 AndAlso Prefactura.id = 0 Then
                        Dim servi As New ClsServicios
                        pc.deposito_id = servi.DepositoOrden.id
                    ElseIf Prefactura.id > 0 AndAlso fl.prefactura_linea_id > 0 Then
                        Dim depReservado As String = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Solo_Lectura, "VENTA")
                        If depReservado = 0 Then
                            Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
                        End If
                        pc.deposito_id = depReservado
                    End If

                    ' Prefactura links are marked as existing lines.
                    If Prefactura.id > 0 AndAlso fl.prefactura_linea_id > 0 Then
                        pc.v_prefactura_linea_id = fl.prefactura_linea_id
                        pc.v_prefactura_linea_nueva = False
                    End If

                    If fl.orden_id > 0 Then
                        ' The order must hold a non-serialized line for the same product; the
                        ' first match's id is linked.
                        pc.v_orden_linea_id = fl.Orden.lst_OrdenProducto_stk.Find(Function(os As orden_producto_stk) os.producto_stk_id = 0 AndAlso os.producto_id = fl.producto_id).id
                        pc.v_orden_linea_nueva = False
                    End If

                    pc.v_factura_linea_id = fl.id
                    ' The invoice-line link is flagged new only when the invoice row state is "N".
                    If Factura.EstadoFila = "N" Then pc.v_factura_linea_nueva = True

                    ' Lines tied to a remito line take no stock movement here.
                    If (fl.vRemitoLineaIdAdic = 0) Then
                        ' Only free lines (no order, no prefactura) are checked, and only when
                        ' negative stock is not allowed. The Where tests each returned row alone,
                        ' without summing. For example, rows of 3 and 4 for a line of 5 match
                        ' nothing and throw.
                        If fl.orden_id = 0 AndAlso fl.prefactura_linea_id = 0 AndAlso Not Param_FACTURAR_CON_STOCK_NEGATIVO Then
                            Dim idsProducto As New List(Of Integer) From {fl.producto_id}
                            If producto_cantidad.FillListByProductoIds(idsProducto, getConn, fl.cantidad).Where(Function(pcf)
                                                                                                                     Return pcf.cantidad >= fl.cantidad
                                                                                                                 End Function).ToList.Any Then
                                lstpc.Add(pc)
                            Else
                                Throw New Exception("No se encuentra stock del producto " & fl.Producto.vCodDesc & " ID: " & fl.producto_id & ", es posible que se haya movido del deposito el producto seleccionado.")
                            End If
                        Else
                            lstpc.Add(pc)
                        End If
                    End If

                ElseIf fl.trabajo_precio_id > 0 OrElse fl.orden_id > 0 Then
                ElseIf fl.promocion_linea_id > 0 Then

                End If

            Next
            ' All staged quantity lines leave stock in one VENTA egress call.
            If lstpc.Any Then
                ClsProductoCantidad.ActualizarStock("EGRESO", "VENTA", False, lstpc, Factura, , , True)

                If haceOrdenEntrega Then
                    ' The reservation deposit is read again here with default "51" and validated
                    ' the same way as for serialized items.
                    Dim depResOE As String = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)
                    If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(dep) dep.id = depResOE) Then
                        If mensajesPorConsola Then
                            Console.WriteLine("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores." & vbCrLf)
                        Else
                            Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                        End If
                    End If

                    Dim lpc As New List(Of producto_cantidad)

                    ' Each entry is copied with its order, prefactura and lot links, changing only
                    ' the deposit; v_factura_linea_nueva is set False.
                    For Each pc As producto_cantidad In lstpc
                        lpc.Add(New producto_cantidad With {.producto_id = pc.producto_id, .cantidad = pc.cantidad, .deposito_id = depResOE, .v_factura_linea_id = pc.v_factura_linea_id, .v_factura_linea_nueva = False,
                                                            .v_prefactura_linea_id = pc.v_prefactura_linea_id, .v_prefactura_linea_nueva = pc.v_prefactura_linea_nueva, .v_orden_linea_id = pc.v_orden_linea_id, .v_orden_linea_nueva = pc.v_orden_linea_nueva,
                                                            .npNroLote = pc.npNroLote, .npProductoLoteId = pc.npProductoLoteId, .npVencimientoLote = pc.npVencimientoLote})
                    Next
                    ' strErrores is passed on to the reservation ingress.
                    ClsProductoCantidad.ActualizarStock("INGRESO", "RESERVADO", False, lpc, Factura, , , True, , Nothing, strErrores)
                End If

            End If
            If ltsProdStk.Any Then
                ' Serialized items sold here are pushed to the e-commerce stock sync together.
                modStock.ClsProductoStk.ActualizarStockSimpleCommerce(ltsProdStk, strErrores)
            End If

            ' Keeps the first line of each distinct orden_id, including the group of lines with
            ' orden_id 0.
            Dim var = (From cp In Factura.lst_FacturaLinea
                       Group cp By cp.orden_id Into Group = Group
                       Select Group.First).ToList


            For Each cp In var
                ' A work order with no client is linked to the invoice's client.
                If cp.orden_id > 0 And cp.Orden.cliente_id = 0 Then
                    VincularClienteOT(Factura.Cliente, cp.Orden)
                End If

                ' An order that is SUPERVISADA in the database is marked invoiced and persisted as
                ' ENTREGADA. A SENIA service on the group's first line blocks this unless it is a
                ' used advance.
                If cp.Orden.vEstadoEnBase = "SUPERVISADA" Then
                    If Not cp.Servicio.vEsTipo("SENIA") OrElse cp.vEsAnticipoUtilizado Then
                        cp.Orden.facturada = True
                        cp.Orden.Update(getConn, gettrn)
                        Dim sOrden2 As New modServicios.ClsServicios
                        sOrden2.Orden = cp.Orden
                        sOrden2.OrdenLinea.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                        sOrden2.PersistirLineaOrden("ENTREGADA")
                    End If
                End If
            Next

            ' Taxes are recalculated after all lines are stored and before payments are persisted,
            ' once without and once with the flag True.
            RecalcularImpuestos(Factura)
            RecalcularImpuestos(Factura, True)

            PersistirPagos()

            ' A fiscal batch line is written only for conciliado invoices of type T or from fiscal
            ' points of sale without the web service; FiscalLote must already hold its id.
            If Factura.conciliado And (Factura.tipo = "T" OrElse
               (Factura.Pto_vta.vEsFiscal And Not Factura.Pto_vta.v_FEWebService)) Then

                FiscalLoteLinea.fiscal_lote_id = FiscalLote.id
                FiscalLoteLinea.factura_id = Factura.id
                FiscalLoteLinea.Insert(getConn, gettrn)

            End If

            ' Accounting runs once per distinct currency id: currency 1 always, plus each payment
            ' method's currency. Payments in currencies 1 and 2 give two runs, not three.
            Dim lstMonComprobante As New List(Of moneda)
            lstMonComprobante.Add(New moneda(1))
            lstMonComprobante.AddRange((From p In Factura.lst_Pago Select p.Forma_pago.Moneda).ToList)
            For Each mon In (From mo In lstMonComprobante Group mo By mo.id Into Group = Group Select Group.First).ToList

                ClsVentaContable.VentaContable(Factura, mon, ClsVariablesSesion.Instancia)
            Next

            ' The delivery order is generated only after the stock movements and accounting above.
            If haceOrdenEntrega Then
                GenerarOrdenEntrega()
            End If

            ' Remito-linked lines get their delivery-order link in a separate step.
            If Factura.lst_FacturaLinea.Exists(Function(x) x.vRemitoLineaIdAdic > 0) Then
                GenerarRelacionOrdenEntregaRetiroLinea()
            End If

            ' Prefactura movements are handled last, after the invoice and its stock are in place.
            If Prefactura.id > 0 Then
                tratarMovimientosPrefactura()
            End If

        Catch ex As Exception
            ' In console mode the error is printed and the method returns normally. Otherwise a
            ' new Exception carrying only the message is thrown.
            If mensajesPorConsola Then
                System.Console.WriteLine(ex.Message)
            Else
                Throw New Exception(ex.Message)
            End If
        End Try

    End Sub

#End Region

End Class
