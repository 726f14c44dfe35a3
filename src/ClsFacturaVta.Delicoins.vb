' Option Compare Text makes every string comparison in this class case-insensitive, including the
' checks against "FACTURADO" and "D". This part of the sales invoice class moves a customer's coin
' balances on the web shop service when a credit note is issued against an invoice linked to a web
' order. It also does follow-up database work after invoicing: reactivating products, linking a
' client to a work order, cancelling delivery order lines, and marking quotes, reservations and
' pre-invoices as invoiced. Each coin routine is a wrapper plus a worker: the wrapper finds the
' original invoice, calls the worker, and marks the credit note as processed. All writes use
' getConn and gettrn, so they run inside the caller's transaction.
Option Compare Text
Imports MySql.Data.MySqlClient
Imports modEntities
Imports modEntities.ClsMain
Imports modEntities.ClsEnumerados
Imports modEntities.ClsVariablesSesion
Imports modWebServices
Imports modComunicacion
Imports modStock
Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Entry point when only the credit note is known. If no original invoice is given, it is taken
    ''' from the invoice line that the credit note's first line points to through CredDeb. After the
    ''' worker runs, the credit note is flagged as having its coins updated.
    ''' </summary>
    Public Sub actualizarElvafenSimpleCommerce(ByVal facturaNC As factura, ByRef strErrores As String, Optional ByVal facturaOriginal As factura = Nothing, Optional ByVal volverAtras As Boolean = False)
        If facturaOriginal Is Nothing Then
            facturaOriginal = New factura
            ' This assumes the credit note has at least one line with its CredDeb chain loaded.
            ' First throws on an empty line list.
            facturaOriginal = facturaNC.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura
        End If

        actualizarElvafenSimpleCommerce(facturaOriginal, facturaNC, strErrores, volverAtras)

        ' The flag is saved only when strErrores is blank after the worker. strErrores is ByRef
        ' and is not cleared here, so error text the caller passed in also stops the flag from
        ' being written.
        If String.IsNullOrWhiteSpace(strErrores) Then
            facturaNC.vElvafenActualizadosAdic = 1
            facturaNC.Update(getConn, gettrn)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless the original invoice has a web order id. It reads the order's issued and
    ''' used coin counts. Each nonzero count becomes one movement sent to the service. Issued and
    ''' used coins get opposite signs, so a credit note takes back what the purchase earned and
    ''' returns what it spent. volverAtras flips both signs to undo an earlier run.
    ''' </summary>
    Public Sub actualizarElvafenSimpleCommerce(ByVal facturaOriginal As factura, ByVal facturaNC As factura, ByRef strErrores As String, Optional ByVal volverAtras As Boolean = False)
        If facturaOriginal.id_web > 0 Then

            Dim elvafenEmitidosOrd As Decimal? = 0
            Dim elvafenUsadosOrd As Decimal? = 0
            ' elvafenUser is read without a null check, so the service must return the order
            ' together with its user data.
            Dim elvafenOrden As ent_zalritix.elvafen = api_zalritix.getElvafenOrderId(facturaOriginal.id_web)
            elvafenEmitidosOrd = elvafenOrden.elvafenUser.elvaFenumados
            elvafenUsadosOrd = elvafenOrden.elvafenUser.delicoinUsados
            ' A zero total becomes 1 to avoid dividing by zero. Without a credit note the amount
            ' sent is percompra * imF, which is the order's coin count again. For example, 50 coins
            ' on a total of 1000 gives 0.05, and 0.05 * 1000 = 50. With a saved credit note,
            ' percompra is multiplied by the credit note total instead.
            Dim imF = If(facturaOriginal.v_TotalFactura <> 0, facturaOriginal.v_TotalFactura, 1)

            ' Both the null case and the zero case skip the issued-coin movement. HasValue is
            ' tested first so the nullable comparison is never made on Nothing.
            If elvafenEmitidosOrd.HasValue AndAlso elvafenEmitidosOrd <> 0 Then
                Dim percompra As Decimal = 0
                percompra = elvafenEmitidosOrd / imF

                Dim delicoinDouble As Decimal = 0
                ' An id above zero means the credit note has been saved. In that case only its
                ' share of the coins is moved; otherwise the whole order amount is moved.
                If facturaNC IsNot Nothing AndAlso facturaNC.id > 0 Then
                    ' Math.Abs drops any sign from the totals, so the direction of the movement
                    ' comes only from volverAtras on the next assignment.
                    delicoinDouble = Math.Abs(percompra * facturaNC.v_TotalFactura)
                Else
                    delicoinDouble = Math.Abs(percompra * imF)
                End If

                'Actualizar Elvafen Usuarios
                Dim delicoinUser As New ent_zalritix.elvafen With {.userId = elvafenOrden.elvafenUser.userId}
                ' Issued coins are removed from the user on a normal credit note and given back
                ' when undoing. For example, 30 coins become -30, or +30 with volverAtras.
                delicoinUser.elvafen = If(volverAtras, delicoinDouble, -delicoinDouble)

                ' The movement text is "NC Fallida" for an undo. Otherwise it names the saved
                ' credit note's number, or the original invoice's number when the credit note has
                ' no id.
                Dim strDescripcion As String = ""
                If volverAtras Then
                    strDescripcion = "NC Fallida"
                Else
                    If facturaNC IsNot Nothing AndAlso facturaNC.id > 0 Then
                        strDescripcion = $"POR NC Nro {facturaNC.nro_factura}"
                    Else
                        strDescripcion = $"POR Nro {facturaOriginal.nro_factura}"
                    End If
                End If
                delicoinUser.descripcion = strDescripcion
                delicoinUser.habilitado = True
                ' Any error text that reaches the wrapper arrives through the ByRef strErrores
                ' passed here.
                modWebServices.api_zalritix.SendDelicoinUser(delicoinUser, strErrores)

            End If

            ' Used coins are handled the same way with their own ratio. For example, 20 used on a
            ' 400 invoice with a 100 credit note gives 0.05 × 100 = 5 coins.
            If elvafenUsadosOrd.HasValue AndAlso elvafenUsadosOrd <> 0 Then
                Dim percompra As Decimal = 0
                percompra = elvafenUsadosOrd / imF
                Dim delicoinDouble As Decimal = 0
                If facturaNC IsNot Nothing AndAlso facturaNC.id > 0 Then
                    delicoinDouble = Math.Abs(percompra * facturaNC.v_TotalFactura)
                Else
                    delicoinDouble = Math.Abs(percompra * imF)
                End If

                Dim delicoinUser As New ent_zalritix.elvafen With {.userId = elvafenOrden.elvafenUser.userId}
                ' The sign is the reverse of the issued block: used coins go back to the user on a
                ' normal credit note and are withdrawn again when undoing.
                delicoinUser.elvafen = If(volverAtras, -delicoinDouble, delicoinDouble)
                Dim strDescripcion As String = ""
                If volverAtras Then
                    strDescripcion = "NC Fallida"
                Else
                    If facturaNC IsNot Nothing AndAlso facturaNC.id > 0 Then
                        strDescripcion = $"POR NC Nro {facturaNC.nro_factura}"
                    Else
                        strDescripcion = $"POR Nro {facturaOriginal.nro_factura}"
                    End If
                End If
                delicoinUser.descripcion = strDescripcion
                delicoinUser.habilitado = True
                ' This send runs even if the issued-coin send above already wrote an error, and
                ' both share the same strErrores.
                modWebServices.api_zalritix.SendDelicoinUser(delicoinUser, strErrores)

            End If
        End If
    End Sub

#Region "Delicoins Funcionalidad compartida"

    'Si facturaOriginal es nothing, la creo y se la seteo sacada de facturaNC.lst_FacturaLinea.CredDeb.Factura_linea.Factura
    Public Sub actualizarDelicoinsSimpleCommerce(facturaNC As factura, ByRef strErrores As String,
                                                  Optional facturaOriginal As factura = Nothing, Optional volverAtras As Boolean = False)


        ' Same wrapper pattern as the elvafen routine, but for delicoins. The original invoice
        ' comes from the first credit note line's CredDeb chain, and an empty line list throws.
        If facturaOriginal Is Nothing Then
            facturaOriginal = New factura
            facturaOriginal = facturaNC.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura
        End If

        ' The worker receives strErrores by reference, so its send errors become visible to the
        ' check below.
        actualizarDelicoinsSimpleCommerce(facturaOriginal, facturaNC, strErrores, volverAtras)

        ' vDelicoinsActualizadosAdic is set and the credit note saved only when no error text is
        ' present.
        If String.IsNullOrWhiteSpace(strErrores) Then
            facturaNC.vDelicoinsActualizadosAdic = 1
            facturaNC.Update(getConn, gettrn)
        End If
    End Sub

    ''' <summary>
    ''' Only for invoices with a web order id. It reads the added and used delicoins of the order
    ''' and sends one movement per nonzero count. Added points are withdrawn and used points
    ''' returned, and volverAtras reverses both. Both sends go through SendDelicoinUser with a
    ''' delicoins entity.
    ''' </summary>
    Public Sub actualizarDelicoinsSimpleCommerce(facturaOriginal As factura, facturaNC As factura, ByRef strErrores As String, Optional volverAtras As Boolean = False)

        If facturaOriginal.id_web > 0 Then

            Dim delicoinSumados As Decimal? = 0
            Dim delicoinUsados As Decimal? = 0

            ' d1.delicoinsUser is dereferenced below without a check, so the lookup must return
            ' user data for the order.
            Dim d1 = modWebServices.api_zalritix.getDelicoinsOrderId(facturaOriginal.id_web)
            delicoinSumados = d1.delicoinsUser.delicoinSumados
            delicoinUsados = d1.delicoinsUser.delicoinUsados


            'Si la factura no tiene importe en reglaNegocio E-commerce, el valor por unidad de importe es 1 delicoin por cada 1 peso

            Dim totalFacturaOriginal As Decimal = If(facturaOriginal.v_TotalFactura <> 0, facturaOriginal.v_TotalFactura, 1)

            ' IsNot Nothing guards the nullable before it is compared with zero. Null and zero
            ' both skip the added-points movement.
            If delicoinSumados IsNot Nothing AndAlso delicoinSumados <> 0 Then
                'Delicoins reproducidos en la operacion original(valor que se usa para demas calculos)
                Dim delicoinsUxImporteEnFacturaOriginal As Decimal

                ' Points per currency unit of the original invoice. For example, 150 points on a
                ' 3000 invoice gives 0.05, and 0.05 × 3000 gives back 150. With a saved credit note
                ' the ratio is applied to the credit note total, so only its share is moved.
                delicoinsUxImporteEnFacturaOriginal = delicoinSumados / totalFacturaOriginal

                ' Trace with a saved credit note of 600 against 150 points on 3000: 0.05 × 600 =
                ' 30 points. Without a saved credit note the full 150 is used.
                Dim importeDeclicoinsOriginales As Decimal

                importeDeclicoinsOriginales = 0
                If facturaNC IsNot Nothing AndAlso facturaNC.id > 0 Then
                    importeDeclicoinsOriginales = Math.Abs(delicoinsUxImporteEnFacturaOriginal * facturaNC.v_TotalFactura)
                Else
                    importeDeclicoinsOriginales = Math.Abs(delicoinsUxImporteEnFacturaOriginal * totalFacturaOriginal)


                End If

                ' Added points are negated on a normal credit note (for example -30) and kept
                ' positive when volverAtras undoes a previous run.
                Dim d As New ent_zalritix.delicoins With {.userId = d1.delicoinsUser.userId,
                            .delicoins = If(volverAtras, importeDeclicoinsOriginales, -importeDeclicoinsOriginales)}

                ' "NC Fallida" marks an undo. Otherwise the text carries the credit note's number
                ' if it has been saved, or else the original invoice's number.
                Dim mov As String = ""
                If volverAtras Then
                    mov = "NC Fallida"
                Else
                    If facturaNC IsNot Nothing AndAlso facturaNC.id > 0 Then
                        mov = String.Format("POR NC Nro {0}", facturaNC.nro_factura)
                    Else
                        mov = String.Format("POR Nro {0}", facturaOriginal.nro_factura)
                    End If
                End If


                d.descripcion = mov

                d.habilitado = True

                ' The used-points block below still runs if this send wrote an error, and both
                ' write into the same strErrores.
                modWebServices.api_zalritix.SendDelicoinUser(d, strErrores)
            End If

            'Ahora si esta usando los delicoins
            If delicoinUsados IsNot Nothing AndAlso delicoinUsados <> 0 Then
                'Delicoins reproducidos en la operacion original(valor que se usa para demas calculos)
                Dim delicoinsUxImporteEnFacturaOriginal As Decimal

                'Aclaracion no confundir con el factor de conversion convertido a pesos 1Delicoin-n$

                delicoinsUxImporteEnFacturaOriginal = delicoinUsados / totalFacturaOriginal

                ' Trace: 40 used on a 2000 invoice with a 500 credit note gives 0.02 × 500 = 10
                ' points returned.
                Dim importeDeclicoinsOriginales As Decimal

                importeDeclicoinsOriginales = 0
                If facturaNC IsNot Nothing AndAlso facturaNC.id > 0 Then
                    importeDeclicoinsOriginales = Math.Abs(delicoinsUxImporteEnFacturaOriginal * facturaNC.v_TotalFactura)
                Else
                    importeDeclicoinsOriginales = Math.Abs(delicoinsUxImporteEnFacturaOriginal * totalFacturaOriginal)

                End If

                ' The opposite sign of the added block: used points are credited back normally and
                ' debited when undoing.
                Dim d As New ent_zalritix.delicoins With {.userId = d1.delicoinsUser.userId,
                            .delicoins = If(volverAtras, -importeDeclicoinsOriginales, importeDeclicoinsOriginales)}

                Dim mov As String = ""
                If volverAtras Then
                    mov = "NC Fallida"
                Else
                    If facturaNC IsNot Nothing AndAlso facturaNC.id > 0 Then
                        mov = String.Format("POR NC Nro {0}", facturaNC.nro_factura)
                    Else
                        mov = String.Format("POR Nro {0}", facturaOriginal.nro_factura)
                    End If
                End If


                d.descripcion = mov

                d.habilitado = True

                ' The last send. Whatever strErrores holds afterwards decides whether the wrapper
                ' flags the credit note.
                modWebServices.api_zalritix.SendDelicoinUser(d, strErrores)


            End If

        End If


    End Sub


#End Region

    ''' <summary>
    ''' Each product in lstProdBajaEnNotaCredito gets its baja reset to the fixed date in the code
    ''' and is saved. A log row records the barcode and the document text passed in as comprobante.
    ''' </summary>
    Public Sub ReActivarProductosDadosBaja(ByVal comprobante As String)
        For Each p As producto In lstProdBajaEnNotaCredito
            p.baja = CDate("1900-01-01 00:00:00")
            Dim lg As New log("ACTUALIZACION PRODUCTO", GetType(producto).Name, p.cod_bar & ": " & $"Re-activacion del prod. por reingreso de stock {comprobante}.")
            ' The product id is stored as extra log data so the entry can be tied to the product
            ' row and not only to its barcode text.
            lg.setAdicional("producto_id", CStr(p.id))
            lg.Insert(getConn, gettrn)
            ' The log insert and the product update share one transaction, so they commit or roll
            ' back together.
            p.Update(getConn, gettrn)
        Next
    End Sub

    ''' <summary>
    ''' Works only on orders that have no client yet. It assigns the client, adds a client-vehicle
    ''' link if the order has a vehicle not yet linked to this client, and gives the client to the
    ''' order's quotes that have no entity. An order that already has a client is left as it is,
    ''' quotes included.
    ''' </summary>
    Private Sub VincularClienteOT(ByVal cli As cliente, ByVal o As orden)
        If o.cliente_id = 0 Then
            o.cliente_id = cli.id
            o.Update(getConn, gettrn)

            If o.vehiculo_id > 0 And Not o.Vehiculo.lstClienteVehiculo.Exists(Function(vc) vc.cliente_id = cli.id) Then
                Dim cv As New cliente_vehiculo
                cv.cliente_id = cli.id
                cv.vehiculo_id = o.vehiculo_id
                cv.Insert(getConn, gettrn)
            End If

            For Each pre As presupuesto In o.vLstPresupuestos
                If pre.entidad_id = 0 Then
                    pre.entidad_id = cli.id
                    pre.Update(getConn, gettrn)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Cancels the delivery order lines tied to the invoice's lines, or to the pre-invoice's source
    ''' invoice lines if there is no invoice. A line whose quantity is only partly covered is split
    ''' first, and its pickup records follow the remainder. Each delivery order that was touched is
    ''' then annulled or closed depending on its remaining lines.
    ''' </summary>
    Public Sub AnularOrdenesEntregaLineas(Optional ByVal anularOE As Boolean = True)
        ' One timestamp is used so that every line and order cancelled in this call gets the same
        ' time.
        Dim fh As Date = FechaHora

        Dim lstOrdenEntrega As New List(Of orden_entrega)

        ' A saved invoice takes priority over the pre-invoice. With both ids at zero nothing is
        ' cancelled and the final loop has no orders.
        If Factura.id <> 0 Then
            For Each fl As factura_linea In Factura.lst_FacturaLinea.FindAll(Function(x) x.lst_OrdenEntregaLinea IsNot Nothing AndAlso x.lst_OrdenEntregaLinea.Count > 0)
                For Each oel As orden_entrega_linea In fl.lst_OrdenEntregaLinea.Where(Function(x) Not x.Orden_entrega.vEstaAnulada AndAlso Not x.vEstaAnulada).ToList
                    ' A split happens for non-stock products, for services with a quantity above
                    ' 1, and for stock products when the invoice line has no stock item and the
                    ' quantity is above 1. Example: delivery qty 5, invoice qty 2, so a clone with
                    ' 3 is inserted and the original is cut to 2 and annulled.
                    If (oel.producto_id > 0 AndAlso Not oel.Producto.es_producto_stk) OrElse (oel.trabajo_precio_id > 0 AndAlso oel.cantidad > 1) OrElse (oel.Producto.es_producto_stk AndAlso fl.producto_stk_id = 0 AndAlso oel.cantidad > 1) Then
                        Dim oelNueva As orden_entrega_linea = oel.Clone
                        oelNueva.cantidad = oel.cantidad - fl.cantidad
                        ' If the invoiced quantity equals or exceeds the delivery quantity, no
                        ' clone is made, but the original line still takes the invoice line's
                        ' quantity below.
                        If oelNueva.cantidad > 0 Then
                            oelNueva.Insert(getConn, gettrn)
                            Dim lstOERL As List(Of orden_entrega_retiro_linea) = orden_entrega_retiro_linea.FillListByOrden_entrega_linea(oel.id, getConn)
                            For Each oerl As orden_entrega_retiro_linea In lstOERL
                                Dim oerlNuevo = oerl.Clone
                                ' Each pickup record is moved to the remaining-quantity line by
                                ' deleting it and inserting its clone under the new line's id.
                                oerl.Delete(getConn, gettrn)
                                oerlNuevo.orden_entrega_linea_id = oelNueva.id
                                oerlNuevo.Insert(getConn, gettrn)
                            Next
                        End If
                        oel.cantidad = fl.cantidad
                    End If
                    oel.anulada = fh
                    oel.Update(getConn, gettrn)

                    ' Orders are collected once by id so each one is checked once at the end, even
                    ' if several of its lines were cancelled.
                    If Not lstOrdenEntrega.Exists(Function(ordEnt) ordEnt.id = oel.Orden_entrega_id) Then
                        lstOrdenEntrega.Add(oel.Orden_entrega)
                    End If
                Next
            Next
        ElseIf Prefactura.id <> 0 Then
            ' Rows marked "D" and rows without a source invoice line are skipped. The split rule
            ' here has no stock-product case like the invoice branch has.
            For Each fl As prefactura_linea In Prefactura.lst_PrefacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id <> 0)
                For Each oel As orden_entrega_linea In fl.vFacturaLineaOrigen.lst_OrdenEntregaLinea.Where(Function(x) Not x.Orden_entrega.vEstaAnulada AndAlso Not x.vEstaAnulada).ToList
                    If (oel.producto_id > 0 AndAlso Not oel.Producto.es_producto_stk) OrElse (oel.trabajo_precio_id > 0 AndAlso oel.cantidad > 1) Then
                        Dim oelNueva As orden_entrega_linea = oel.Clone
                        oelNueva.cantidad = oel.cantidad - fl.cantidad
                        If oelNueva.cantidad > 0 Then
                            oelNueva.Insert(getConn, gettrn)
                            Dim lstOERL As List(Of orden_entrega_retiro_linea) = orden_entrega_retiro_linea.FillListByOrden_entrega_linea(oel.id, getConn)
                            For Each oerl As orden_entrega_retiro_linea In lstOERL
                                Dim oerlNuevo = oerl.Clone
                                oerl.Delete(getConn, gettrn)
                                oerlNuevo.orden_entrega_linea_id = oelNueva.id
                                oerlNuevo.Insert(getConn, gettrn)
                            Next
                        End If
                        oel.cantidad = fl.cantidad
                    End If
                    oel.anulada = fh
                    oel.Update(getConn, gettrn)

                    If Not lstOrdenEntrega.Exists(Function(ordEnt) ordEnt.id = oel.Orden_entrega_id) Then
                        lstOrdenEntrega.Add(oel.Orden_entrega)
                    End If
                Next
            Next
        End If

        For Each oen As orden_entrega In lstOrdenEntrega
            ' The list is cleared and then read on the next line, so the checks below see the
            ' lines after the updates above.
            oen.lstOrdenEntregaLinea = Nothing
            ' If every line is annulled, the order is annulled and closed. If some lines are
            ' active but none has a pending quantity, it is only closed. Otherwise it is left
            ' open.
            If Not oen.lstOrdenEntregaLinea.Exists(Function(x) Not x.vEstaAnulada) Then
                oen.anulada = fh
                oen.cerrada = True
                oen.estado = "CERRADA"
                oen.Update(getConn, gettrn)
            ElseIf Not oen.lstOrdenEntregaLinea.Exists(Function(x) x.v_CantidadPendienteEntrega > 0) Then
                oen.cerrada = True
                oen.estado = "CERRADA"
                oen.Update(getConn, gettrn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each quote is placed in Me.Presupuesto before UpdatePresupuestoFacturado runs, because that
    ''' method reads the property. Afterwards the property holds the last quote in the list.
    ''' </summary>
    Public Sub UpdateLstPresupuestosFacturados()
        For Each pre As presupuesto In lstPresupuesto
            Me.Presupuesto = New presupuesto
            Me.Presupuesto = pre
            UpdatePresupuestoFacturado()

            ' The case-insensitive comparison avoids rewriting a procedure that is already
            ' invoiced. A quote without a linked procedure line is skipped.
            If pre.Tramite_linea IsNot Nothing AndAlso pre.Tramite_linea.id <> 0 AndAlso pre.Tramite_linea.Tramite.estado <> "FACTURADO" Then
                pre.Tramite_linea.Tramite.estado = "FACTURADO"
                pre.Tramite_linea.Tramite.Update(getConn, gettrn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds an "invoiced" characteristic to the current quote only when that characteristic type
    ''' exists in the enumerations. Start and end both get the invoice number, the current time and
    ''' the session user. Presupuesto and Factura must already be set.
    ''' </summary>
    Public Sub UpdatePresupuestoFacturado()
        If ClsEnumerados.Instancia.lstCaracteristica.Find(Function(x) x.tipo = "PRESUPUESTO.FACTURADO") IsNot Nothing Then
            Dim presupuestoCaracteristica As New presupuesto_caracteristica
            presupuestoCaracteristica.presupuesto_id = Presupuesto.id
            presupuestoCaracteristica.observacion_inicio = "Factura Nro.: " + Factura.nro_factura
            presupuestoCaracteristica.observacion_fin = "Factura Nro.: " + Factura.nro_factura
            presupuestoCaracteristica.inicio = FechaHora
            presupuestoCaracteristica.fin = FechaHora
            presupuestoCaracteristica.caracteristica_id = ClsEnumerados.Instancia.lstCaracteristica.Find(Function(x) x.tipo = "PRESUPUESTO.FACTURADO").id
            presupuestoCaracteristica.usuario_inicio_id = ClsVariablesSesion.Instancia.Usuario.id
            presupuestoCaracteristica.usuario_fin_id = ClsVariablesSesion.Instancia.Usuario.id
            presupuestoCaracteristica.Insert(getConn, gettrn)
        End If
    End Sub

    ''' <summary>
    ''' Links each reservation line to an invoice line with the same product. A line already tied to
    ''' this exact reservation line object is preferred; otherwise the first line with the same
    ''' product and no reservation line is used. Reservation lines with no match keep their link
    ''' unchanged.
    ''' </summary>
    Public Sub UpdateReservaFacturado()
        For Each rsl As reserva_linea In Reserva.lstReservaLinea
            Dim fl As factura_linea = Factura.lst_FacturaLinea.Find(Function(f) f.producto_id = rsl.producto_id AndAlso f.ReservaLinea Is rsl)
            If fl Is Nothing Then
                ' Because ReservaLinea is not set on the matched invoice line, two reservation
                ' lines for the same product can both receive that line's id.
                fl = Factura.lst_FacturaLinea.Find(Function(f) f.producto_id = rsl.producto_id AndAlso f.ReservaLinea Is Nothing)
            End If
            If fl IsNot Nothing Then
                rsl.factura_linea_id = fl.id
                rsl.InsertUpdate(getConn, gettrn)
            End If
        Next
        ' Checkout is written only if the reservation has none, so an existing checkout time is
        ' kept.
        If Not Reserva.vHaveCheckOut Then
            Reserva.checkout = ClsVariablesSesion.Instancia.FechaHora
            Reserva.InsertUpdate(getConn, gettrn)
        End If

        ' A room state row marked pending cleaning is added only when a room is assigned to the
        ' reservation.
        If Reserva.habitacion_id > 0 Then
            Dim he As New habitacion_estado
            he.habitacion_id = Reserva.habitacion_id
            he.reserva_id = Reserva.id
            he.fechahora = ClsVariablesSesion.Instancia.FechaHora
            he.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
            he.estado = "PENDIENTE LIMPIEZA"
            he.Insert(getConn, gettrn)
        End If
    End Sub

    ''' <summary>
    ''' The invoice must be saved first so that its id is valid when copied into the pre-invoice.
    ''' </summary>
    Public Sub UpdatePrefacturaFacturada()
        Prefactura.factura_id = Factura.id
        Prefactura.Factura = Factura
        Prefactura.Update(getConn, gettrn)
    End Sub

    ''' <summary>
    ''' The pre-invoice must already have its id, because that id is copied into the quote before
    ''' saving.
    ''' </summary>
    Public Sub UpdatePresupuestoPrefacturado()
        Presupuesto.prefactura_id = Prefactura.id
        Presupuesto.Prefactura = Prefactura
        Presupuesto.Update(getConn, gettrn)
    End Sub

    ''' <summary>
    ''' Passes straight through to ClsProductoExistencia with the same arguments and defaults.
    ''' </summary>
    Public Function SolicitarCantidades(ByVal pe As npProductoExistencia, ByVal tipoNumero As String, ByVal siemprePedirCantidadComun As Boolean, Optional cantMax As Decimal = 0, Optional Mensaje As String = "") As Decimal
        Return ClsProductoExistencia.SolicitarCantidades(pe, tipoNumero, siemprePedirCantidadComun, cantMax, Mensaje)
    End Function

