' Does the follow-up work of a sales invoice or credit note: it moves a web customer's delicoin
' balance through the api_zalritix service, reactivates products, links an order to a client,
' annuls or splits delivery order lines, and marks quotes, reservations and pre-invoices as
' invoiced. Most methods read the shared Factura, Prefactura, Presupuesto and Reserva objects of
' the class, so the caller must set these first. Every write goes through getConn and gettrn, so
' all of it joins the caller's open transaction. A ranking report loader groups invoices by client
' and seller.
Option Compare Text

Imports modComunicacion.ClsComunicacionNubeEmpresa
Imports modEntities.ClsIValidable
Imports modEntities.ClsEnumerados
Imports modEntities.ClsMain
Imports modEntities.reglaDeNegocio
Imports modEntities.ClsConfiguracion
Imports modEntities.ClsVariablesSesion
Imports MySql.Data.MySqlClient
Imports modFunciones.ClsFacturaExcel
Imports System.Numerics
Imports modStock.ClsProductoFunciones
Imports modFunciones.ClsRemitoPDF
Imports modFunciones.ClsUpdateLst
Imports modFunciones.ClsFuncionesEstaticas
Imports System.Linq
Imports System.Runtime.CompilerServices


Imports modComunicacion.ClsMailSender
Imports modFunciones.ClsFacturaPDF
Imports modFunciones.ClsRecibosPOS
Imports modServicios.ClsFacturaFunc
Imports modStock.ClsMoverStock
Imports modTesoreria.ClsCaja
Imports modTesoreria.ClsCobro
Imports modTesoreria.ClsOperacionSwitch
Imports modComunicacion.ClsMensajeWhatsAppSender
Imports modReportes.InfFacturaVtaReporte
Imports Telerik.Reporting
Imports modProduccion.relProduccion
Imports modStock.ClsMoverStock.npCantidadesStock
Imports modStock.ClsProductoExistencia
Imports modEcom.api_GetnetSisPrest
Imports modEcom.ClsEcomFuncEst
Imports modStock.ClsPedido
Imports modEcom.ClsEcomDireccion


Imports modComunicacion.ClsCorreoAfipSender
Imports modCuentas.ClsPlanDeCuentaVinculador

Imports modFunciones.ClsStringDecimalMethods

Imports modFunciones.ClsClienteNotificar
Imports modComunicacion.ClsComunicacionFuncEst
Imports modComunicacion.ClsECartaSender
Imports modComunicacion.ClsWhatsappSender

Imports modTarjeta.ClsNPTarjeta
Imports modEcom.ClsnpEcomBridge
Imports System.Text.RegularExpressions

Imports modComunicacion.ClsMailQueue
Imports modComunicacion.ClsMailQueueMaker
Imports modWebServices.Ent_PedidosYa
Imports modEcom.ClsEcomFuncWeb
Imports modEcom.ClsEcomBulkStockSend
Imports modEcom.ClsNPUpdateProduct_v1
Imports modEntities
Imports modFunciones.rpt_res_fact_vta
Imports modProduccion
Imports modServicios
Imports modReportes
Imports UC_FechaAmigable
Imports modStock
Imports modVentas.ClsFacturaVta.npCargarDatosResumenFacturas_LinvLinc

Partial Public Class ClsFacturaVta
    Inherits ClsMain


