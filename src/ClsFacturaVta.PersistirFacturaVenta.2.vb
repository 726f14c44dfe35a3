' Persists a sales invoice and every side effect it triggers, all through the connection and
' transaction returned by getConn and gettrn. It optionally assigns a seller to the client,
' persists credit notes for advances, then inserts the process and the invoice, renumbering the
' invoice when its number is already taken. It inserts each line with a computed cost and moves
' stock for serialized units and quantity-based products, optionally reserving stock. It then
' closes supervised orders and persists taxes, payments, the fiscal lot line, accounting per
' currency and delivery follow-ups. The order of inserts matters because each later step uses ids
' from earlier ones, and Option Compare Text makes every literal string comparison here
' case-insensitive.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports modEntities
Imports modFunciones
Imports modServicios
Imports modPermisos
Imports modComunicacion
Imports modFiscal
Imports modStock
Imports modTarjeta
Imports modWebServices

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Métodos"

    ''' <summary>
    ''' haceOrdenEntrega adds reservation movements and a delivery order. With mensajesPorConsola
    ''' True, several stock and parameter errors are printed and processing continues instead of
    ''' throwing. strErrores is passed by reference to the stock and commerce updates. reservarStock
    ''' False clears each line's deposito_id, which keeps those lines out of the quantity-stock
    ''' branch further down.
    ''' </summary>
    Public Sub PersistirFacturaVenta(haceOrdenEntrega As Boolean, Optional ByVal mensajesPorConsola As Boolean = False, Optional ByRef strErrores As String = "", Optional ByVal VencimientoLotePrecargado As Boolean = False, Optional reservarStock As Boolean = True)
        Try
            ' Only a parameter value of exactly "1" enables this, and the default is "0". Option
            ' Compare Text makes the comparison case-insensitive.
            Dim SolicitaVendedor As Boolean = modEntities.parametro.GetValor("ASIGNAR VENDEDOR PRIMERA VENTA", "0", "1=Si el cliente aún no tiene un Vendedor asignado para la sucursal o empresa actual, se le asigna el usuario que cargó la factura. 0=No lo asigna automáticamente.", modEntities.ClsEnumerados.Acceso.Privado, "SISTEMA") = "1"
            If SolicitaVendedor Then
                ' A seller is created only when no existing client/user/branch entry carries the
                ' VENDEDOR role. Adding it to the in-memory list keeps later checks on the same
                ' client consistent without reloading.
                If Not Me.Factura.Cliente.lst_ClienteUsuarioSucursal.Exists(Function(x) x.tieneRol("VENDEDOR")) Then
                    ' No hay ninguno asignado, lo generamos automáticamente con el usuario en curso
                    Dim vendedor As New modEntities.cliente_usuario_sucursal
                    vendedor.sucursal_id = Me.Factura.sucursal_id
                    vendedor.usuario_id = Me.Factura.usuario_id
                    vendedor.cliente_id = Me.Factura.entidad_id
                    vendedor.setPermisoRol("VENDEDOR")
                    vendedor.empresa_id = modEntities.ClsVariablesSesion.Instancia.Empresa.id

                    ' The insert runs inside the invoice transaction, so a later failure that
                    ' rolls back also discards the seller assignment.
                    vendedor.Insert(Me.getConn, Me.gettrn)
                    Me.Factura.Cliente.lst_ClienteUsuarioSucursal.Add(vendedor)
                End If
            End If
            '1. Genero las NC de NC anticipo
            PrepararNCPorAnticipos()

            ' One helper instance is reused, with its Factura swapped on each iteration.
            ' PrepararNCPorAnticipos is expected to have filled lstNCAnticipos before this loop.
            Dim ncv As New ClsFacturaVta
            For Each nc As modEntities.factura In lstNCAnticipos
                ncv.Factura = nc
                ncv.PersistirNotaCredito("", "", False)
            Next

            With Me.Factura
                ' The process is inserted before the invoice because its generated id is copied
                ' into proceso_id, which the invoice insert then stores.
                .Proceso = New modEntities.proceso("FACTURA VENTA", .nro_factura, .fecha, "")
                .Proceso.observacion = .observacion
                .Proceso.Insert(Me.getConn, Me.gettrn) 'insert de proceso.
                '2.2 Persisto la factura
                .entrega_local = True
                .proceso_id = .Proceso.id
                ' When the current number is already taken, a new one is built as the
                ' point-of-sale number, a dash and an eight-digit zero-padded sequence. For
                ' example, vNro "0003" with a last fiscal number of 41 gives "0003-00000042".
                If .nroRepetido(0) Then
                    With .Pto_vta
                        If .vEsFiscal AndAlso .PtoVtaFiscal.pto_vta_id > 0 Then
                            'Muestro numeración interna
                            If .PtoVtaFiscal.marca = "EPSON_TICKET" Then
                                ' When the fiscal printer's marca is EPSON_TICKET, the last number
                                ' comes from the printer class by document type and tipo_factura.
                                ' Other fiscal points of sale use iFiscal, and both add 1.
                                Dim iEpson As New ClsFiscalEPSONTICKET(Me.Factura.Pto_vta)
                                Me.Factura.nro_factura = Factura.Pto_vta.vNro & "-" & modFunciones.FuncUtiles.CerosAIzq(iEpson.BuscarUltimoNroGenerado(Factura.tipo, Factura.tipo_factura) + 1, 8, "0", True)
                            Else
                                Me.Factura.nro_factura = Factura.Pto_vta.vNro & "-" & modFunciones.FuncUtiles.CerosAIzq(Me.iFiscal.getUltimoNroFactura(Me.Factura) + 1, 8, "0", True)
                            End If
                        Else
                            ' For non-fiscal points of sale, the value from ReturnLastNro is used
                            ' as returned, with no increment, scoped by branch, type, conciliado
                            ' flag and point of sale.
                            Me.Factura.nro_factura = Factura.Pto_vta.vNro & "-" & modFunciones.FuncUtiles.CerosAIzq(Me.Factura.ReturnLastNro(Me.Factura.sucursal_id, Me.Factura.tipo, Me.Factura.conciliado, Me.Factura.pto_vta_id), 8, "0", True)
                        End If
                    End With
                End If
                ' After this insert the invoice id exists, and the lines and movements below
                ' depend on it.
                .Insert(Me.getConn, Me.gettrn)

                ' se actualizan los procesos de las facturas asociadas con el proceso de la factura de venta (no deberían ser mas de 2)
                For Each nc As modEntities.factura In lstNCAnticipos
                    ' Each advance credit note's process is attached to this invoice's process,
                    ' which ties them together.
                    nc.Proceso.proceso_id = .proceso_id
                    nc.Proceso.Update(Me.getConn, Me.gettrn)
                Next

                '3. Persisto productos vendidos
                Dim productos_cantidad As New List(Of modEntities.producto_cantidad)
                Dim MovimientosStockFactura As New List(Of modEntities.producto_cantidad)
                Dim productostock As New List(Of modEntities.producto_stk)
                ''1. Recorrer las líneas de la factura para determinar la cantidad de productos en stock vendidos
                If Not reservarStock Then
                    ' A deposito_id of 0 fails the deposito_id > 0 test in the line loop, so these
                    ' lines produce no quantity stock movement.
                    For Each ln As modEntities.factura_linea In .lst_FacturaLinea
                        ln.deposito_id = 0
                    Next
                End If

                If Me.Factura.tipo_factura = "VENTA" Then
                    ' Promotions are distributed across lines before any line is inserted, so the
                    ' persisted amounts already reflect the distribution.
                    DistribuirPromocionEnLineas(.lst_FacturaLinea) ' Tratamiento unificado para promociones agrupadas manuales y automáticas
                End If

                For Each ln As modEntities.factura_linea In .lst_FacturaLinea
                    ' For serialized units, the product and brand are taken from the stock unit,
                    ' which overrides whatever the line carried.
                    If ln.producto_stk_id > 0 Then
                        ln.producto_id = ln.Producto_stk.producto_id
                        ln.Producto.MarKa = ln.Producto_stk.MarKa
                    End If
                    ln.factura_id = .id
                    ' Lines without a currency default to id 1. That same currency is always
                    ' included in the accounting loop near the end.
                    If ln.moneda_id = 0 Then ln.moneda_id = 1
                    ' Cost priority is stock unit, then product, then work price, then 0. For work
                    ' lines, a configuration flag picks either the work cost or its sale price.
                    If ln.producto_stk_id > 0 Then
                        ln.costo = ln.Producto_stk.vCostoBruto
                    ElseIf ln.producto_id > 0 Then
                        ln.costo = ln.Producto.vCostoBruto
                    ElseIf ln.trabajo_precio_id > 0 Then
                        'nuevo parametro para trabajos con o sin uso de costos
                        If modEntities.cfg_Configuracion.Param_USA_COSTOS_TRABAJOS Then
                            ln.costo = ln.TrabajoPrecio.costo
                        Else
                            ln.costo = ln.TrabajoPrecio.precio_vta
                        End If
                    Else
                        ln.costo = 0
                    End If
                    ' Inserting the line yields ln.id, which is later copied into
                    ' v_factura_linea_id to link stock movements to this line.
                    ln.Insert(Me.getConn, Me.gettrn)
                    If ln.producto_stk_id > 0 Then
                        ' A serialized unit must be in stock, or must come from a pickup
                        ' delivery-note line, to be sold. Otherwise the line is reported or an
                        ' exception is thrown.
                        If ln.Producto_stk.isStock(0) OrElse ln.vRemitoLineaIdAdic > 0 Then
                            ln.Producto_stk.vendido = True
                            ln.Producto_stk.Update(Me.getConn, Me.gettrn)
                            ' The VENTA egress movement is written only for units that do not come
                            ' from a delivery-note line. Its deposit is taken from the unit's last
                            ' movement.
                            If ln.vRemitoLineaIdAdic = 0 Then
                                Dim nmov As New movimiento
                                nmov.fechahora = ClsMain.FechaHora
                                nmov.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("VENTA", "EGRESO")
                                nmov.producto_stk_id = ln.Producto_stk.id
                                nmov.deposito_id = ln.Producto_stk.vUltimoMovimiento.deposito_id
                                nmov.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                                nmov.factura_id = .id
                                nmov.propio = True
                                nmov.Insert(Me.getConn, Me.gettrn)
                                ' The reservation moves the unit into the branch's DEPOSITO
                                ' RESERVADOS deposit, which is validated against the branch
                                ' deposit list. In console mode an invalid deposit is only
                                ' printed, and the movement is still inserted.
                                If haceOrdenEntrega Then
                                    '4. Genero e ingreso los movimientos de RESERVA DE STOCK en el depósito sucursal
                                    Dim nmov2 As New movimiento
                                    nmov2.fechahora = ClsMain.FechaHora
                                    nmov2.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("RESERVADO", "INGRESO")
                                    nmov2.producto_stk_id = ln.Producto_stk.id
                                    nmov2.deposito_id = modEntities.parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", modEntities.ClsVariablesSesion.Instancia.Sucursal.id)
                                    If Not modEntities.ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(x) x.id = nmov2.deposito_id) Then
                                        If mensajesPorConsola Then
                                            System.Console.WriteLine("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores." & vbCrLf)
                                        Else
                                            Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                                        End If
                                    End If

                                    nmov2.usuario_id = modEntities.ClsVariablesSesion.Instancia.Usuario.id
                                    nmov2.factura_id = .id
                                    nmov2.propio = True
                                    nmov2.Insert(Me.getConn, Me.gettrn)
                                    ' Both movements take ClsMain.FechaHora, but
                                    ' IncrementarSegundos is applied only to the reservation
                                    ' movement after its insert.
                                    nmov2.IncrementarSegundos(Me.getConn, Me.gettrn)
                                End If
                            End If
                        Else
                            If mensajesPorConsola Then
                                System.Console.WriteLine("No se encuentra stock del producto " & ln.Producto_stk.vCodDesc & vbCrLf)
                            Else
                                Throw New Exception("No se encuentra stock del producto " & ln.Producto_stk.vCodDesc)
                            End If
                        End If
                        ' Only units that do not come from a delivery note are sent to the
                        ' commerce stock update.
                        If ln.vRemitoLineaIdAdic = 0 Then
                            productostock.Add(ln.Producto_stk)
                        End If
                    Else
                        ' This branch covers products counted by quantity, not serialized ones,
                        ' and only lines that still have a deposit. Cloning keeps the line's own
                        ' ProductoCantidad unchanged while the quantity and lot data are
                        ' overwritten.
                        If ln.producto_id > 0 And Not ln.Producto.es_producto_stk And ln.deposito_id > 0 Then
                            Dim pcln As producto_cantidad = ln.ProductoCantidad.Clone
                            pcln.cantidad = ln.cantidad

                            '***********************************
                            '******  Vencimiento de lote   *****
                            '***********************************

                            pcln.npVencimientoLote = ln.vVencimientoLote

                            'RQ 63 - salida de lote con nro de lote seleccionado
                            pcln.npNroLote = ln.vAdicNroLote
                            pcln.npProductoLoteId = ln.ProductoCantidad.npProductoLoteId

                            '***********************************

                            ' lugar donde se emite el punto de venta
                            If ln.orden_id > 0 AndAlso Me.Prefactura.id = 0 Then
                                ' es entrega desde el punto de venta vinculada a una orden. pongo el depósito de la orden 
                                Dim obj As New ClsServicios()
                                Dim doid As Integer = obj.DepositoOrden.id
                                pcln.deposito_id = doid
                            ElseIf Me.Prefactura.id > 0 AndAlso ln.prefactura_linea_id > 0 Then
                                Dim depproductos_reservados As String = modEntities.parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", modEntities.ClsVariablesSesion.Instancia.Sucursal.id, modEntities.ClsEnumerados.Acceso.Publico, "VENTA")
                                If depproductos_reservados = 0 Then
                                    Throw New Exception("No está configurado el parámetro '" & "DEPOSITO RESERVADOS" & "' para esta sucursal.")
                                Else
                                    pcln.deposito_id = CInt(depproductos_reservados)
                                End If
                            Else
                                ' es entrega directa desde el punto de venta. Pongo el deposito que tiene asignado el item
                            End If

                            'agregado en base a DEPOSITO PARA PRODUCTOS PERMITE DUPLICADOS en frontend.
                            If Me.Prefactura.id > 0 AndAlso ln.prefactura_linea_id > 0 Then
                                pcln.v_prefactura_linea_id = ln.prefactura_linea_id
                                pcln.v_prefactura_linea_nueva = False
                            End If

                            ' This links to the first order stock line with the same product, a
                            ' positive quantity and no discard flag. Find returns Nothing when
                            ' none matches, and reading id then raises an exception handled by the
                            ' outer Catch.
                            If ln.orden_id > 0 Then
                                ' agregado el vinculo con la línea de la orden en la cantidad del producto
                                pcln.v_orden_linea_id = ln.Orden.lst_OrdenProducto_stk.Find(Function(x) (x.producto_id = ln.producto_id AndAlso x.cantidad > 0 AndAlso Not x.vEsDescarteANulo)).id
                                pcln.v_orden_linea_nueva = False
                            End If

                            pcln.v_factura_linea_id = ln.id
                            ' A row state of "N" marks the invoice as new, so the stock layer
                            ' treats the linked invoice line as newly created.
                            If Me.Factura.EstadoFila = "N" Then
                                pcln.v_factura_linea_nueva = True
                            End If

                            'RQ 63 - punto de venta contra stock negativo

                            If ln.vRemitoLineaIdAdic = 0 Then
                                ' The stock-availability check applies only to plain sales without
                                ' an order or prefactura, and only when the configuration forbids
                                ' negative stock. Lines that come from a delivery note are never
                                ' added to the egress list.
                                If ln.orden_id = 0 AndAlso ln.prefactura_linea_id = 0 AndAlso Not modEntities.cfg_Configuracion.Param_FACTURAR_CON_STOCK_NEGATIVO Then
                                    Dim procids As New List(Of Integer)
                                    procids.Add(ln.producto_id)
                                    Dim produlist As List(Of Integer) = procids.ToList()
                                    Dim pc As List(Of modEntities.producto_cantidad) = modEntities.producto_cantidad.FillListByProductoIds(produlist, Me.getConn, ln.cantidad)

                                    ' ojo esto funciona si la mercaderia en el deposito 1 (depósito para restaurar stock) no tiene stock suficeinte para cbrir la cantidad vendida, porque 
                                    ' en ese caso no devuelve el eemnto
                                    pc = pc.Where(Function(pr) pr.cantidad > 0).ToList
                                    'correccion error en puntos: no generar stock negativo en stockbruto para productos que usan control de stock
                                    If Not pc.Any Then
                                        Throw New Exception("No se encuentra stock del producto " & ln.Producto.vCodDesc & " ID: " & ln.producto_id & ", es posible que se haya movido del deposito el producto seleccionado.")
                                    End If
                                    productos_cantidad.Add(pcln)
                                Else
                                    productos_cantidad.Add(pcln)
                                End If
                            End If
                        Else
                            'Verificar que tipo de linea es.
                            If ln.trabajo_precio_id > 0 Then
                                'Es una linea de trabajo, no tratar borrado/repuestos
                            ElseIf ln.orden_id > 0 Then
                                'Es una linea de orden de entrega, no tratar borrado/repuestos
                            ElseIf ln.promocion_linea_id > 0 Then

                            End If
                        End If
                    End If
                Next ln
                ' All quantity lines are taken out of stock in one ActualizarStock call as an
                ' EGRESO/VENTA movement.
                If productos_cantidad.Any Then
                    'Bajo stock
                    modStock.ClsProductoCantidad.ActualizarStock("EGRESO", "VENTA", False, productos_cantidad, Me.Factura, Nothing, Nothing, True)

                    If haceOrdenEntrega Then
                        'Subo stock
                        'RESERVAR STOCK DE PRODUCTOS VENDIDOS (SALIDA DEL DEPOSITO CIERRE)
                        Dim doe As String = modEntities.parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", modEntities.ClsVariablesSesion.Instancia.Sucursal.id)

                        ' CInt raises an exception if the parameter is not numeric. In console
                        ' mode a numeric but unknown deposit is only printed, and the reservation
                        ' still proceeds.
                        If Not modEntities.ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(x) x.id = CInt(doe)) Then
                            If mensajesPorConsola Then
                                System.Console.WriteLine("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores." & vbCrLf)
                            Else
                                Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf & "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
                            End If
                        End If

                        Dim productos_cantidad2 As New List(Of modEntities.producto_cantidad)
                        ' Each reservation copy keeps the quantity, the prefactura and order links
                        ' and the lot data. It targets the reserve deposit and sets
                        ' v_factura_linea_nueva to False.
                        For Each pc As modEntities.producto_cantidad In productos_cantidad
                            productos_cantidad2.Add(New modEntities.producto_cantidad With {.producto_id = pc.producto_id, .cantidad = pc.cantidad, .deposito_id = CInt(doe),
                                  .v_factura_linea_id = pc.v_factura_linea_id, .v_factura_linea_nueva = False, .v_prefactura_linea_id = pc.v_prefactura_linea_id,
                                  .v_prefactura_linea_nueva = pc.v_prefactura_linea_nueva, .v_orden_linea_id = pc.v_orden_linea_id, .v_orden_linea_nueva = pc.v_orden_linea_nueva,
                                  .npNroLote = pc.npNroLote, .npProductoLoteId = pc.npProductoLoteId, .npVencimientoLote = pc.npVencimientoLote})
                        Next
                        modStock.ClsProductoCantidad.ActualizarStock("INGRESO", "RESERVADO", False, productos_cantidad2, Me.Factura, Nothing, Nothing, True, 0, Nothing, strErrores, Nothing)

                    End If
                End If

                'Cambio stock productos en PCommerce
                If productostock.Any Then
                    'actualizacion local en tablas PCOMMERCE
                    modStock.ClsProductoStk.ActualizarStockSimpleCommerce(productostock, strErrores)
                End If

                'Persisto lineas de orden de reparacion
                For Each linea As modEntities.factura_linea In .lst_FacturaLinea.GroupBy(Function(ln) ln.orden_id, Function(orden_id, a) New With {.orden_id = orden_id, .Group = a}).Select(Function(a) a.Group.First).ToList
                    ' no hace entrega con prefacturacion
                    If linea.orden_id > 0 And linea.Orden.cliente_id = 0 Then
                        ' An order with no client is linked to the invoice client before its state
                        ' is evaluated.
                        VincularClienteOT(.Cliente, linea.Orden)
                    End If

                    ' Only orders whose stored state is SUPERVISADA are acted on. A line that is
                    ' not a SENIA service, or that is a used advance, marks the order as invoiced
                    ' and records an ENTREGADA order line for the current branch.
                    Dim vEstadoOrden As String = linea.Orden.vEstadoEnBase
                    Select Case vEstadoOrden
                        Case "SUPERVISADA"
                            If linea.Servicio.vEsTipo("SENIA") = False OrElse linea.vEsAnticipoUtilizado Then 'no se habia implementado el vinculo de ENTREGA O FACTURA con orden MANUALMENTE para SENIAS, se cambio para el controlar el nuevo uso de seña vinculada.
                                'si se cambio a una orden de produccion externa al actualizar el estado a supervisada
                                'esto se da cuando se cierra la producción desde el punto de venta.
                                ' mantengo el cambio de estado de la orden a entregada por venta si no está cambiada por el otro sistema
                                linea.Orden.facturada = True
                                linea.Orden.Update(Me.getConn, Me.gettrn)
                                Dim ostk As New modServicios.ClsServicios()
                                ostk.Orden = linea.Orden
                                ostk.OrdenLinea.sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                                ostk.PersistirLineaOrden("ENTREGADA")
                            End If
                    End Select
                Next
                'persisto impuestos
                RecalcularImpuestos(Me.Factura, False)
                RecalcularImpuestos(Me.Factura, True)
                'persisto pagos
                PersistirPagos()
            End With

            ' 8. Persisto lote fiscal
            '20230727-tratamiento para facturar de comprobantes generados desde el sitio web
            If Me.Factura.conciliado And (Me.Factura.tipo = "T" OrElse (Me.Factura.Pto_vta.vEsFiscal And Not Me.Factura.Pto_vta.v_FEWebService)) Then
                With Me.FiscalLoteLinea
                    .fiscal_lote_id = Me.FiscalLote.id
                    .factura_id = Me.Factura.id
                    .Insert(Me.getConn, Me.gettrn)
                End With
            End If

            ' 9. Persisto movimientos de venta a tesorería
            Dim monedas As New List(Of modEntities.moneda)
            ' Currency 1 is always included, followed by each payment's currency. Duplicates are
            ' removed by id before VentaContable runs once per currency. For example, payments in
            ' 1, 2 and 2 give the list 1, 1, 2, 2 and two accounting calls, for 1 and 2.
            monedas.Add(New modEntities.moneda(1))
            monedas.AddRange((From p As modEntities.pago In Me.Factura.lst_Pago Select p.Forma_pago.Moneda).ToList)
            For Each mda As modEntities.moneda In (From mo As modEntities.moneda In monedas Group By mo.id Into Group Select Group.First).ToList()
                ClsVentaContable.VentaContable(Me.Factura, mda, modEntities.ClsVariablesSesion.Instancia, Nothing)
            Next

            If haceOrdenEntrega Then
                ' The delivery order is generated only after every line, movement and payment has
                ' been persisted.
                Me.GenerarOrdenEntrega()
            End If
            ' verifico si tiene retiro desde PV para generar orden de entrega
            If Me.Factura.lst_FacturaLinea.Exists(Function(x) x.vRemitoLineaIdAdic > 0) Then
                ' Any line coming from a pickup delivery note triggers the relationship between
                ' the delivery order and the pickup lines.
                Me.GenerarRelacionOrdenEntregaRetiroLinea()
            End If
            If Me.Prefactura.id > 0 Then
                ' Prefactura movements are handled last, once the invoice and its stock changes
                ' exist.
                tratarMovimientosPrefactura()
            End If

        Catch ex As Exception
            ' In console mode the error is printed and the method returns normally, so the caller
            ' sees no failure. Otherwise a new exception carrying only the original message is
            ' thrown.
            If mensajesPorConsola Then
                System.Console.WriteLine(ex.Message)
            Else
                Throw New Exception(ex.Message)
            End If
        End Try
    End Sub

#End Region

End Class