#Region " Reportes "

    ''' <summary>
    ''' Loads the invoices in the date range for the entity ids of lstUsuario and groups them by
    ''' client entity and user. Each group gives the seller's details from its first invoice, the
    ''' total, the count, and the client name and zone, with null-safe access. It also counts
    ''' invoices above and below importeComparar; invoices equal to that amount fall in neither
    ''' count. The result is a list of anonymous objects sorted by seller name, returned as Object.
    ''' </summary>
    Public Function CargarFacturasReporteRanking(ByVal Fdesde As Date, ByVal Fhasta As Date, ByVal importeComparar As Decimal) As Object
        Dim lstFacs As New List(Of factura)
        Dim lstFacLin As New List(Of factura_linea)

        lstFacs = factura.FillListByRankingVentas(ClsVariablesSesion.Instancia.getConn, Fdesde, Fhasta, True, "CLIENTE", "AMBOS", False, lstUsuario.Select(Function(u) u.entidad_id).ToList)

        ' Key fields make the anonymous group key compare by value, so invoices with the same
        ' entity and user pair land in one group.
        Return lstFacs.GroupBy(Function(f) New With {Key f.entidad_id, Key f.usuario_id}, Function(a, [Group]) New With {a.entidad_id, a.usuario_id, [Group]}) _
                      .Select(Function(a) New With {a.Group(0).ApeyNomV, a.Group(0).CUITV, a.Group(0).DireccionV, a.Group(0).TelefonoV, .Total = a.Group.Sum(Function(f) f.v_TotalFactura), .CantFacturas = a.Group.Count, a.entidad_id, a.usuario_id,
                                                       .ApeyNomC = a.Group(0).Cliente?.ApeyNom, .vCodZona = a.Group(0).ClienteSucursal?.Zona?.codigo,
                                                       .vCantMasDe = a.Group.Count(Function(f) f.v_TotalFactura > importeComparar),
                                                       .vCantMenosDe = a.Group.Count(Function(f) f.v_TotalFactura < importeComparar)}) _
                      .OrderBy(Function(a) a.ApeyNomV).ToList()
    End Function

#End Region

End Class