#Region "Delicoins Funcionalidad compartida"

    'Si facturaOriginal es nothing, la creo y se la seteo sacada de facturaNC.lst_FacturaLinea.CredDeb.Factura_linea.Factura
    Public Sub actualizarDelicoinsSimpleCommerce(facturaNC As factura, ByRef strErrores As String,
                                                  Optional facturaOriginal As factura = Nothing, Optional volverAtras As Boolean = False)


        ' The original invoice is taken from the credit link of the first credit note line, so the
        ' credit note must have at least one line; First throws on an empty list.
        If facturaOriginal Is Nothing Then
            facturaOriginal = New factura
            facturaOriginal = facturaNC.lst_FacturaLinea.First.CredDeb.Factura_linea.Factura
        End If

        ' strErrores is passed on ByRef, so the check below sees whatever the inner call left in
        ' it.
        actualizarDelicoinsSimpleCommerce(facturaOriginal, facturaNC, strErrores, volverAtras)

        ' The credit note is flagged only when no error text remains. If the original invoice has
        ' no web id, the inner call sends nothing and leaves strErrores as it was, so an empty
        ' string still gets the flag.
        If String.IsNullOrWhiteSpace(strErrores) Then
            facturaNC.vDelicoinsActualizadosAdic = 1
            facturaNC.Update(getConn, gettrn)
        End If
    End Sub

    ''' <summary>
    ''' Reverses the delicoins of a web order for a credit note. It sends one movement for earned
    ''' delicoins and another for used ones, with volverAtras flipping both signs to undo an earlier
    ''' reversal.
    ''' </summary>
    Public Sub actualizarDelicoinsSimpleCommerce(facturaOriginal As factura, facturaNC As factura, ByRef strErrores As String, Optional volverAtras As Boolean = False)

        ' Only invoices with a web order id are looked up in the remote service; any other invoice
        ' makes no call and reports no error.
        If facturaOriginal.id_web > 0 Then

            Dim delicoinSumados As Decimal? = 0
            Dim delicoinUsados As Decimal? = 0

            ' Earned and used amounts come from the remote order, not from local invoice data.
            Dim d1 = modWebServices.api_zalritix.getDelicoinsOrderId(facturaOriginal.id_web)
            delicoinSumados = d1.delicoinsUser.delicoinSumados
            delicoinUsados = d1.delicoinsUser.delicoinUsados


            'Si la factura no tiene importe en reglaNegocio E-commerce, el valor por unidad de importe es 1 delicoin por cada 1 peso

            Dim totalFacturaOriginal As Decimal = If(facturaOriginal.v_TotalFactura <> 0, facturaOriginal.v_TotalFactura, 1)

            ' A null or zero earned amount sends no movement. The used block below still runs on
            ' its own.
            If delicoinSumados IsNot Nothing AndAlso delicoinSumados <> 0 Then
                'Delicoins reproducidos en la operacion original(valor que se usa para demas calculos)
                Dim delicoinsUxImporteEnFacturaOriginal As Decimal

                ' Dividing by a total of 0 is avoided because such totals were replaced by 1
                ' above. For example, 150 earned on a 3000 total gives 0.05 per unit of amount.
                delicoinsUxImporteEnFacturaOriginal = delicoinSumados / totalFacturaOriginal

                Dim importeDeclicoinsOriginales As Decimal

                importeDeclicoinsOriginales = 0
                ' Both branches compute the same value, ratio times total. The example of 0.05 ×
                ' 3000 returns the 150 earned; only Math.Abs makes it positive.
                If facturaNC IsNot Nothing AndAlso facturaNC.id > 0 Then
                    importeDeclicoinsOriginales = Math.Abs(delicoinsUxImporteEnFacturaOriginal * totalFacturaOriginal)
                Else
                    importeDeclicoinsOriginales = Math.Abs(delicoinsUxImporteEnFacturaOriginal * totalFacturaOriginal)


                End If

                ' Earned delicoins are taken back as a negative movement. With volverAtras they
                ' are given back as a positive one.
                Dim d As New ent_zalritix.delicoins With {.userId = d1.delicoinsUser.userId,
                            .delicoins = If(volverAtras, importeDeclicoinsOriginales, -importeDeclicoinsOriginales)}

                ' The description is "NC Fallida" when undoing a reversal. Otherwise it names the
                ' credit note number when the note is saved (id > 0), and the original invoice
                ' number when it is not.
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

                ' Any error reported by the service lands in strErrores, which the first overload
                ' uses to decide whether to flag the credit note.
                modWebServices.api_zalritix.SendDelicoinUser(d, strErrores)
            End If

            'Ahora si esta usando los delicoins
            If delicoinUsados IsNot Nothing AndAlso delicoinUsados <> 0 Then
                'Delicoins reproducidos en la operacion original(valor que se usa para demas calculos)
                Dim delicoinsUxImporteEnFacturaOriginal As Decimal

                'Aclaracion no confundir con el factor de conversion convertido a pesos 1Delicoin-n$

                delicoinsUxImporteEnFacturaOriginal = delicoinUsados / totalFacturaOriginal

                ' Same derivation as for earned delicoins: used / total × total, made positive.
                Dim importeDeclicoinsOriginales As Decimal

                importeDeclicoinsOriginales = 0
                ' Both branches give the same result, as in the earned block.
                If facturaNC IsNot Nothing AndAlso facturaNC.id > 0 Then
                    importeDeclicoinsOriginales = Math.Abs(delicoinsUxImporteEnFacturaOriginal * totalFacturaOriginal)
                Else
                    importeDeclicoinsOriginales = Math.Abs(delicoinsUxImporteEnFacturaOriginal * totalFacturaOriginal)

                End If

                ' The signs here are the opposite of the earned block. Used delicoins are returned
                ' to the user as a positive movement, and taken again when volverAtras is set.
                Dim d As New ent_zalritix.delicoins With {.userId = d1.delicoinsUser.userId,
                            .delicoins = If(volverAtras, -importeDeclicoinsOriginales, importeDeclicoinsOriginales)}

                ' The description rule is the same as in the earned block.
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


                ' This description goes to the remote service with the movement.
                d.descripcion = mov

                d.habilitado = True

                ' This send runs even if the earned send above put an error in strErrores, because
                ' both use the same ByRef string.
                modWebServices.api_zalritix.SendDelicoinUser(d, strErrores)


            End If

        End If


    End Sub


#End Region

    ''' <summary>
    ''' Reactivates each product in lstProdBajaEnNotaCredito by setting its baja field to the fixed
    ''' value the code uses. Each change leaves a log naming the document that brought the stock
    ''' back.
    ''' </summary>
    Public Sub ReActivarProductosDadosBaja(comprobante As String)
        For Each p In lstProdBajaEnNotaCredito
            p.baja = "1900-01-01 00:00:00"
            ' The log text carries the product barcode and the comprobante passed in, and
            ' producto_id is stored as an extra field.
            Dim l = New log("ACTUALIZACION PRODUCTO", "producto", p.cod_bar & ": " & $"Re-activacion del prod. por reingreso de stock {comprobante}.")
            l.setAdicional("producto_id", CStr(p.id))
            ' The log is inserted before the product update, and both use the same transaction.
            l.Insert(getConn, gettrn)
            p.Update(getConn, gettrn)
        Next
    End Sub

    ''' <summary>
    ''' Assigns a client to a work order that has none. It also links the order's vehicle and the
    ''' order's quotes without an owner to that client.
    ''' </summary>
    Private Sub VincularClienteOT(cli As cliente, o As orden)
        ' An order that already has a client is left untouched, and so are its quotes.
        If o.cliente_id = 0 Then


            o.cliente_id = cli.id
            o.Update(getConn, gettrn)

            ' The vehicle link is created only if this client is not already linked to the
            ' vehicle, which avoids duplicate cliente_vehiculo rows.
            If o.vehiculo_id > 0 And Not o.Vehiculo.lstClienteVehiculo.Exists(Function(x) x.cliente_id = cli.id) Then

                'Creo clientes_Vehiculos
                Dim cv = New cliente_vehiculo
                cv.cliente_id = cli.id
                cv.vehiculo_id = o.vehiculo_id
                cv.Insert(getConn, gettrn)
            End If

            ' Only quotes with no entity get the client; quotes already owned by someone keep
            ' their owner.
            For Each p In o.vLstPresupuestos
                If p.entidad_id = 0 Then
                    p.entidad_id = cli.id
                    p.Update(getConn, gettrn)
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Annuls the delivery order lines behind deleted invoice lines, or behind pre-invoice lines
    ''' that came from an invoice. It then closes or annuls each delivery order it touched.
    ''' </summary>
    Public Sub AnularOrdenesEntregaLineas(Optional anularOE As Boolean = True)
        ' One timestamp is read once and shared, so every line and order annulled in this call
        ' carries the same value.
        Dim f As DateTime = FechaHora

        Dim lstOrdenEnt As New List(Of orden_entrega)

        ' A nonzero id counts as True, so the invoice branch runs when an invoice is loaded; the
        ' pre-invoice branch runs only when it is not.
        If Factura.id Then

            ' Only lines whose stock action, in upper case, is one of the two line-deletion
            ' actions are handled.
            For Each flin In Factura.lst_FacturaLinea.FindAll(Function(x) {TiposABMStk.FacturaEliminarLinea, TiposABMStk.PrefacturaEliminarLinea}.Contains(x.accion_stk.ToUpper))

                ' Already annulled lines, and lines of annulled orders, are skipped. ToList
                ' iterates a copy of the list.
                For Each oel In flin.lst_OrdenEntregaLinea.Where(Function(x) Not x.Orden_entrega.vEstaAnulada AndAlso Not x.vEstaAnulada).ToList
                    ' Partial-quantity cases are non-stock products, work prices with quantity
                    ' above 1, and stock products without a stock id with quantity above 1. Other
                    ' lines are annulled whole, with no split.
                    If (oel.producto_id > 0 AndAlso Not oel.Producto.es_producto_stk) OrElse
                            (oel.trabajo_precio_id > 0 AndAlso oel.cantidad > 1) OrElse (oel.Producto.es_producto_stk AndAlso flin.producto_stk_id = 0 AndAlso oel.cantidad > 1) Then

                        'Hago clone de la Orden Entrega Linea pero con la cantidad restante(descontando el importe facturado)
                        Dim oelNueva As orden_entrega_linea = oel.Clone
                        ' Remaining quantity = delivery quantity − invoiced quantity. For example,
                        ' 5 delivered against 2 invoiced clones a new line of 3.
                        oelNueva.cantidad = oel.cantidad - flin.cantidad

                        ' When the invoice line covers the whole quantity or more, no clone is
                        ' made, and the original still takes the invoice quantity below.
                        If oelNueva.cantidad > 0 Then
                            oelNueva.Insert(getConn, gettrn)

                            'Las clonas de los orden_entrega_retiro_linea, delas lineas con producto son para las entregadas, pero no, tambien deben
                            'ser creadas para las que se van a entregadas y que las Orden_entrega_retiro_linea estan relacionadas a la linea_original 
                            'y deben de pasar a la nueva linea, ya que tiene menos cantidad.
                            Dim lstOERL = modEntities.orden_entrega_retiro_linea.FillListByOrden_entrega_linea(oel.id, getConn)
                            ' Each retiro line is moved by deleting it and inserting a clone that
                            ' points at the new line. The clone must already be inserted so that
                            ' its id exists.
                            For Each oerl In lstOERL 'todavia queda mucha confusion con el nombre Orden_entrega_retiro_linea
                                Dim oerlNueva As orden_entrega_retiro_linea = oerl.Clone 'estas son las que se van a entregadas.
                                oerl.Delete(getConn, gettrn) 'la borro
                                oerlNueva.orden_entrega_linea_id = oelNueva.id 'y traslado estas a la cloen en lugar de la original
                                oerlNueva.Insert(getConn, gettrn)
                            Next
                        End If
                        'Actualizo la orden de entrega linea original
                        oel.cantidad = flin.cantidad
                    End If

                    'anulo ctrl+z
                    oel.anulada = f
                    ' In the example, the original line is saved with quantity 2 and annulled,
                    ' while the clone of 3 stays active.
                    oel.Update(getConn, gettrn)

                    'Registro la OE para verificar si se debe cerrar
                    If Not lstOrdenEnt.Exists(Function(oe) oe.id = oel.Orden_entrega.id) Then lstOrdenEnt.Add(oel.Orden_entrega)

                Next
            Next

        ElseIf Prefactura.id Then
            ' Pre-invoice lines marked "D" are skipped, and so are lines with no source invoice
            ' line, since the delivery lines are reached through that source.
            For Each pfLin In Prefactura.lst_PrefacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.vFacturaLineaOrigen.id <> 0)
                For Each oel In pfLin.vFacturaLineaOrigen.lst_OrdenEntregaLinea.Where(Function(x) Not x.Orden_entrega.vEstaAnulada AndAlso Not x.vEstaAnulada).ToList
                    ' Unlike the invoice branch, a stock product without a stock id is not split
                    ' here; such lines are annulled whole.
                    If (oel.producto_id > 0 AndAlso Not oel.Producto.es_producto_stk) OrElse
                            (oel.trabajo_precio_id > 0 AndAlso oel.cantidad > 1) Then

                        'Hago clone de la Orden Entrega Linea pero con la cantidad restante(descontando el importe facturado)
                        Dim oelNueva As orden_entrega_linea = oel.Clone
                        ' Remaining = delivery quantity − pre-invoice line quantity, with the same
                        ' rule as the invoice branch.
                        oelNueva.cantidad = oel.cantidad - pfLin.cantidad

                        If oelNueva.cantidad > 0 Then
                            oelNueva.Insert(getConn, gettrn)

                            'Las clonas de los orden_entrega_retiro_linea, delas lineas con producto son para las entregadas, pero no, tambien deben
                            'ser creadas para las que se van a entregadas y que las Orden_entrega_retiro_linea estan relacionadas a la linea_original 
                            'y deben de pasar a la nueva linea, ya que tiene menos cantidad.
                            Dim lstOERL = modEntities.orden_entrega_retiro_linea.FillListByOrden_entrega_linea(oel.id, getConn)
                            ' Same transfer of retiro lines to the clone as in the invoice branch.
                            For Each oerl In lstOERL 'todavia queda mucha confusion con el nombre Orden_entrega_retiro_linea
                                Dim oerlNueva As orden_entrega_retiro_linea = oerl.Clone 'estas son las que se van a entregadas.
                                oerl.Delete(getConn, gettrn) 'la borro
                                oerlNueva.orden_entrega_linea_id = oelNueva.id 'y traslado estas a la cloen en lugar de la original
                                oerlNueva.Insert(getConn, gettrn)
                            Next
                        End If
                        'Actualizo la orden de entrega linea original
                        oel.cantidad = pfLin.cantidad
                    End If

                    'anulo ctrl+z
                    oel.anulada = f
                    ' The original line is saved annulled, with the pre-invoice quantity when it
                    ' was split.
                    oel.Update(getConn, gettrn)

                    'Registro la OE para verificar si se debe cerrar
                    If Not lstOrdenEnt.Exists(Function(oe) oe.id = oel.Orden_entrega.id) Then lstOrdenEnt.Add(oel.Orden_entrega)

                Next
            Next

        End If

        'Anulo o cierro las ordenes de entrega
        For Each oe In lstOrdenEnt

            'Paso a nulos los orden_entrega_linea para que cambie en la OE
            oe.lstOrdenEntregaLinea = Nothing

            ' An order with no active line left is annulled and closed. An order whose active
            ' lines have nothing pending is only closed. Any other order stays open.
            If Not oe.lstOrdenEntregaLinea.Exists(Function(x) Not x.vEstaAnulada) Then

                oe.anulada = f
                oe.cerrada = True
                oe.estado = "CERRADA"
                oe.Update(getConn, gettrn)

            ElseIf Not oe.lstOrdenEntregaLinea.Exists(Function(x) x.v_CantidadPendienteEntrega > 0) Then

                oe.cerrada = True
                oe.estado = "CERRADA"
                oe.Update(getConn, gettrn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each quote in lstPresupuesto, records the invoiced characteristic and marks any linked
    ''' procedure as FACTURADO.
    ''' </summary>
    Public Sub UpdateLstPresupuestosFacturados()
        For Each p In lstPresupuesto
            Presupuesto = New presupuesto
            ' UpdatePresupuestoFacturado reads the shared Presupuesto, so it has to be set before
            ' each call.
            Presupuesto = p
            UpdatePresupuestoFacturado()

            ' A quote without a procedure line, or with id 0, only gets the characteristic.
            If p.Tramite_linea IsNot Nothing AndAlso p.Tramite_linea.id <> 0 Then
                ' The procedure is saved only when its state changes, which avoids repeated
                ' updates when several quotes share it.
                If p.Tramite_linea.Tramite.estado <> "FACTURADO" Then
                    p.Tramite_linea.Tramite.estado = "FACTURADO"
                    p.Tramite_linea.Tramite.Update(getConn, gettrn)
                End If
            End If

        Next
    End Sub

    Public Sub UpdatePresupuestoFacturado()
        ' Without a configured caracteristica of type PRESUPUESTO.FACTURADO, nothing is recorded
        ' and no error is raised.
        Dim carac As caracteristica = ClsEnumerados.Instancia.lstCaracteristica.Find(Function(x) x.tipo = "PRESUPUESTO.FACTURADO")
        If carac IsNot Nothing Then
            With New presupuesto_caracteristica
                .presupuesto_id = Presupuesto.id
                ' Start and end share the same invoice text, time and session user, which records
                ' a single instant.
                .observacion_inicio = "Factura Nro.: " & Factura.nro_factura
                .observacion_fin = "Factura Nro.: " & Factura.nro_factura
                .inicio = FechaHora
                .fin = FechaHora
                .caracteristica_id = carac.id
                .usuario_inicio_id = ClsVariablesSesion.Instancia.Usuario.id
                .usuario_fin_id = ClsVariablesSesion.Instancia.Usuario.id
                .Insert(getConn, gettrn)

            End With
        End If
    End Sub

    ''' <summary>
    ''' Links each reservation line to its invoice line, closes the stay if it is still open, and
    ''' sets the room to pending cleaning.
    ''' </summary>
    Public Sub UpdateReservaFacturado()
        Dim flin As factura_linea

        For Each rl In Reserva.lstReservaLinea
            ' Lines are matched by MarkKey first. If that fails, they are matched by invoice id
            ' and product, so with several lines of one product the first match wins.
            flin = Factura.lst_FacturaLinea.Find(Function(x) x.MarkKey = rl.factura_linea_MarkKey)
            If flin Is Nothing Then flin = Factura.lst_FacturaLinea.Find(Function(x) x.factura_id = rl.Factura_linea.factura_id AndAlso x.producto_id = rl.producto_id)
            ' A reservation line with no matching invoice line keeps its previous link.
            If flin IsNot Nothing Then
                rl.factura_linea_id = flin.id
                rl.InsertUpdate(getConn, gettrn)
            End If
        Next


        ' A checkout already recorded is not overwritten.
        If Not Reserva.vHaveCheckOut Then
            Reserva.checkout = ClsVariablesSesion.Instancia.FechaHora
            Reserva.InsertUpdate(getConn, gettrn)
        End If

        ' Reservations without a room add no room state row.
        If Reserva.habitacion_id > 0 Then
            With New habitacion_estado
                .habitacion_id = Reserva.habitacion_id
                .reserva_id = Reserva.id
                .fechahora = ClsVariablesSesion.Instancia.FechaHora
                .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                .estado = "PENDIENTE LIMPIEZA"
                .Insert(getConn, gettrn)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Both the foreign key and the navigation object are set, so the saved row and the object in
    ''' memory agree. The id is copied at this moment, so Factura must already have its id.
    ''' </summary>
    Public Sub UpdatePrefacturaFacturada()
        Prefactura.factura_id = Factura.id
        Prefactura.Factura = Factura
        Prefactura.Update(getConn, gettrn)
    End Sub

    ''' <summary>
    ''' Same pattern for the quote: Prefactura needs its id before this call.
    ''' </summary>
    Public Sub UpdatePresupuestoPrefacturado()
        Presupuesto.prefactura_id = Prefactura.id
        Presupuesto.Prefactura = Prefactura
        Presupuesto.Update(getConn, gettrn)
    End Sub

#Region "Solicitar Cantidades"
    ''' <summary>
    ''' Passes every argument, including the defaults cantMax 0 and an empty Mensaje, to
    ''' ClsProductoExistencia.SolicitarCantidades and returns its result unchanged.
    ''' </summary>
    Public Function SolicitarCantidades(pe As npProductoExistencia, tipoNumero As String, siemprePedirCantidadComun As Boolean, Optional cantMax As Decimal = 0, Optional Mensaje As String = "") As Decimal
        Return ClsProductoExistencia.SolicitarCantidades(pe, tipoNumero, siemprePedirCantidadComun, cantMax, Mensaje)
    End Function

#End Region


    ''' <summary>
    ''' Loads the invoices in the date range for the entities of lstUsuario, then makes one row for
    ''' each client and seller pair.
    ''' </summary>
    Public Function CargarFacturasReporteRanking(Fdesde As Date, Fhasta As Date, importeComparar As Decimal)

        Dim lstFactura As New List(Of factura)
        Dim lstFacturaLinea As New List(Of factura_linea)

        With ClsVariablesSesion.Instancia

            ' The fixed arguments "CLIENTE", "AMBOS", True and False are passed as they stand to
            ' the ranking query.
            lstFactura = factura.FillListByRankingVentas(.getConn, Fdesde, Fhasta, True, "CLIENTE", "AMBOS", False, lstUsuario.Select(Function(u) u.entidad_id).ToList)

            ' Each group has at least one invoice, so FirstOrDefault is never null. Every field
            ' except the two ids comes from that first invoice only, not from the whole group.
            Dim lstDatosResumenFV = (From f In lstFactura
                                     Group By f.entidad_id, f.usuario_id Into g = Group
                                     Select ApeyNomV = g.FirstOrDefault.Usuario.Persona.apynom,
                                            C = g.FirstOrDefault.Cliente.ApeyNom,
                                            NomP = g.FirstOrDefault.getNombreProductoEditado,
                                            Observacion = g.FirstOrDefault.getObservacionPrincipal,
                                            ImporteUnitario = g.FirstOrDefault.getImporteUnitario,
                                            Cant = g.FirstOrDefault.getCantidadProductoPrincipal(0),
                                            IdC = entidad_id,
                                            IdV = usuario_id).OrderBy(Function(a) a.ApeyNomV).ToList

            ' The function declares no return type, so this list of an anonymous type is returned
            ' as Object.
            Return lstDatosResumenFV
        End With

    End Function


End Class
