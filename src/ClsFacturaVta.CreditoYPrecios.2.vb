' Builds and undoes a collection receipt that moves the unbacked part of a sale invoice's client
' advance payments onto a cash payment, keeps delivery-order quantities in step with invoice line
' quantities, links delivery lines to saved invoice lines, and reprices unsettled invoices before
' saving each one in its own transaction. ReciboPorCreditoFavor and QuitarReciboPorCreditoFavor
' share lstAnticiposCreditoFavor, ReciboCreditoFavor and PagoEfectivoCreditoFavor. The first
' records every amount it takes from an advance line, and the second uses that record to give the
' amounts back. Option Compare Text makes the = tests against words such as "ANTICIPO",
' "PORCENTAJE" or "CTA CTE" case-insensitive, while the Contains tests rely on ToUpper instead.
Option Compare Text

Imports System.Windows.Forms
Imports modFunciones

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

    ''' <summary>
    ''' Each pair holds an advance payment line of Me.Factura.lst_Pago (the same object, since
    ''' FindAll keeps references) and the amount ReciboPorCreditoFavor moved out of it.
    ''' QuitarReciboPorCreditoFavor adds these amounts back.
    ''' </summary>
    Private lstAnticiposCreditoFavor As New List(Of KeyValuePair(Of modEntities.pago, Decimal))

    ''' <summary>
    ''' Works only for a settled sale invoice with client advance payments. For each advance line it
    ''' compares the line with the client's remaining account balance, moves any part the balance
    ''' does not cover onto one combined cash payment on the invoice, and records that part on the
    ''' receipt twice: as an advance line and as a negated cash line.
    ''' </summary>
    Public Sub ReciboPorCreditoFavor(Optional SaldoCreditoTodasLasSucursales As Boolean = False)
        ' A receipt that already holds payments means the transfer was done, so a second call
        ' changes nothing and cannot move the same amounts twice.
        If Me.ReciboCreditoFavor.lst_Pago.Count > 0 Then
            Exit Sub
        End If
        Me.ReciboCreditoFavor = Nothing
        ' Clearing the pairs here means an earlier transfer can no longer be undone by
        ' QuitarReciboPorCreditoFavor once this method has passed the early exit.
        lstAnticiposCreditoFavor.Clear()
        With Me.Factura
            If .conciliado AndAlso .tipo_factura = "VENTA" AndAlso .lst_Pago.Exists(Function(x) x.Forma_pago.tipo = "ANTICIPO" And x.Forma_pago.aplicable.ToUpper.Contains("CLIENTE")) Then
                With Me.ReciboCreditoFavor
                    .fechahora = Me.Factura.fecha
                    .cliente_id = Me.Factura.entidad_id
                    .tipo = "X"
                    .conciliado = False
                    .tipo_recibo = "COBRANZA"
                    .comunicacion_linea_id = Me.Factura.comunicacion_linea_id
                    .sucursal_id = modEntities.ClsVariablesSesion.Instancia.Sucursal.id
                    .usuario_id = DirectCast(modEntities.ClsVariablesSesion.Instancia.Usuario, modEntities.entidad).id
                    ' The receipt uses the first point of sale of the branch that is not marked
                    ' conciliado, and its number is built from that point's nro and ReturnLastNro,
                    ' joined by a dash and passed through CerosAIzq with widths 4 and 8.
                    .PtoVta = modEntities.ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) Not x.conciliado)
                    .pto_vta_id = .PtoVta.id
                    .nro_recibo = modFunciones.FuncUtiles.CerosAIzq(CStr(.PtoVta.nro), 4, "0", True) & "-" & modFunciones.FuncUtiles.CerosAIzq(CStr(.ReturnLastNro), 8, "0", True)
                End With
                Me.PagoEfectivoCreditoFavor = Nothing
                Dim lstPagosRC As List(Of modEntities.pago) = .lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "ANTICIPO" And x.Forma_pago.aplicable.ToUpper.Contains("CLIENTE"))
                Dim totalPago As Decimal = lstPagosRC.Sum(Function(x) x.ImportePesos)
                Dim totalCtaCte As Decimal = totalPago
                ' ii adds up the balance already used by earlier advance lines, so every line sees
                ' only what is left of the same account balance.
                Dim ii As Decimal = 0
                Dim vPago As Int32 = 0
                For Each p As modEntities.pago In lstPagosRC
                    Dim vImporte As Decimal = p.ImportePesos 'PA SOLO INCLUYENDO ESTE PAGO EN EL RECIBO, IMPORTE QUE VOY A PASAR ESTE PAGO A CTA.CTE.
                    ' The account balance is negated so that credit in the client's favour counts
                    ' as positive, and the balance used by earlier lines in this loop is then
                    ' taken off.
                    Dim vSaldo As Decimal = (modEntities.libro_diario.getSaldoAFecha(Me.getConn, p.Forma_pago.cuenta_id, Nothing, SaldoCreditoTodasLasSucursales, .Cliente.entidad_id, True, Nothing, Nothing) * -1) - ii 'PA ALMACENAR EL SALDO DE LA CUENTA DE ANTICIPOS, INCLUYENDO LAS LINEAS DE PAGO TRATADAS. PA TENER CONTROL SOBRE EL SALDO DISPONIBLE DEL CLIENTE EN CADA ITERACION.

                    ' Example: advance lines of 300 and 200 with a balance of 400. The first line
                    ' is covered (vImporte 0, ii 300). The second sees 100, so vImporte is 200 −
                    ' 100 = 100 and ii becomes 400.
                    If vSaldo >= p.ImportePesos Then
                        totalCtaCte -= p.ImportePesos
                        ii += p.ImportePesos
                        vSaldo -= p.ImportePesos
                        vImporte = 0
                    Else
                        vImporte = p.ImportePesos - vSaldo
                        ii += vSaldo
                        vSaldo -= vSaldo
                    End If

                    ' Only a line the balance could not fully cover goes on the receipt. Fully
                    ' covered lines stay on the invoice unchanged.
                    If vSaldo <= 0 And vImporte > 0 Then
                        'VALIDACION: MODIFICO ESTO PQ AL DEVOLVER, SE GENERABA EL RECIBO DE CRED. FAVOR Y 2 VECES LA MISMA LINEA.
                        Dim vSaldo2 As Decimal = (modEntities.libro_diario.getSaldoAFecha(Me.getConn, p.Forma_pago.cuenta_id, Nothing, SaldoCreditoTodasLasSucursales, .Cliente.entidad_id, False, Nothing, Nothing) * -1)
                        If vSaldo2 < vImporte Then
                            Throw New Exception("El cliente no tiene suficiente crédito a favor.")
                        End If

                        ' The clone carries only the uncovered amount and stays on the receipt,
                        ' while p itself remains on the invoice.
                        Dim vPagoAnticipo As modEntities.pago = p.Clone
                        With vPagoAnticipo
                            .importe = vImporte
                            vPago += vImporte
                            Me.ReciboCreditoFavor.lst_Pago.Add(vPagoAnticipo)
                            Dim vPagoEfectivo As modEntities.pago = .Clone
                            With vPagoEfectivo
                                ' The cash form is the first EFECTIVO form for clients with
                                ' moneda_id 1. Find returns Nothing if there is none, and the next
                                ' line would then fail.
                                .Forma_pago = modEntities.ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo.ToUpper = "EFECTIVO" And x.aplicable.ToUpper.Contains("CLIENTE") And x.moneda_id = 1)
                                .forma_pago_id = .Forma_pago.id
                                ' A forma_pago_id of 0 is taken as meaning that no cash line
                                ' exists yet in this run. The first uncovered amount creates the
                                ' invoice's cash line, and later ones only add to it, so the
                                ' invoice gets one combined cash payment.
                                If Me.PagoEfectivoCreditoFavor.forma_pago_id = 0 Then
                                    Me.PagoEfectivoCreditoFavor = .Clone
                                    Me.Factura.lst_Pago.Add(Me.PagoEfectivoCreditoFavor)
                                Else
                                    Me.PagoEfectivoCreditoFavor.importe += .importe
                                End If
                                ' Negating the receipt's cash copy makes each pair on the receipt
                                ' net to zero. For example, +100 as advance and −100 as cash.
                                .importe *= -1
                                Me.ReciboCreditoFavor.lst_Pago.Add(vPagoEfectivo)
                            End With
                            ' The invoice keeps the amounts balanced: what leaves the advance line
                            ' (200 becomes 100 in the example) is what the cash line gained.
                            p.importe -= vImporte
                            lstAnticiposCreditoFavor.Add(New KeyValuePair(Of modEntities.pago, Decimal)(p, vImporte))
                            ' An advance line emptied completely is removed from the invoice. Its
                            ' pair in lstAnticiposCreditoFavor lets QuitarReciboPorCreditoFavor
                            ' put it back.
                            If p.importe = 0 Then
                                Me.Factura.lst_Pago.Remove(p)
                            End If
                        End With
                    End If

                Next
                ' The descriptive line is added whenever the invoice qualified, even when every
                ' advance line was covered and the receipt holds no payments.
                Dim vReciboLinea As New modEntities.recibo_linea
                With vReciboLinea
                    .Recibo = Me.ReciboCreditoFavor
                    .descripcion = "Crédito a Favor " & Me.Factura.v_PrefijoTipoNro
                    .moneda_id = 1
                    Me.ReciboCreditoFavor.lst_ReciboLinea.Add(vReciboLinea)
                End With
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reverses ReciboPorCreditoFavor using the recorded pairs. It must run before
    ''' ReciboPorCreditoFavor is called again, because that call clears the pairs.
    ''' </summary>
    Private Sub QuitarReciboPorCreditoFavor()
        Me.ReciboCreditoFavor = Nothing
        ' This removes the combined cash line and gives the advance lines back the amounts taken
        ' from them.
        Me.Factura.lst_Pago.Remove(Me.PagoEfectivoCreditoFavor)
        ' Example: a 200 line reduced to 100 gets 100 back. A line reduced to 0 was removed and is
        ' added back at the end of the list.
        For Each par In lstAnticiposCreditoFavor
            par.Key.importe += par.Value
            If Not Me.Factura.lst_Pago.Contains(par.Key) Then
                Me.Factura.lst_Pago.Add(par.Key)
            End If
        Next
        lstAnticiposCreditoFavor.Clear()
    End Sub
    ''' <summary>
    ''' Makes the delivery-order lines of each product line add up to the invoice quantity. An
    ''' excess is taken off a line with producto_id 0, or, if there is none, everything is replaced
    ''' by one clone of the first line. A shortfall is added to the first line, or, if there is no
    ''' line, a new line is created for the default depot.
    ''' </summary>
    Public Sub ControlarFacturaLineasParaEntrega()
        Dim lstFactLinea As New List(Of modEntities.factura_linea)
        ' Only product lines are collected; the other invoice lines are kept when the list is
        ' replaced at the end.
        For Each fl As modEntities.factura_linea In Me.Factura.lst_FacturaLinea.FindAll(Function(x) x.producto_id <> 0)
            ' Example: invoice quantity 5 with delivery lines of 4 and 3 gives cantEnOE 7 and dif
            ' 2. A producto_id 0 line of 3 would drop to 1, bringing the total to 5.
            Dim cantEnOE = fl.lst_OrdenEntregaLinea.Sum(Function(x) x.cantidad)
            If fl.cantidad < cantEnOE Then
                Dim dif As Decimal = Math.Abs(fl.cantidad - cantEnOE)
                Dim OEL = New modEntities.orden_entrega_linea
                'VERIFICO SI EN LISTADO ORDEN DE ENTREGA LINEA TIENE ALGUN PRODUCTO = 0.
                If fl.lst_OrdenEntregaLinea.Find(Function(x) x.producto_id = 0) IsNot Nothing Then
                    OEL = fl.lst_OrdenEntregaLinea.Find(Function(x) x.producto_id = 0)
                    OEL.cantidad -= dif
                Else
                    ' Without such a line, the first delivery line is cloned with the full invoice
                    ' quantity and the existing list is dropped before the clone is added, so the
                    ' total equals the invoice quantity.
                    OEL = fl.lst_OrdenEntregaLinea.First.Clone
                    OEL.cantidad = fl.cantidad
                    fl.lst_OrdenEntregaLinea = Nothing
                    fl.lst_OrdenEntregaLinea.Add(OEL)
                End If
            ElseIf fl.cantidad > cantEnOE Then
                'ENTONCES SI HAY MAS CANTIDAD DE LA FACTURA QUE EN ORDENES, QUE LO AGREGUE EN LA PRIMER ORDEN.
                If fl.lst_OrdenEntregaLinea.Count > 0 Then
                    ' Example: invoice quantity 10 against 7 on delivery lines adds 3 to the first
                    ' line, changing that object in place.
                    Dim nuevaOEL As modEntities.orden_entrega_linea = fl.lst_OrdenEntregaLinea.First
                    nuevaOEL.cantidad += (fl.cantidad - cantEnOE)
                Else
                    Dim nuevaOEL As New modEntities.orden_entrega_linea
                    With nuevaOEL
                        .cantidad = fl.cantidad
                        .factura_linea_id = fl.id
                        .Factura_linea = fl
                        .cod_bar = fl.cod_bar
                        ' The depot comes from the "Deposito por Defecto" parameter of the
                        ' session's branch and is converted with CInt.
                        .deposito_id = CInt(modEntities.parametro.GetValor("Deposito por Defecto", modEntities.ClsVariablesSesion.Instancia.Sucursal.id.ToString, "Deposito predeterminado de la sucursal", modEntities.ClsVariablesSesion.Instancia.Sucursal.id))
                        .descripcion = fl.descripcion
                        .producto_id = fl.producto_id
                        .Producto = fl.Producto
                        .tipo_entrega = "RETIRA DE DEPOSITO"
                    End With
                    fl.lst_OrdenEntregaLinea.Add(nuevaOEL)
                End If
            End If
            ' The new object is discarded at once: fl itself is what goes into the list.
            Dim FacLin As New modEntities.factura_linea
            FacLin = fl
            lstFactLinea.Add(FacLin)
        Next
        ' Every product line reaches lstFactLinea, because the loop has no skip, so this keeps all
        ' lines in their original order while assigning a new list object.
        Me.Factura.lst_FacturaLinea = Me.Factura.lst_FacturaLinea.FindAll(Function(x) x.producto_id = 0 OrElse lstFactLinea.Contains(x))
    End Sub

    ''' <summary>
    ''' Writes each invoice line's id onto its delivery-order line, then writes the invoice number
    ''' onto every delivery order involved, once per order. It uses the caller's open transaction
    ''' from gettrn, and fl.id is written as it is, so the invoice lines need their ids first.
    ''' </summary>
    Public Sub ActualizarOrdenEntregaLineas()
        Try
            Dim OEL As modEntities.orden_entrega_linea
            Dim lstOE As New List(Of modEntities.orden_entrega)
            For Each fl As modEntities.factura_linea In Me.Factura.lst_FacturaLinea
                OEL = New modEntities.orden_entrega_linea
                ' Every invoice line is processed, including lines without a product, each through
                ' its v_orden_entrega_linea_id.
                OEL.FillByorden_entrega_linea(fl.v_orden_entrega_linea_id, Me.getConn)
                OEL.factura_linea_id = fl.id
                OEL.Update(Me.getConn, Me.gettrn)
                ' Orders are kept distinct by id, so an order shared by several lines is updated
                ' only once in the second loop.
                If lstOE.Find(Function(x) x.id = OEL.Orden_entrega.id) Is Nothing Then
                    lstOE.Add(OEL.Orden_entrega)
                End If
            Next
            For Each oe In lstOE
                oe.nro_factura = Me.Factura.nro_factura
                oe.Update(Me.getConn, Me.gettrn)
            Next
        Catch ex As Exception
            ' Callers receive a plain Exception carrying only the original message.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reprices every unsettled invoice from current product, work and service prices in a first
    ''' pass in memory, asking the user what to do about zero prices. A second pass then saves each
    ''' repriced invoice separately and collects the ones that failed in lstFactError.
    ''' </summary>
    Public Sub ActualizarPreciosFacturaVta(ByRef lstFacturasVta As List(Of modEntities.factura),
                                           ByRef lstFactError As List(Of modEntities.factura))
        ' ContinuarMensajes and res live across all invoices, so after the user turns prompts off,
        ' the last answer keeps applying to the zero prices that follow.
        Dim ContinuarMensajes As Boolean = True
        Dim res As DialogResult
        Dim ActualizarLista As Boolean
        Dim lstFacturasActualizadas As New List(Of modEntities.factura)
        For Each fac In lstFacturasVta
            ' Settled invoices are skipped and end up in neither the saved list nor lstFactError.
            If fac.conciliado Then
                Continue For
            End If
            ActualizarLista = True
            Dim lstFacturaLineaBorrarYNoAsignarDescuento As New List(Of modEntities.factura_linea)
            Dim bonifiLINEAPORCE As Decimal = Decimal.Zero
            If fac.v_TotalFactura <> 0 Then
                For Each flp In fac.lst_FacturaLinea.FindAll(Function(x) x.vEsLineaPromocion AndAlso x.Promocion_linea.tipo = "PORCENTAJE" AndAlso x.producto_id = 0 AndAlso x.producto_stk_id = 0 AndAlso x.trabajo_precio_id = 0 AndAlso x.servicio_id = 0)
                    ' Percentage promotion lines with no item get their share of the old total.
                    ' Example: a subtotal of −50 on a total of 1000 gives 5.00.
                    bonifiLINEAPORCE = Math.Round(((Math.Abs(flp.v_Subtotal) * 100) / fac.v_TotalFactura), 2)
                    ' The temporary line's precio field holds that percentage, not a price. It is
                    ' applied to the new total once repricing is done.
                    lstFacturaLineaBorrarYNoAsignarDescuento.Add(New modEntities.factura_linea With {
                                                                 .id = flp.id,
                                                                 .precio = bonifiLINEAPORCE
                                                                 })
                Next
            End If
            For Each fd In fac.lst_FacturaLinea.FindAll(Function(x) (x.producto_id <> 0 OrElse x.trabajo_precio_id <> 0) OrElse x.servicio_id <> 0)
                Dim precio As Decimal = Decimal.Zero
                If fd.producto_id <> 0 Then
                    precio = fd.Producto.vPrecioVta
                    ' A zero current price never overwrites the line. Opción 1 (Yes) skips only
                    ' this line, Opción 2 (No) drops the whole invoice from saving, and Cancel
                    ' throws.
                    If precio = 0 Then
                        Dim frmfla As modFunciones.FrmConfirmar
                        If ContinuarMensajes Then
                            frmfla = New modFunciones.FrmConfirmar("Precio Actual Cero", String.Format("El Producto {0} actualmente cuenta con Precio Cero ¿Qué desea hacer?", fd.Producto.vCodDesc) & vbCrLf & "Opción 1: Continuar a la siguiente línea." & vbCrLf & "Opción 2: Continuar a la siguiente Factura." & vbCrLf & "Cancelar: Se cancela la operación.", MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button2, False, True)
                            frmfla.SetTextoBoton1("Opción 1")
                            frmfla.SetTextoBoton2("Opción 2")
                            frmfla.SetTextoBoton3("Cancelar")
                            res = frmfla.ShowDialog()
                            If res = DialogResult.No Then
                                ' frmfla.Tag, negated, decides whether later zero prices ask again
                                ' or reuse this answer.
                                ContinuarMensajes = CBool(Not frmfla.Tag)
                                ActualizarLista = False
                                ' Lines repriced before this point keep their new values in memory
                                ' even though this invoice is not saved.
                                Exit For
                            ElseIf res = DialogResult.Cancel Then
                                ' Cancel throws before the save loop runs, so nothing has been
                                ' written yet.
                                Throw New Exception("Se canceló la operación.")
                            ElseIf res = DialogResult.Yes Then
                                ContinuarMensajes = CBool(Not frmfla.Tag)
                                Continue For
                            End If
                        Else
                            ' Prompts can only have been turned off by a Yes or No answer, so res
                            ' here is always one of those two.
                            If res = DialogResult.Yes Then
                                Continue For
                            Else
                                ActualizarLista = False
                                Exit For
                            End If
                        End If
                    Else
                        'APLICAMOS EL PRECIO AL ITEM: 
                        If fd.bonificacion <> 0 AndAlso fd.promocion_linea_id <> 0 Then
                            Dim porcentaje As Decimal = Decimal.Zero
                            If fd.Promocion_linea.tipo = "PORCENTAJE" Then
                                ' The old discount is turned into a percentage of the old price
                                ' before that price is overwritten. Example: 20 on 200 is 10%,
                                ' which becomes 25 on a new price of 250.
                                porcentaje = Math.Round(((fd.bonificacion * 100) / fd.precio), 2)
                                fd.bonificacion = Math.Round((porcentaje * precio) / 100, 2)
                            End If
                        End If
                        fd.precio = precio
                    End If
                ElseIf fd.trabajo_precio_id <> 0 Then
                    ' Work lines follow the same prompt and discount rules as product lines, using
                    ' TrabajoPrecio.precio.
                    precio = fd.TrabajoPrecio.precio
                    If precio = 0 Then
                        Dim frmfla As modFunciones.FrmConfirmar
                        If ContinuarMensajes Then
                            frmfla = New modFunciones.FrmConfirmar("Precio Actual Cero", String.Format("El Trabajo {0} actualmente cuenta con Precio Cero ¿Qué desea hacer?", fd.TrabajoPrecio.vNroTrabajoObservacion) & vbCrLf & "Opción 1: Continuar a la siguiente línea." & vbCrLf & "Opción 2: Continuar a la siguiente Factura." & vbCrLf & "Cancelar: Se cancela la operación.", MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button2, False, True)
                            frmfla.SetTextoBoton1("Opción 1")
                            frmfla.SetTextoBoton2("Opción 2")
                            frmfla.SetTextoBoton3("Cancelar")
                            res = frmfla.ShowDialog()
                            If res = DialogResult.No Then
                                ContinuarMensajes = CBool(Not frmfla.Tag)
                                ActualizarLista = False
                                Exit For
                            ElseIf res = DialogResult.Cancel Then
                                Throw New Exception("Se canceló la operación.")
                            ElseIf res = DialogResult.Yes Then
                                ContinuarMensajes = CBool(Not frmfla.Tag)
                                Continue For
                            End If
                        Else
                            If res = DialogResult.Yes Then
                                Continue For
                            Else
                                ActualizarLista = False
                                Exit For
                            End If
                        End If
                    Else
                        'APLICAMOS EL PRECIO AL ITEM: 
                        If fd.bonificacion <> 0 AndAlso fd.promocion_linea_id <> 0 Then
                            Dim porcentaje As Decimal = Decimal.Zero
                            If fd.Promocion_linea.tipo = "PORCENTAJE" Then
                                porcentaje = Math.Round(((fd.bonificacion * 100) / fd.precio), 2)
                                fd.bonificacion = Math.Round((porcentaje * precio) / 100, 2)
                            End If
                        End If
                        fd.precio = precio
                    End If
                ElseIf fd.servicio_id <> 0 Then
                    ' Service lines follow the same rules again, using Servicio.importe as the
                    ' current price.
                    precio = fd.Servicio.importe
                    If precio = 0 Then
                        Dim frmfla As modFunciones.FrmConfirmar
                        If ContinuarMensajes Then
                            frmfla = New modFunciones.FrmConfirmar("Precio Actual Cero", String.Format("El Servicio {0} actualmente cuenta con Precio Cero ¿Qué desea hacer?", fd.Servicio.descripcion) & vbCrLf & "Opción 1: Continuar a la siguiente línea." & vbCrLf & "Opción 2: Continuar a la siguiente Factura." & vbCrLf & "Cancelar: Se cancela la operación.", MessageBoxButtons.YesNoCancel, MessageBoxDefaultButton.Button2, False, True)
                            frmfla.SetTextoBoton1("Opción 1")
                            frmfla.SetTextoBoton2("Opción 2")
                            frmfla.SetTextoBoton3("Cancelar")
                            res = frmfla.ShowDialog()
                            If res = DialogResult.No Then
                                ContinuarMensajes = CBool(Not frmfla.Tag)
                                ActualizarLista = False
                                Exit For
                            ElseIf res = DialogResult.Cancel Then
                                Throw New Exception("Se canceló la operación.")
                            ElseIf res = DialogResult.Yes Then
                                ContinuarMensajes = CBool(Not frmfla.Tag)
                                Continue For
                            End If
                        Else
                            If res = DialogResult.Yes Then
                                Continue For
                            Else
                                ActualizarLista = False
                                Exit For
                            End If
                        End If
                    Else
                        'APLICAMOS EL PRECIO AL ITEM: 
                        If fd.bonificacion <> 0 AndAlso fd.promocion_linea_id <> 0 Then
                            Dim porcentaje As Decimal = Decimal.Zero
                            If fd.Promocion_linea.tipo = "PORCENTAJE" Then
                                porcentaje = Math.Round(((fd.bonificacion * 100) / fd.precio), 2)
                                fd.bonificacion = Math.Round((porcentaje * precio) / 100, 2)
                            End If
                        End If
                        fd.precio = precio
                    End If

                End If

                ' Example: quantity 2 at 250 with a discount of 25 stores 450. Lines left by
                ' Continue For keep their previous importe_financiado.
                fd.setAdicional("importe_financiado", fd.cantidad * (fd.precio - fd.bonificacion))
            Next
            If ActualizarLista Then
                If fac.v_TotalFactura <> 0 Then
                    For Each flp In lstFacturaLineaBorrarYNoAsignarDescuento
                        With flp
                            ' The stored percentage is applied to the new total. Example: 5.00 of
                            ' 1200 gives a discount of 60.
                            fac.lst_FacturaLinea.Find(Function(x) x.id = .id).bonificacion = Math.Round(((.precio * fac.v_TotalFactura) / 100), 2)
                        End With
                    Next
                End If
                For Each pp In fac.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")
                    ' Each CTA CTE payment is set to the full new total, not to a share of it.
                    pp.importe = fac.v_TotalFactura
                Next
                lstFacturasActualizadas.Add(fac)
            End If
        Next

        ' Every repriced invoice is saved here, each in its own transaction. A failure rolls
        ' back only that invoice and adds it to lstFactError, and the loop goes on with the next
        ' one.
        For Each fac In lstFacturasActualizadas
            ' The save loop is reached only if no Cancel was pressed, so a cancelled run writes
            ' nothing.
            modEntities.ClsVariablesSesion.Instancia.IniciarTrn()
            Try
                'ACTUALIZO PRECIOS
                For Each dett In fac.lst_FacturaLinea
                    dett.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                Next
                For Each pp In fac.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")
                    pp.InsertUpdate(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                Next
                fac.Update(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)
                ' Me.Factura is set to this invoice before ReAsiento is called. After the loop it
                ' refers to the last invoice that reached this line, even if that invoice was
                ' rolled back.
                Me.Factura = fac
                'GENERO NUEVO ASIENTO
                Me.ReAsiento()

                Dim newLog As New modEntities.log("ACTUALIZACIÓN PRECIOS EN FACTURA", "factura", fac.v_PrefijoTipoNro & ". Se actualizaron los precios de los productos/trabajos/servicios de la factura.")
                newLog.setAdicional("id", CStr(fac.id))
                newLog.Insert(modEntities.ClsVariablesSesion.Instancia.getConn, modEntities.ClsVariablesSesion.Instancia.getTrn)

                ' The lines, payments, invoice, new entry and log commit together, so each invoice
                ' is saved whole or not at all.
                modEntities.ClsVariablesSesion.Instancia.getTrn.Commit()
            Catch ex As Exception
                If modEntities.ClsVariablesSesion.Instancia.getTrn IsNot Nothing Then
                    modEntities.ClsVariablesSesion.Instancia.getTrn.Rollback()
                End If
                ' Rolling back does not undo the in-memory repricing, so invoices in lstFactError
                ' still carry the new prices on their objects.
                lstFactError.Add(fac)
            End Try
        Next
    End Sub

End Class
