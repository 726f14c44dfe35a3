' Copies an in-memory Factura (its lines, delivery items, payments and taxes) into Prefactura
' records, or marks the current Prefactura as dropped (baja), with every write sent through
' getConn and gettrn. Both save routines follow one order: retire or insert the Prefactura header,
' then insert child rows that carry its id, then payment rows with one detail record chosen by
' payment name. CargarPrefacturas reloads LstPreFacturas, and EliminarPrefactura drops a
' Prefactura and closes its linked communication. Option Compare Text makes the string = and <>
' tests below case-insensitive, but not Contains.
Option Compare Text
Imports modEntities
Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' With actualizar True only the header's baja flag is set and saved, and nothing from Factura
    ''' is copied; with False a full new Prefactura is written from Factura.
    ''' </summary>
    Public Sub PersistirPrefacturaCantidad(ByVal actualizar As Boolean)
        If actualizar Then
            With Prefactura
                .baja = True
                .Update(getConn, gettrn)
            End With
        Else

            ' And does not short-circuit, so both tests always run; a header with id 0 skips this
            ' update, and one in state "U" (any case) is retired before being inserted again as a
            ' new row.
            If Prefactura.id > 0 And Prefactura.EstadoFila = "U" Then
                Prefactura.baja = True
                Prefactura.Update(getConn, gettrn)
            End If

            Prefactura.baja = False
            Prefactura.Insert(getConn, gettrn)

            For Each facturaLinea As factura_linea In Factura.lst_FacturaLinea
                Dim PrefacturaLinea As New prefactura_linea()
                PrefacturaLinea.cantidad = facturaLinea.cantidad
                PrefacturaLinea.descripcion = facturaLinea.descripcion
                PrefacturaLinea.bonificacion = facturaLinea.bonificacion
                PrefacturaLinea.iva = facturaLinea.iva
                PrefacturaLinea.precio = facturaLinea.precio
                PrefacturaLinea.cod_bar = facturaLinea.cod_bar
                PrefacturaLinea.prefactura_id = Prefactura.id
                PrefacturaLinea.producto_id = facturaLinea.producto_id

                PrefacturaLinea.promocion_linea_id = facturaLinea.promocion_linea_id

                ' Because And evaluates both sides, FacturaPendiente is read even when producto_id
                ' is 0; pendiente is set only when both product ids are above zero and is
                ' otherwise left as the new object holds it.
                If facturaLinea.producto_id > 0 And facturaLinea.FacturaPendiente.producto_id > 0 Then
                    PrefacturaLinea.pendiente = True
                End If

                PrefacturaLinea.orden_entrega_linea_id = facturaLinea.v_orden_entrega_linea_id

                PrefacturaLinea.Insert(getConn, gettrn)

                ' Delivery items take PrefacturaLinea.id, so the line must be inserted first. Each
                ' is inserted and then added to the line's list.
                For Each ordenEntregalinea As orden_entrega_linea In facturaLinea.lst_OrdenEntregaLinea
                    Dim PreOrdenEntrega As New preorden_entrega_linea()
                    PreOrdenEntrega.cantidad = ordenEntregalinea.cantidad
                    PreOrdenEntrega.cod_bar = ordenEntregalinea.cod_bar
                    PreOrdenEntrega.deposito_id = ordenEntregalinea.deposito_id
                    PreOrdenEntrega.descripcion = ordenEntregalinea.descripcion
                    PreOrdenEntrega.prefactura_linea_id = PrefacturaLinea.id
                    PreOrdenEntrega.producto_id = ordenEntregalinea.producto_id
                    PreOrdenEntrega.Producto = ordenEntregalinea.Producto
                    PreOrdenEntrega.tipo_entrega = ordenEntregalinea.tipo_entrega
                    PreOrdenEntrega.Insert(getConn, gettrn)
                    PrefacturaLinea.lst_PreOrdenEntregaLinea.Add(PreOrdenEntrega)
                Next
                ' The new line and its delivery items are also kept on the in-memory Prefactura,
                ' not just written.
                Prefactura.lst_PrefacturaLinea.Add(PrefacturaLinea)
                ' From here on the invoice line's id holds the prefactura line's id, so later code
                ' reading facturaLinea.id sees that value.
                facturaLinea.id = PrefacturaLinea.id
            Next
            For Each pago As pago In Factura.lst_Pago
                Dim prefacturaPago As New prefactura_pago
                prefacturaPago.importe = pago.importe
                prefacturaPago.anulado = pago.anulado
                prefacturaPago.prefactura_id = Prefactura.id
                prefacturaPago.forma_pago_id = pago.forma_pago_id
                prefacturaPago.recargo = pago.recargo
                prefacturaPago.Insert(getConn, gettrn)
                ' The detail record is picked by a substring of the lowercased payment name,
                ' tested in this order: "Tarjeta Visa" becomes "tarjeta visa" and takes the card
                ' branch even if it also contained "cheque"; a name matching none of the three
                ' gets only the prefactura_pago row.
                If pago.NombreFormaPago.ToLower.Contains("tarjeta") Then
                    Dim preTarjeta As New prepago_tarjeta
                    preTarjeta.cuotas = pago.PagoTarjeta.cuotas
                    preTarjeta.cupon = pago.PagoTarjeta.cupon
                    preTarjeta.fecha = pago.PagoTarjeta.fecha
                    preTarjeta.lote = pago.PagoTarjeta.lote
                    preTarjeta.pago_id = prefacturaPago.id
                    preTarjeta.tarjeta_cobro_id = pago.PagoTarjeta.tarjeta_cobro_id
                    preTarjeta.Insert(getConn, gettrn)
                ElseIf pago.NombreFormaPago.ToLower.Contains("cheque") Then

                    Dim preCheque As New precheque
                    preCheque.banco = pago.ChequeMovimiento.Cheque.banco
                    preCheque.fecha_emision = pago.ChequeMovimiento.Cheque.fecha_emision
                    preCheque.importe = pago.ChequeMovimiento.Cheque.importe
                    preCheque.nro_cheque = pago.ChequeMovimiento.Cheque.nro_cheque
                    ' pago_prov_id comes from the cheque movement, while the other cheque fields
                    ' come from its Cheque.
                    preCheque.pago_prov_id = pago.ChequeMovimiento.pago_prov_id
                    preCheque.pertenece = pago.ChequeMovimiento.Cheque.pertenece
                    preCheque.vencimiento = pago.ChequeMovimiento.Cheque.vencimiento
                    preCheque.pago_id = prefacturaPago.id
                    preCheque.Insert(getConn, gettrn)

                ElseIf pago.NombreFormaPago.ToLower.Contains("cta cte") Then
                    Dim preCtaCte As New prepago_ctacte

                    preCtaCte.cuotas = pago.PagoCtaCte.cuotas
                    preCtaCte.vencimiento = pago.PagoCtaCte.vencimiento
                    preCtaCte.pago_id = prefacturaPago.id
                    preCtaCte.Insert(getConn, gettrn)
                End If

            Next

            ' Taxes in row state "D" (any case, under Option Compare Text) are skipped; the tax
            ' row links to the header through its factura_id field.
            For Each facImpuesto As factura_impuesto In Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
                Dim prefacImp As prefactura_impuesto = New prefactura_impuesto()
                prefacImp.importe = facImpuesto.importe
                prefacImp.impuesto_id = facImpuesto.impuesto_id
                prefacImp.factura_id = Prefactura.id
                prefacImp.Insert(getConn, gettrn)
            Next

            ' After saving, Factura takes its entity, branch and user from the Prefactura, so
            ' these values follow the Prefactura, not the invoice.
            With Factura
                .entidad_id = Prefactura.entidad_id
                .Entidad = Prefactura.Entidad
                .sucursal_id = Prefactura.sucursal_id
                .Sucursal = Prefactura.Sucursal
                .Usuario = Prefactura.Usuario
            End With
        End If
    End Sub

    ''' <summary>
    ''' Same header and payment flow as PersistirPrefacturaCantidad, but lines get no
    ''' orden_entrega_linea_id or delivery items, are not added to lst_PrefacturaLinea, leave
    ''' facturaLinea.id unchanged, and no taxes are written or Factura fields copied back.
    ''' </summary>
    Public Sub PersistirPreOrdenEntrega(ByVal actualizar As Boolean)
        If actualizar Then
            With Prefactura
                .baja = True
                .Update(getConn, gettrn)
            End With
        Else

            If Prefactura.id > 0 And Prefactura.EstadoFila = "U" Then
                Prefactura.baja = True
                Prefactura.Update(getConn, gettrn)
            End If

            Prefactura.baja = False
            Prefactura.Insert(getConn, gettrn)

            For Each facturaLinea As factura_linea In Factura.lst_FacturaLinea
                Dim PrefacturaLinea As New prefactura_linea()
                PrefacturaLinea.cantidad = facturaLinea.cantidad
                PrefacturaLinea.descripcion = facturaLinea.descripcion
                PrefacturaLinea.bonificacion = facturaLinea.bonificacion
                PrefacturaLinea.iva = facturaLinea.iva
                PrefacturaLinea.precio = facturaLinea.precio
                PrefacturaLinea.cod_bar = facturaLinea.cod_bar
                PrefacturaLinea.prefactura_id = Prefactura.id
                PrefacturaLinea.producto_id = facturaLinea.producto_id

                PrefacturaLinea.promocion_linea_id = facturaLinea.promocion_linea_id

                If facturaLinea.producto_id > 0 And facturaLinea.FacturaPendiente.producto_id > 0 Then
                    PrefacturaLinea.pendiente = True
                End If

                PrefacturaLinea.Insert(getConn, gettrn)

            Next
            For Each pago As pago In Factura.lst_Pago
                Dim prefacturaPago As New prefactura_pago
                prefacturaPago.importe = pago.importe
                prefacturaPago.anulado = pago.anulado
                prefacturaPago.prefactura_id = Prefactura.id
                prefacturaPago.forma_pago_id = pago.forma_pago_id
                prefacturaPago.recargo = pago.recargo
                prefacturaPago.Insert(getConn, gettrn)
                If pago.NombreFormaPago.ToLower.Contains("tarjeta") Then
                    Dim preTarjeta As New prepago_tarjeta
                    preTarjeta.cuotas = pago.PagoTarjeta.cuotas
                    preTarjeta.cupon = pago.PagoTarjeta.cupon
                    preTarjeta.fecha = pago.PagoTarjeta.fecha
                    preTarjeta.lote = pago.PagoTarjeta.lote
                    preTarjeta.pago_id = prefacturaPago.id
                    preTarjeta.tarjeta_cobro_id = pago.PagoTarjeta.tarjeta_cobro_id
                    preTarjeta.Insert(getConn, gettrn)
                ElseIf pago.NombreFormaPago.ToLower.Contains("cheque") Then

                    Dim preCheque As New precheque
                    preCheque.banco = pago.ChequeMovimiento.Cheque.banco
                    preCheque.fecha_emision = pago.ChequeMovimiento.Cheque.fecha_emision
                    preCheque.importe = pago.ChequeMovimiento.Cheque.importe
                    preCheque.nro_cheque = pago.ChequeMovimiento.Cheque.nro_cheque
                    preCheque.pago_prov_id = pago.ChequeMovimiento.pago_prov_id
                    preCheque.pertenece = pago.ChequeMovimiento.Cheque.pertenece
                    preCheque.vencimiento = pago.ChequeMovimiento.Cheque.vencimiento
                    preCheque.pago_id = prefacturaPago.id
                    preCheque.Insert(getConn, gettrn)

                ElseIf pago.NombreFormaPago.ToLower.Contains("cta cte") Then
                    Dim preCtaCte As New prepago_ctacte

                    preCtaCte.cuotas = pago.PagoCtaCte.cuotas
                    preCtaCte.vencimiento = pago.PagoCtaCte.vencimiento
                    preCtaCte.pago_id = prefacturaPago.id
                    preCtaCte.Insert(getConn, gettrn)
                End If

            Next

        End If
    End Sub
    Public Sub CargarPrefacturas()
        ' Replaces LstPreFacturas with a newly read list; only the connection is passed here, not
        ' gettrn.
        LstPreFacturas = prefactura.FillList(getConn, False, 0, True, 0, 0, False)
    End Sub
    ''' <summary>
    ''' Returns True once both updates succeed; any exception returns False without rethrowing,
    ''' leaving the in-memory flags already set and any update already sent in the transaction for
    ''' the caller to handle.
    ''' </summary>
    Public Function EliminarPrefactura() As Boolean
        Try
            With Prefactura
                .baja = True
                ' The anulada field is stamped with FechaHora at the moment of deletion.
                .anulada = FechaHora
                Dim comunicacion As comunicacion = .Comunicacion_linea.Comunicacion
                ' If no state is named FINALIZADA, Find returns Nothing and reading .id throws, so
                ' the method returns False before either update runs.
                comunicacion.comunicacion_estado_id = modEntities.ClsEnumerados.Instancia.lst_ComunicacionEstado.Find(Function(x) x.nombre.ToUpper = "FINALIZADA").id
                ' The Prefactura is saved before its communication; if the second update fails,
                ' the first has already been sent in gettrn.
                .Update(getConn, gettrn)
                .Comunicacion_linea.Comunicacion.Update(getConn, gettrn)
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
