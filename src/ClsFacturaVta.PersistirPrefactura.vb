' Saves the sale being edited in Factura as a prefactura, using the current connection and
' transaction. It first rejects a prefactura that the database already links to a different
' invoice, renumbers it if its number is taken, and inserts or updates the header. On an update it
' deletes the lines, payments and movements saved before and reverses quantity stock, because
' everything below is written again from Factura. Each non-deleted invoice line becomes a
' prefactura line and, unless esPreNC, moves its stock into the reserved deposit. Payments are
' then copied with the detail row that matches their form of payment.
Option Compare Text
Imports modEntities
Imports modFunciones
Imports modStock
Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "FUNCIONES VENTA"

    ''' <summary>
    ''' strErrores is handed by reference to ActualizarStockSimpleCommerce. With esPreNC set, no
    ''' stock or movements are touched, either when undoing or when saving.
    ''' </summary>
    Public Sub PersistirPrefactura(Optional ByRef strErrores As String = "", Optional esPreNC As Boolean = False)
        ' Replaces Nothing with an empty string, so ActualizarStockSimpleCommerce always gets a
        ' string.
        If strErrores Is Nothing Then strErrores = ""
        ' Quantity-based lines are gathered here during the line loop and posted in bulk after it.
        ' Serialized products go into lstProdStk.
        Dim lstProdCant As New List(Of producto_cantidad)
        Dim lstProdStk As New List(Of producto_stk)
        'primero controlo si se esta eliminando la prefactura, solo para verificar que no este facturada.
        If Prefactura.id > 0 Then
            ' Reads the stored row again through the connection, so the check below sees what the
            ' database holds and not the in-memory copy.
            Dim PrefacturaAux As New prefactura
            PrefacturaAux.FillByprefactura(Prefactura.id, getConn)
            ' Throws only when the stored row has an invoice and it is not the one in memory.
            ' Stored 0 passes, stored 57 with 57 in memory passes, and stored 57 with 0 in memory
            ' throws.
            If PrefacturaAux.factura_id > 0 And Not PrefacturaAux.factura_id = Prefactura.factura_id Then
                Throw New Exception("La prefactura ya fue facturada: " & PrefacturaAux.Factura.v_PrefijoTipoNro)
            End If
        End If

        If Prefactura.NroRepetido() Then
            ' Builds a new number from the branch number and the last used number, padded by
            ' CerosAIzq to 4 and 8 places with "0" and joined by a hyphen.
            Prefactura.nro_prefactura = CerosAIzq(ClsVariablesSesion.Instancia.Sucursal.nro, 4, "0", True) & "-" & CerosAIzq(Prefactura.ReturnLastNro(), 8, "0", True)
        End If
        ' Must run before any child insert, because the lines, payments and movements below take
        ' Prefactura.id. Afterwards EstadoFila tells whether the row was new or updated.
        Prefactura.InsertUpdate(getConn, gettrn)
        ' Only an existing prefactura ("U") has saved children to clear. A new one goes straight
        ' to the copy.
        If Prefactura.EstadoFila = "U" Then
            'Se insertaron directamente de la factura durante el update, por eso hay que borrarlas antes de insertarlas
            For Each dr In Prefactura.lst_PrefacturaLinea
                ' Every saved line is removed, because the whole line set is rebuilt from
                ' Factura.lst_FacturaLinea below.
                dr.Delete(getConn, gettrn)
            Next
            ' The detail rows of each payment are deleted before the payment itself, and the vale
            ' lines before their vale, so children always go before their parent.
            For Each dr In Prefactura.lst_PrefacturaPago
                dr.PrePagoTarjeta.Delete(getConn, gettrn)
                dr.PreCheque.Delete(getConn, gettrn)
                dr.PrepagoCtacte.Delete(getConn, gettrn)
                dr.PrepagoCuenta.Delete(getConn, gettrn)
                dr.PrepagoRetencion.Delete(getConn, gettrn)
                For Each dv In dr.PrepagoVale.lstPrepagoValeLinea
                    dv.Delete(getConn, gettrn)
                Next
                dr.PrepagoVale.Delete(getConn, gettrn)
                dr.Delete(getConn, gettrn)
            Next
            For Each dr In Prefactura.lstMovimiento
                ' Removes the movements saved earlier for this prefactura. The line loop below
                ' inserts fresh ones for serialized products.
                dr.Delete(getConn, gettrn)
            Next

            ' Undoes the earlier stock effect of quantity-based (non-stk) lines before they are
            ' inserted again. A pre credit note moved no stock, so it has none to undo.
            If (cfg_Configuracion.Param_USA_PRODUCTO_CANTIDAD OrElse cfg_Configuracion.Param_COMBINA_PRODUCTO_STOCK_Y_CANTIDAD) AndAlso Not esPreNC Then
                'Primero desactualizo el stock de los productos no stk
                Dim clsProdCant As New ClsProductoCantidad
                'se copia la FV para que el clon de los valores posteriores no impacte en esta (Determinar calidad)
                Dim FacturaAux As prefactura = Prefactura.Clone
                ' Uses the same filter as the quantity branch of the line loop (product set, not
                ' serialized, deposit set), so exactly the lines that moved quantity stock before
                ' are undone.
                FacturaAux.lst_PrefacturaLinea = Prefactura.lst_PrefacturaLinea.Where(Function(pl) pl.producto_id > 0 AndAlso Not pl.Producto.es_producto_stk AndAlso pl.deposito_id > 0).ToList
                clsProdCant.Prefactura = FacturaAux
                ' With no such lines there is nothing to reverse, and the reserved-deposit
                ' parameter is not even read.
                If FacturaAux.lst_PrefacturaLinea.Any Then
                    ' The two "ELIMINACION" calls mirror the two bulk postings made further down:
                    ' one for the lines' own deposits, and one for the reserved deposit using
                    ' "EGRESO".
                    clsProdCant.ActualizarStockYMovimientosPrefactura("ELIMINACION", 0, False, "")

                    Dim deposito = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Privado, "VENTA")
                    ' The parameter defaults to "0", so a branch without it configured stops here
                    ' instead of reversing stock in deposit 0.
                    If deposito = 0 Then Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
                    clsProdCant.ActualizarStockYMovimientosPrefactura("ELIMINACION", deposito, True, "EGRESO")
                End If
            End If
        End If
        ' Runs before the copy, so the line values copied below already include whatever the
        ' promotion distribution sets on the invoice lines.
        DistribuirPromocionEnLineas(Factura.lst_FacturaLinea)
        ' Lines marked "D" are left out, so a line deleted on screen leaves no prefactura line and
        ' moves no stock.
        For Each fl In Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D")
            Dim prefac_linea As New prefactura_linea
            With prefac_linea
                .cantidad = fl.cantidad
                .descripcion = fl.descripcion
                .bonificacion = fl.bonificacion
                .interes = fl.interes
                .adicionales = fl.adicionales
                .setAdicional("lista_precio_id", fl.getAdicional("lista_precio_id"))
                .iva = fl.iva
                ' A zero rate is taken from the service and then from the product. When a line has
                ' both, the product's rate wins because it is assigned last.
                If .iva = 0 Then
                    If fl.servicio_id > 0 Then
                        .iva = fl.Servicio.iva
                    End If
                    If fl.producto_id > 0 Then
                        .iva = fl.Producto.vIva
                    End If
                End If
                .suntuario = fl.suntuario
                .precio = fl.precio
                .cod_bar = fl.cod_bar
                .prefactura_id = Prefactura.id
                .producto_id = fl.producto_id
                .producto_stk_id = fl.producto_stk_id
                If .producto_stk_id > 0 Then
                    .deposito_id = fl.deposito_id
                Else
                    .deposito_id = fl.deposito_id
                End If
                .contrato_id = fl.contrato_id
                .servicio_id = fl.servicio_id
                .trabajo_precio_id = fl.trabajo_precio_id
                .gasto_tipo_id = fl.gasto_tipo_id
                .orden_id = fl.orden_id
                .promocion_linea_id = fl.promocion_linea_id
                'libro diario del asiento pago a proveedor
                If fl.v_LibroDiario.id > 0 Then
                    ' Lines that carry a journal entry keep its voucher in cod_bar instead of the
                    ' bar code copied above.
                    .cod_bar = fl.v_LibroDiario.comprobante
                End If
                'Para devoluciones
                If fl.CredDeb.Factura_linea.id > 0 Then
                    .setAdicional("factura_linea_id", fl.CredDeb.factura_linea_id)
                    If fl.CredDeb.observaciones.Trim.Length > 0 Then .setAdicional("motivo_devolucion", fl.CredDeb.observaciones)
                ElseIf FacturaDeNota.lst_FacturaLinea.Count > 0 Then
                    fl.CredDeb.Factura_linea = FacturaDeNota.lst_FacturaLinea.First
                    fl.CredDeb.factura_linea_id = fl.CredDeb.Factura_linea.id
                    .setAdicional("factura_linea_id", fl.CredDeb.factura_linea_id)
                    If fl.CredDeb.observaciones.Trim.Length > 0 Then .setAdicional("motivo_devolucion", fl.CredDeb.observaciones)
                End If
                'Para preNotas de credito de ventas con devolución de productos
                If fl.vFacturaLinea.id > 0 Then
                    .setAdicional("factura_linea_id", fl.vFacturaLinea.id)
                End If
                'Suma el ID del cheque de reventa al adicional de la linea de la prefactura
                If fl.Cheque_Movimiento.cheque_id > 0 Then .setAdicional("cheque_id", fl.Cheque_Movimiento.cheque_id)

                ' Inserted before any stock work, so prefac_linea.id exists when it is copied into
                ' pc.v_prefactura_linea_id.
                .Insert(getConn, gettrn)
                ' A pre credit note only records lines. Stock is left as it is, matching the undo
                ' step above, which also skips it.
                If Not esPreNC Then
                    'Si se esta usando stock, actualizo los valores
                    If fl.producto_stk_id > 0 Then
                        ' The serialized product must still be in stock for the line's deposit.
                        ' Otherwise the exception ends the whole save.
                        If fl.Producto_stk.isStock(.Deposito) Then
                            fl.Producto_stk.lst_Movimiento = Nothing
                            Dim IdDeposito As Integer = fl.Producto_stk.vUltimoDeposito.id
                            ' The egress leaves the product's last known deposit, and its clone
                            ' below enters the reserved deposit. Together the two movements move
                            ' the item into reserve.
                            Dim mov As New movimiento With {
                                .fechahora = ClsMain.FechaHora,
                                .movimiento_estado_id = movimiento_estado.getIdEstado("PREFACTURA EGRESO", "EGRESO"),
                                .producto_stk_id = fl.producto_stk_id,
                                .deposito_id = IdDeposito,
                                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id,
                                .prefactura_id = Prefactura.id
                            }
                            mov.Insert(getConn, gettrn)
                            'MOVIMIENTO DEL EGRESO en Reservados
                            Dim Reservados = parametro.GetValor("DEPOSITO RESERVADOS", "0",
                                   "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.",
                                   ClsVariablesSesion.Instancia.Sucursal.id, ClsEnumerados.Acceso.Privado, "VENTA")
                            ' Same check as in the undo step. The parameter must name a deposit,
                            ' or the line's reservation cannot be recorded.
                            If Reservados = 0 Then Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
                            ' The clone keeps the time, product, user and prefactura of the
                            ' egress. Only its state and deposit change to make it the matching
                            ' ingress.
                            Dim movRes As movimiento = mov.Clone
                            movRes.movimiento_estado_id = movimiento_estado.getIdEstado("PREFACTURA INGRESO", "INGRESO")
                            movRes.deposito_id = Reservados

                            movRes.Insert(getConn, gettrn)
                            movRes.IncrementarSegundos(getConn, gettrn)
                        Else
                            Throw New Exception("No se encuentra stock del producto " & fl.Producto_stk.vCodDesc & " ID: " & fl.producto_stk_id & ", es posible tambien que se haya movido del deposito el producto seleccionado.")
                        End If

                        ' Collected for one ActualizarStockSimpleCommerce call after the loop.
                        lstProdStk.Add(fl.Producto_stk)

                    ElseIf fl.producto_id > 0 AndAlso Not fl.Producto.es_producto_stk AndAlso fl.deposito_id > 0 Then

                        ' Requires a stock row for the product in the line's own deposit, unless
                        ' selling with negative stock is allowed.
                        If Not producto_cantidad.FillListByProductoIds(New List(Of Integer) From {fl.producto_id}, getConn, fl.cantidad).Where(Function(p) p.deposito_id = fl.deposito_id).ToList.Any AndAlso Not cfg_Configuracion.Param_FACTURAR_CON_STOCK_NEGATIVO Then
                            Throw New Exception("No se encuentra stock del producto " & fl.Producto.vCodDesc & " ID: " & fl.producto_id & ", es posible que se haya movido del deposito el producto seleccionado.")
                        End If
                        ' A clone carries the line's deposit and quantity, so changing them leaves
                        ' fl.ProductoCantidad as it was.
                        Dim pc As producto_cantidad = fl.ProductoCantidad.Clone
                        pc.deposito_id = fl.deposito_id
                        pc.cantidad = fl.cantidad
                        'Aca va la orden relacionada
                        If fl.orden_id > 0 Then
                            ' Links the quantity to the order line for the same product that has
                            ' no serialized product (producto_stk_id 0).
                            pc.v_orden_linea_id = fl.Orden.lst_OrdenProducto_stk.Find(Function(x) x.producto_stk_id = 0 AndAlso x.producto_id = fl.producto_id).id
                            pc.v_orden_linea_nueva = False
                        End If
                        pc.v_prefactura_linea_id = prefac_linea.id
                        ' Marks the link as new only when the whole prefactura was just inserted.
                        If Prefactura.EstadoFila = "N" Then
                            pc.v_prefactura_linea_nueva = True
                        End If
                        lstProdCant.Add(pc)
                    End If
                End If
            End With
        Next

        ' Groups the lines by orden_id and keeps the first of each group, so each order is handled
        ' once. For lines with orders 7, 7 and 9 the loop runs twice.
        For Each lineaOrden In Factura.lst_FacturaLinea.Where(Function(fl) fl.EstadoFila <> "D" AndAlso fl.orden_id > 0).GroupBy(Function(fl) fl.orden_id, Function(orden_id, a) New With {orden_id, .Group = a}).Select(Function(a) a.Group.First).ToList
            'crea las caracteristicas de la orden, como no se copian las caracteristicas al momento de hacer la prefactura
            For Each oc In lineaOrden.Orden.lst_OrdenCaracteristica.FindAll(Function(x) x.EstadoFila = "N")
                oc.orden_id = lineaOrden.orden_id
                oc.Insert(getConn, gettrn)
            Next
        Next

        If lstProdCant.Any Then
            ' Quantities first leave the lines' own deposits. The loop below then enters the same
            ' quantities into the reserved deposit, so 3 units taken from deposit 2 show up as 3
            ' reserved units.
            ClsProductoCantidad.ActualizarStock("EGRESO", "VENTA", False, lstProdCant, Prefactura, True, 0)
            'ingreso al despósito reservado.
            'Aguas que en algún escenario, se puede necesitar que la cantidad se una parte se entregue y otra parte se guarde en un depósito de preventa.
            Dim deposito As String = parametro.GetValor("DEPOSITO RESERVADOS", "51",
                                   "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega",
                                   ClsVariablesSesion.Instancia.Sucursal.id)
            ' The reserved deposit must be one of the branch's deposits, or the later deliveries
            ' from it would fail.
            If ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(d) d.id = deposito) = False Then
                Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf &
                                    "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
            End If

            ' New objects are built instead of clones, so only the listed fields are carried over
            ' and lstProdCant keeps its original deposits.
            Dim lstProdCantIngreso As New List(Of producto_cantidad)
            For Each o In lstProdCant
                lstProdCantIngreso.Add(New producto_cantidad With {
                    .producto_id = o.producto_id,
                    .cantidad = o.cantidad,
                    .deposito_id = deposito,
                    .v_prefactura_linea_id = o.v_prefactura_linea_id,
                    .v_prefactura_linea_nueva = o.v_prefactura_linea_nueva,
                    .v_orden_linea_id = o.v_orden_linea_id,
                    .v_orden_linea_nueva = o.v_orden_linea_nueva
                })
            Next
            ClsProductoCantidad.ActualizarStock("INGRESO", "RESERVADO", False, lstProdCantIngreso, Prefactura, True, 0)
        End If
        If lstProdStk.Any Then
            ' Serialized products are updated once for the whole prefactura, and any messages go
            ' into strErrores.
            ClsProductoStk.ActualizarStockSimpleCommerce(lstProdStk, strErrores)
        End If


        ' Every payment is copied, annulled ones included, since anulado is copied as it stands.
        For Each p In Factura.lst_Pago

            Dim prefPag As New prefactura_pago
            'Completo el id o lo Inserto para el
            prefPag.importe = p.importe
            prefPag.anulado = p.anulado
            prefPag.prefactura_id = Prefactura.id
            prefPag.forma_pago_id = p.forma_pago_id
            prefPag.recargo = p.recargo
            prefPag.deposito = p.deposito
            prefPag.vuelto = p.vuelto
            ' Inserted first, so prefPag.id is ready for the detail row of its form of payment.
            prefPag.Insert(getConn, gettrn)

            ' The form type is matched by a lowercase substring, checked in the order tarjeta,
            ' cheque, cta cte. The first match wins.
            If p.Forma_pago.tipo.ToLower.Contains("tarjeta") Then
                'Inserto Pago con Tarjeta
                Dim pagoTarj As New prepago_tarjeta
                pagoTarj.cupon = p.PagoTarjeta.cupon
                pagoTarj.lote = p.PagoTarjeta.lote
                pagoTarj.cuotas = p.PagoTarjeta.cuotas
                pagoTarj.conciliado = p.PagoTarjeta.conciliado
                pagoTarj.fecha = p.PagoTarjeta.fecha
                pagoTarj.vencimiento = p.PagoTarjeta.vencimiento
                pagoTarj.controlado = p.PagoTarjeta.controlado
                pagoTarj.porcentaje_comercio = p.PagoTarjeta.porcentaje_comercio
                pagoTarj.porcentaje_banco = p.PagoTarjeta.porcentaje_banco
                pagoTarj.porcentaje_tarjeta = p.PagoTarjeta.porcentaje_tarjeta
                pagoTarj.tope_cliente = p.PagoTarjeta.tope_cliente
                pagoTarj.adicionales = p.PagoTarjeta.adicionales
                pagoTarj.pago_id = prefPag.id
                pagoTarj.lote_id = p.PagoTarjeta.lote_id
                pagoTarj.tarjeta_cobro_id = p.PagoTarjeta.tarjeta_cobro_id
                pagoTarj.tarjeta_banco_id = p.PagoTarjeta.tarjeta_banco_id
                pagoTarj.tarjeta_promocion_id = p.PagoTarjeta.tarjeta_promocion_id
                pagoTarj.Insert(getConn, gettrn)
            ElseIf p.Forma_pago.tipo.ToLower.Contains("cheque") Then
                'Inserto Pago con Cheque
                Dim pagoChp As New precheque With {
                    .banco = p.ChequeMovimiento.Cheque.banco,
                    .fecha_emision = If(p.ChequeMovimiento.Cheque.fecha_emision = dbCOLUMNS.getDefaultValue(GetType(Date)), FechaHoy, p.ChequeMovimiento.Cheque.fecha_emision),
                    .importe = p.ChequeMovimiento.Cheque.importe,
                    .nro_cheque = p.ChequeMovimiento.Cheque.nro_cheque,
                    .pago_prov_id = p.ChequeMovimiento.pago_prov_id,
                    .pertenece = p.ChequeMovimiento.Cheque.pertenece,
                    .vencimiento = If(p.ChequeMovimiento.Cheque.vencimiento = dbCOLUMNS.getDefaultValue(GetType(Date)), FechaHoy, p.ChequeMovimiento.Cheque.vencimiento),
                    .pago_id = prefPag.id
                }
                pagoChp.Insert(getConn, gettrn)
            ElseIf p.Forma_pago.tipo.ToLower.Contains("cta cte") Then
                'Inserto Pago Cliente Cta Cte
                Dim pagoCC As New prepago_ctacte With {
                    .cuotas = p.PagoCtaCte.cuotas,
                    .vencimiento = p.PagoCtaCte.vencimiento,
                    .pago_id = prefPag.id
                }
                pagoCC.Insert(getConn, gettrn)
            Else
                ' Any other type is checked for an account, then a retention, then a vale. If none
                ' applies, only the prefactura_pago row is saved.
                If p.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
                    'Entonces se esta pagando con una Entidad(Cuenta)
                    Dim prepCta As New prepago_cuenta With {
                        .banco_sucursal_cuenta_id = p.PagoCuenta.banco_sucursal_cuenta_id,
                        .fechahora = p.PagoCuenta.fechahora,
                        .nro_referencia = p.PagoCuenta.nro_referencia,
                        .prefactura_pago_id = prefPag.id
                    }
                    prepCta.Insert(getConn, gettrn)
                ElseIf p.PagoRetencion.retencion_id > 0 Then
                    'Entonces se uso una retención para el pago
                    Dim p_ret As New prepago_retencion With {
                        .fecha = p.PagoRetencion.fecha,
                        .importe_neto = p.PagoRetencion.importe_neto,
                        .importe_retenido = p.PagoRetencion.importe_retenido,
                        .nro_retencion = p.PagoRetencion.nro_retencion,
                        .retencion_id = p.PagoRetencion.retencion_id,
                        .prefactura_pago_id = prefPag.id
                    }
                    p_ret.Insert(getConn, gettrn)
                ElseIf p.PagoVale.entidad_id > 0 Then
                    'Entonces se usaron vales canasta o tickets para el pago
                    Dim p_val As New prepago_vale With {
                        .cuotas = p.PagoVale.cuotas,
                        .entidad_id = p.PagoVale.entidad_id,
                        .prefactura_pago_id = prefPag.id
                    }
                    p_val.Insert(getConn, gettrn)
                    ' The vale lines are inserted after their vale, so each one gets p_val.id.
                    For Each vl In p.PagoVale.lstPagoValeLinea
                        Dim p_vali As New prepago_vale_linea With {
                            .cobrado = vl.cobrado,
                            .cuota = vl.cuota,
                            .importe = vl.importe,
                            .nro_comprobante = vl.nro_comprobante,
                            .vencimiento = vl.vencimiento,
                            .prepago_vale_id = p_val.id
                        }
                        p_vali.Insert(getConn, gettrn)
                    Next
                End If
            End If

        Next

        ' Las líneas y los pagos recién guardados se vuelven a leer (al imprimirla, por ejemplo).
        Prefactura.lst_PrefacturaLinea = Nothing
        Prefactura.lst_PrefacturaPago = Nothing
    End Sub
#End Region

End Class
