' Saves the sale held in Me.Factura (its lines and payments) as the prefactura in Me.Prefactura,
' passing Me.getConn and Me.gettrn to every read and write. It refuses to continue when the stored
' prefactura is already linked to a different factura. When the prefactura number is taken it
' assigns a fresh one. On an update it deletes the old lines, payments and movements and reverses
' earlier quantity reservations before writing everything again. Unless esPreNC is set, each
' copied line also reserves its stock: serialized items get an egress/ingress movement pair into
' the reserved deposit, and quantity products are gathered and moved in two bulk calls after the
' loop. Each payment is then copied with at most one detail record, chosen by its payment type.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modStock
Imports modRecursos.FuncRecursos.Predicados
Imports MySql.Data.MySqlClient
Imports modRecursos
Imports modRecursos.FuncRecursos
Imports modTarjeta

Partial Public Class ClsFacturaVta
  Inherits ClsMain

  ''' <summary>
  ''' strErrores collects messages from the stock update near the end, and esPreNC saves lines and
  ''' payments without touching stock.
  ''' </summary>
  Public Sub PersistirPrefactura(Optional ByRef strErrores As String = "", Optional ByVal esPreNC As Boolean = False)
    ' An explicit Nothing from the caller becomes an empty string so later string handling always
    ' has a value.
    If strErrores Is Nothing Then
      strErrores = ""
    End If

    Dim lst_ProductosCantidad As New List(Of producto_cantidad)
    Dim lst_ProductoStk As New List(Of producto_stk)

    ' Only a prefactura that already has an id can have been invoiced, so only then is the stored
    ' row reloaded to compare its factura_id.
    If Me.Prefactura.id > 0 Then
      Dim prefactRec As New prefactura
      prefactRec.FillByprefactura(Me.Prefactura.id, Me.getConn)
      ' For example, if the stored row has factura_id 10 and the in-memory one has 0 or 12, this
      ' throws. If both are 10, or the stored one is 0, saving goes ahead.
      If prefactRec.factura_id > 0 And Me.Prefactura.factura_id <> prefactRec.factura_id Then
        'Si ya hay factura_id distinto entonces NO facturar ni persistir, porque es la 2da vez q se llama que viene con mas lineas que es fallido.
        Throw New Exception("La prefactura ya fue facturada: " & prefactRec.Factura.v_PrefijoTipoNro)
      End If
    End If

    ' The new number joins the branch number (4 places) and ReturnLastNro (8 places) with a
    ' hyphen, both passed through CerosAIzq with "0".
    If Me.Prefactura.NroRepetido() Then 'Si el numero de este presupuesto ya existe , le asigno el siguiente; para q constituya el nro DEFINITIVO
      Me.Prefactura.nro_prefactura = FuncUtiles.CerosAIzq(ClsVariablesSesion.Instancia.Sucursal.nro, 4, "0", True) & "-" & FuncUtiles.CerosAIzq(Me.Prefactura.ReturnLastNro(), 8, "0", True)
    End If
    Me.Prefactura.InsertUpdate(Me.getConn, Me.gettrn)

    ' On an update all children are rebuilt from scratch. Each detail row is deleted before its
    ' parent: vale lines before the vale, and every payment detail before the prefactura_pago.
    If Me.Prefactura.EstadoFila = "U" Then
      'borro las prefactura_linea existentes
      For Each PrefactLinea As prefactura_linea In Me.Prefactura.lst_PrefacturaLinea
        PrefactLinea.Delete(Me.getConn, Me.gettrn)
      Next
      'borro los pagos existentes
      For Each preFactPago As prefactura_pago In Me.Prefactura.lst_PrefacturaPago
        preFactPago.PrePagoTarjeta.Delete(Me.getConn, Me.gettrn)
        preFactPago.PreCheque.Delete(Me.getConn, Me.gettrn)
        preFactPago.PrepagoCtacte.Delete(Me.getConn, Me.gettrn)
        preFactPago.PrepagoCuenta.Delete(Me.getConn, Me.gettrn)
        preFactPago.PrepagoRetencion.Delete(Me.getConn, Me.gettrn)
        For Each preval In preFactPago.PrepagoVale.lstPrepagoValeLinea
          preval.Delete(Me.getConn, Me.gettrn)
        Next
        preFactPago.PrepagoVale.Delete(Me.getConn, Me.gettrn)
        preFactPago.Delete(Me.getConn, Me.gettrn)
      Next
      'borro los movimientos existentes
      For Each mov As movimiento In Me.Prefactura.lstMovimiento
        mov.Delete(Me.getConn, Me.gettrn)
      Next

      ' Quantity-tracked lines (a product that is not es_producto_stk and has a deposit) reserved
      ' stock on the previous save. A clone holding only those lines is handed to
      ' ClsProductoCantidad so those reservations can be reversed.
      If cfg_Configuracion.Param_USA_PRODUCTO_CANTIDAD OrElse cfg_Configuracion.Param_COMBINA_PRODUCTO_STOCK_Y_CANTIDAD Then
        Dim cls_ProductoCantidad As New ClsProductoCantidad
        Dim preFact As prefactura = Prefactura.Clone
        preFact.lst_PrefacturaLinea = Me.Prefactura.lst_PrefacturaLinea.Where(Function(pl) pl.producto_id > 0 AndAlso Not pl.Producto.es_producto_stk AndAlso pl.deposito_id > 0).ToList
        cls_ProductoCantidad.Prefactura = preFact
        If preFact.lst_PrefacturaLinea.Any Then
          ' The first reversal call passes no deposit. The second is made against the reserved
          ' deposit as an "EGRESO".
          cls_ProductoCantidad.ActualizarStockYMovimientosPrefactura("ELIMINACION", 0, False, "")

          Dim strdepositoReservados As String = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, , "VENTA")
          ' The parameter defaults to "0", so an unset value aborts the save before the second
          ' reversal call.
          If CDbl(strdepositoReservados) = 0 Then
            Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
          End If
          cls_ProductoCantidad.ActualizarStockYMovimientosPrefactura("ELIMINACION", CInt(strdepositoReservados), True, "EGRESO")
        End If
      End If
    End If

    ' This runs before the copy, so whatever it sets on the factura lines is what the prefactura
    ' lines receive.
    Me.DistribuirPromocionEnLineas(Me.Factura.lst_FacturaLinea)

    'persisto las lineas
    For Each Facturalin As factura_linea In Me.Factura.lst_FacturaLinea.FindAll(Function(x As factura_linea) x.EstadoFila <> "D")
      ' Lines marked "D" are skipped. Every other line becomes a new prefactura_linea, since the
      ' old ones were deleted above.
      Dim PrefactLinea As New prefactura_linea
      With PrefactLinea
        .cantidad = Facturalin.cantidad
        .descripcion = Facturalin.descripcion
        .bonificacion = Facturalin.bonificacion
        .interes = Facturalin.interes
        .adicionales = Facturalin.adicionales
        .setAdicional("lista_precio_id", Facturalin.getAdicional("lista_precio_id"))
        .iva = Facturalin.iva
        ' A zero IVA falls back to the service's iva and then the product's vIva. When a line has
        ' both a service and a product, the product's value wins.
        If .iva = 0 Then
          If Facturalin.servicio_id > 0 Then
            .iva = Facturalin.Servicio.iva
          End If
          If Facturalin.producto_id > 0 Then
            .iva = Facturalin.Producto.vIva
          End If
        End If
        .suntuario = Facturalin.suntuario
        .precio = Facturalin.precio
        .cod_bar = Facturalin.cod_bar
        .prefactura_id = Me.Prefactura.id
        .producto_id = Facturalin.producto_id
        .producto_stk_id = Facturalin.producto_stk_id
        If .producto_stk_id > 0 Then
          .deposito_id = Facturalin.deposito_id
        Else
          .deposito_id = Facturalin.deposito_id
        End If
        .contrato_id = Facturalin.contrato_id
        .servicio_id = Facturalin.servicio_id
        .trabajo_precio_id = Facturalin.trabajo_precio_id
        .gasto_tipo_id = Facturalin.gasto_tipo_id
        .orden_id = Facturalin.orden_id
        .promocion_linea_id = Facturalin.promocion_linea_id
        ' A line tied to a libro diario entry stores that entry's comprobante in cod_bar,
        ' replacing the line's own code.
        If Facturalin.v_LibroDiario.id > 0 Then
          .cod_bar = Facturalin.v_LibroDiario.comprobante
        End If
        ' A line already linked to a credit/debit line stores that line's id. Otherwise, if
        ' FacturaDeNota has lines, the factura line's own CredDeb is pointed at the first of them,
        ' and that id is stored instead.
        If Facturalin.CredDeb.Factura_linea.id > 0 Then
          .setAdicional("factura_linea_id", Facturalin.CredDeb.factura_linea_id)
          If Facturalin.CredDeb.observaciones.Trim.Length > 0 Then
            .setAdicional("motivo_devolucion", Facturalin.CredDeb.observaciones)
          End If
        ElseIf Me.FacturaDeNota.lst_FacturaLinea.Count > 0 Then
          Facturalin.CredDeb.Factura_linea = Me.FacturaDeNota.lst_FacturaLinea.First
          Facturalin.CredDeb.factura_linea_id = Facturalin.CredDeb.Factura_linea.id
          .setAdicional("factura_linea_id", Facturalin.CredDeb.factura_linea_id)
          If Facturalin.CredDeb.observaciones.Trim.Length > 0 Then
            .setAdicional("motivo_devolucion", Facturalin.CredDeb.observaciones)
          End If
        End If
        ' This is written after the credit/debit block, so the factura_linea_id key is set here
        ' last when vFacturaLinea has an id.
        If Facturalin.vFacturaLinea.id > 0 Then
          .setAdicional("factura_linea_id", Facturalin.vFacturaLinea.id)
        End If
        If Facturalin.Cheque_Movimiento.cheque_id > 0 Then
          .setAdicional("cheque_id", Facturalin.Cheque_Movimiento.cheque_id)
        End If
        .Insert(Me.getConn, Me.gettrn)

        If esPreNC Then
          'no tiene q generar nada mas si es una nota de credito temporal, ya q las actualizaciones de stock se dan en la factura
        Else
          ' Serialized items are checked for stock in the line's deposit. Otherwise the save stops
          ' with an exception.
          If Facturalin.producto_stk_id > 0 Then
            'Debe retirar el producto del DEPOSITO EN CUESTION y colocarlo a DEPOSITO RESERVADOS
            If Facturalin.Producto_stk.isStock(PrefactLinea.Deposito) Then
              Facturalin.Producto_stk.lst_Movimiento = Nothing
              ' The egress is taken from the item's vUltimoDeposito, not from the line's
              ' deposito_id.
              Dim depId As Integer = Facturalin.Producto_stk.vUltimoDeposito.id
              Dim mov As New movimiento
              mov.fechahora = FechaHora
              mov.movimiento_estado_id = movimiento_estado.getIdEstado("PREFACTURA EGRESO", "EGRESO")
              mov.producto_stk_id = Facturalin.producto_stk_id
              mov.deposito_id = depId
              mov.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
              mov.prefactura_id = Me.Prefactura.id
              mov.Insert(Me.getConn, Me.gettrn)

              Dim strdepositoReservados As String = parametro.GetValor("DEPOSITO RESERVADOS", "0", "Identificador del depósito donde se colocan los productos de stock reservados por una prefactura.", ClsVariablesSesion.Instancia.Sucursal.id, , "VENTA")
              If CDbl(strdepositoReservados) = 0 Then
                Throw New Exception("No está configurado el parámetro 'DEPOSITO RESERVADOS' para esta sucursal.")
              End If

              ' The ingress reuses the egress values (time, item, user, prefactura). Only its
              ' state and its deposit, now the reserved deposit, are changed.
              Dim mov_ingreso As movimiento = mov.Clone

              mov_ingreso.movimiento_estado_id = movimiento_estado.getIdEstado("PREFACTURA INGRESO", "INGRESO")
              mov_ingreso.deposito_id = CInt(strdepositoReservados)
              mov_ingreso.Insert(Me.getConn, Me.gettrn)
              mov_ingreso.IncrementarSegundos(Me.getConn, Me.gettrn)
            Else
              Throw New Exception("No se encuentra stock del producto " & Facturalin.Producto_stk.vCodDesc & " ID: " & Facturalin.producto_stk_id & ", es posible tambien que se haya movido del deposito el producto seleccionado.")
            End If
            ' Items collected here are passed together to ActualizarStockSimpleCommerce after all
            ' lines are processed.
            lst_ProductoStk.Add(Facturalin.Producto_stk)
          ElseIf Facturalin.producto_id > 0 AndAlso Not Facturalin.Producto.es_producto_stk AndAlso Facturalin.deposito_id > 0 Then
            'PARAMETRO: Producto_Cantidad
            Dim lstProdIds As New List(Of Integer)
            lstProdIds.Add(Facturalin.producto_id)
            Dim lst_ProdCantidad As List(Of producto_cantidad) = producto_cantidad.FillListByProductoIds(lstProdIds.ToList, Me.getConn, Facturalin.cantidad)
            ' Stock rows are kept when they are in the line's deposit. When the line's deposit is
            ' not pos, every row found is kept.
            lst_ProdCantidad = lst_ProdCantidad.Where(Function(pc As producto_cantidad) pc.deposito_id = Facturalin.deposito_id OrElse Not Facturalin.Deposito.pos).ToList
            ' No matching stock aborts the save unless Param_FACTURAR_CON_STOCK_NEGATIVO allows
            ' selling into negative stock.
            If Not lst_ProdCantidad.Any AndAlso Not cfg_Configuracion.Param_FACTURAR_CON_STOCK_NEGATIVO Then
              Throw New Exception("No se encuentra stock del producto " & Facturalin.Producto.vCodDesc & " ID: " & Facturalin.producto_id & ", es posible que se haya movido del deposito el producto seleccionado.")
            End If
            ' The record to move is built from the line's ProductoCantidad, with the line's
            ' deposit and quantity set on it.
            Dim prodCantidad As producto_cantidad = Facturalin.ProductoCantidad.Clone
            prodCantidad.deposito_id = Facturalin.deposito_id
            prodCantidad.cantidad = Facturalin.cantidad
            If Facturalin.orden_id > 0 Then
              ' An order line matches on the product id or, for serialized items, on
              ' producto_stk_id.
              prodCantidad.v_orden_linea_id = Facturalin.Orden.lst_OrdenProducto_stk.Find(Function(op_stk As orden_producto_stk) Facturalin.producto_id = op_stk.producto.id Or (Facturalin.producto_stk_id > 0 AndAlso Facturalin.producto_stk_id = op_stk.producto_stk_id)).id
              prodCantidad.v_orden_linea_nueva = False
            End If
            'agrego referencia para historico de stock
            prodCantidad.v_prefactura_linea_id = PrefactLinea.id
            ' The new-line flag is set only when the prefactura itself was inserted in this call.
            If Me.Prefactura.EstadoFila = "N" Then
              prodCantidad.v_prefactura_linea_nueva = True
            End If
            lst_ProductosCantidad.Add(prodCantidad)
          End If
        End If
      End With
    Next

    'AGREGADO DE CARACTERISTICAS EN ORDEN DE ENTREGA
    For Each Facturalin As factura_linea In (From fl As factura_linea In Me.Factura.lst_FacturaLinea
                                             Where fl.EstadoFila <> "D" AndAlso fl.orden_id > 0
                                             Group fl By key = fl.orden_id Into GroupMember = Group).
                                             Select(Function(a) a.GroupMember.First).ToList
      ' Lines are grouped by orden_id, so each order's new characteristics are inserted once. For
      ' example, three lines on order 7 give one pass.
      For Each caract In Facturalin.Orden.lst_OrdenCaracteristica.FindAll(Function(x) x.EstadoFila = "N")
        caract.orden_id = Facturalin.orden_id
        caract.Insert(Me.getConn, Me.gettrn)
      Next
    Next

    If lst_ProductosCantidad.Any Then
      ' Quantity stock leaves the sale deposits as an "EGRESO"/"VENTA" first, and the same
      ' quantities then enter the reserved deposit.
      ClsProductoCantidad.ActualizarStock("EGRESO", "VENTA", False, lst_ProductosCantidad, Me.Prefactura, True, 0)

      Dim depositoId = parametro.GetValor("DEPOSITO RESERVADOS", "51", "Identificador del depósito donde se colocan los productos de stock reservados por una orden de entrega", ClsVariablesSesion.Instancia.Sucursal.id)
      ' The reserved deposit must be one of the branch's deposits. That lookup defaults to "51"
      ' here, not to the "0" used above.
      If Not ClsEnumerados.Instancia.lst_DepositoSucursal.Exists(Function(x As modEntities.deposito) x.id = depositoId) Then
        Throw New Exception("No es correcto el parámetro DEPOSITO RESERVADOS de la Sucursal." & vbCrLf &
                            "Debe estar correcto este parámetro para poder hacer las entregas de productos posteriores.")
      End If

      Dim lstCantidadIngresoReserva As New List(Of producto_cantidad)
      For Each cantidad In lst_ProductosCantidad
        ' Each ingress entry copies the product, the quantity and the prefactura and order
        ' references, and only replaces the deposit.
        lstCantidadIngresoReserva.Add(New producto_cantidad() With {.producto_id = cantidad.producto_id, .cantidad = cantidad.cantidad, .deposito_id = CInt(depositoId), .v_prefactura_linea_id = cantidad.v_prefactura_linea_id, .v_prefactura_linea_nueva = cantidad.v_prefactura_linea_nueva,
                                                               .v_orden_linea_id = cantidad.v_orden_linea_id, .v_orden_linea_nueva = cantidad.v_orden_linea_nueva})
      Next

      ClsProductoCantidad.ActualizarStock("INGRESO", "RESERVADO", False, lstCantidadIngresoReserva, Me.Prefactura, True, 0)
    End If

    ' Errors from this call are reported through strErrores and are not thrown.
    If lst_ProductoStk.Any Then
      'Descontamos el stock en aquellos productos que tienen control de stock
      ClsProductoStk.ActualizarStockSimpleCommerce(lst_ProductoStk, strErrores)
    End If

    'Pagos
    For Each pago As pago In Me.Factura.lst_Pago
      ' Every payment is copied, annulled ones included, and the insert produces the id that its
      ' detail rows point to.
      Dim PrefactPago As New prefactura_pago
      With PrefactPago
        .importe = pago.importe
        .anulado = pago.anulado
        .prefactura_id = Me.Prefactura.id
        .forma_pago_id = pago.forma_pago_id
        .recargo = pago.recargo
        .deposito = pago.deposito
        .vuelto = pago.vuelto
        .Insert(Me.getConn, Me.gettrn)
      End With
      ' The first three types are matched by a case-insensitive substring of tipo, in order. The
      ' remaining cases are chosen by which detail has an id above zero. The first match wins, so
      ' each payment gets at most one detail.
      If pago.Forma_pago.tipo.ToLower.Contains("tarjeta") Then
        Dim PrePagoTarj As New prepago_tarjeta
        With PrePagoTarj
          .cupon = pago.PagoTarjeta.cupon
          .lote = pago.PagoTarjeta.lote
          .cuotas = pago.PagoTarjeta.cuotas
          .conciliado = pago.PagoTarjeta.conciliado
          .fecha = pago.PagoTarjeta.fecha
          .vencimiento = pago.PagoTarjeta.vencimiento
          .controlado = pago.PagoTarjeta.controlado
          .porcentaje_comercio = pago.PagoTarjeta.porcentaje_comercio
          .porcentaje_banco = pago.PagoTarjeta.porcentaje_banco
          .porcentaje_tarjeta = pago.PagoTarjeta.porcentaje_tarjeta
          .tope_cliente = pago.PagoTarjeta.tope_cliente
          .adicionales = pago.PagoTarjeta.adicionales

          ' Card, cheque and cta cte details store the prefactura_pago id in pago_id. Account,
          ' retention and vale details use prefactura_pago_id.
          .pago_id = PrefactPago.id
          .lote_id = pago.PagoTarjeta.lote_id
          .tarjeta_cobro_id = pago.PagoTarjeta.tarjeta_cobro_id
          .tarjeta_banco_id = pago.PagoTarjeta.tarjeta_banco_id
          .tarjeta_promocion_id = pago.PagoTarjeta.tarjeta_promocion_id
          .Insert(Me.getConn, Me.gettrn)
        End With
      ElseIf pago.Forma_pago.tipo.ToLower.Contains("cheque") Then
        Dim PreCheq As New precheque
        With PreCheq
          .banco = pago.ChequeMovimiento.Cheque.banco
          .fecha_emision = If(pago.ChequeMovimiento.Cheque.fecha_emision = dbCOLUMNS.getDefaultValue(GetType(Date)), FechaHoy, pago.ChequeMovimiento.Cheque.fecha_emision)
          .importe = pago.ChequeMovimiento.Cheque.importe
          .nro_cheque = pago.ChequeMovimiento.Cheque.nro_cheque
          .pago_prov_id = pago.ChequeMovimiento.pago_prov_id
          .pertenece = pago.ChequeMovimiento.Cheque.pertenece
          .vencimiento = If(pago.ChequeMovimiento.Cheque.vencimiento = dbCOLUMNS.getDefaultValue(GetType(Date)), FechaHoy, pago.ChequeMovimiento.Cheque.vencimiento)
          .pago_id = PrefactPago.id
          .Insert(Me.getConn, Me.gettrn)
        End With
      ElseIf pago.Forma_pago.tipo.ToLower.Contains("cta cte") Then
        Dim prePagoCtaCte As New prepago_ctacte
        With prePagoCtaCte
          .cuotas = pago.PagoCtaCte.cuotas
          .vencimiento = pago.PagoCtaCte.vencimiento
          .pago_id = PrefactPago.id
          .Insert(Me.getConn, Me.gettrn)
        End With
      ElseIf pago.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
        Dim PrePagoCta As New prepago_cuenta
        With PrePagoCta
          .banco_sucursal_cuenta_id = pago.PagoCuenta.banco_sucursal_cuenta_id
          .fechahora = pago.PagoCuenta.fechahora
          .nro_referencia = pago.PagoCuenta.nro_referencia
          .prefactura_pago_id = PrefactPago.id
          .Insert(Me.getConn, Me.gettrn)
        End With
      ElseIf pago.PagoRetencion.retencion_id > 0 Then
        Dim PrePagoRet As New prepago_retencion
        With PrePagoRet
          .fecha = pago.PagoRetencion.fecha
          .importe_neto = pago.PagoRetencion.importe_neto
          .importe_retenido = pago.PagoRetencion.importe_retenido
          .nro_retencion = pago.PagoRetencion.nro_retencion
          .retencion_id = pago.PagoRetencion.retencion_id
          .prefactura_pago_id = PrefactPago.id
          .Insert(Me.getConn, Me.gettrn)
        End With
      ElseIf pago.PagoVale.entidad_id > 0 Then
        Dim prePagoVale As New prepago_vale
        With prePagoVale
          .cuotas = pago.PagoVale.cuotas
          .entidad_id = pago.PagoVale.entidad_id
          .prefactura_pago_id = PrefactPago.id
          .Insert(Me.getConn, Me.gettrn)
        End With
        ' Vale lines are inserted after the vale because each line needs prePagoVale.id.
        For Each pgoVale As pago_vale_linea In pago.PagoVale.lstPagoValeLinea
          Dim prep_ValeLin As New prepago_vale_linea
          With prep_ValeLin
            .cobrado = pgoVale.cobrado
            .cuota = pgoVale.cuota
            .importe = pgoVale.importe
            .nro_comprobante = pgoVale.nro_comprobante
            .vencimiento = pgoVale.vencimiento
            .prepago_vale_id = prePagoVale.id
            .Insert(Me.getConn, Me.gettrn)
          End With
        Next
      End If
    Next
  End Sub

End Class
