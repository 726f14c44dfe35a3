' Computes and writes back sale-invoice figures on the shared Factura: card-surcharge interest
' lines, the financed share of each tax under a single current-account payment, and the due date
' picker. AplicarInteresesTarjeta rebuilds interest lines from active card payments and then
' absorbs any leftover rounding gap, while AplicarInteresesCtaCteImpuesto sets per-tax financed
' amounts from the current-account share of the total. Withholdings are loaded into
' lstPagoRetencion and marked from grid selections, and invoiced lines are reconciled against
' stock units. These database writes all go through getConn/gettrn, so the caller's transaction
' covers them. Option Compare Text makes the plain = string comparisons case-insensitive.
Option Compare Text

Imports modEntities
Imports modVentas.FrmFactura
Imports MySql.Data.MySqlClient
Imports modFiscal
Imports modTesoreria
Imports modStock
Imports modLogistica
Imports modFunciones
Imports modCuentas
Imports Newtonsoft.Json
Imports modComunicacion
Imports modEcom
Imports modEstilos


Partial Public Class ClsFacturaVta
    Inherits ClsMain

    Public Sub AplicarInteresesTarjeta()
        ' Unsaved interest lines can simply be dropped, but persisted ones are only flagged "D" in
        ' the next loop so that their deletion reaches the database.
        Factura.lst_FacturaLinea.RemoveAll(Function(l) l.id = 0 AndAlso l.Servicio.tipo.ToUpper.Contains("INTERES TARJETA"))
        For Each lineaExistente As factura_linea In (From l In Factura.lst_FacturaLinea Where l.EstadoFila <> "D" AndAlso l.Servicio.tipo.ToUpper.Contains("INTERES TARJETA")).ToList
            lineaExistente.EstadoFila = "D"
        Next


        ' The overall proration base covers every active line, including interest lines, less
        ' their vInteresPeso.
        Dim vCantBaseCalculo As Decimal = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D").Sum(Function(x) x.v_Subtotal - x.vInteresPeso)
        ' Lines are grouped by VAT rate so that each rate gets its own share of the surcharge; on
        ' a pre-invoice every line falls into a single group with rate 0.
        Dim lstGrupoIva = (From l In Factura.lst_FacturaLinea
                           Where l.EstadoFila <> "D" AndAlso Not l.Servicio.tipo.ToUpper.Contains("INTERES TARJETA")
                           Group l By Iva = If(Factura.v_isPreFactura = True, 0, l.iva) Into a = Group).
                           Select(Function(s) New With {.lst = s.a.ToList, .Iva = s.Iva}).ToList

        Dim num As Integer
        For Each gp In lstGrupoIva
            For Each pg In (From p In Factura.lst_Pago Where p.EstadoFila <> "D" AndAlso p.Forma_pago.tipo.Trim.ToUpper = "TARJETA" AndAlso p.recargo <> 0).ToList
                Dim lineaInteres As factura_linea = Factura.lst_FacturaLinea.Find(Function(x) x.id = 0 AndAlso x.servicio_id = pg.PagoTarjeta.Tarjeta_Cobro.servicio_id AndAlso x.getAdicional(factura_linea.vNombreAdicionalNumOrden) = pg.PagoTarjeta.id)
                If lineaInteres Is Nothing Then
                    lineaInteres = New factura_linea
                    lineaInteres.EstadoFila = "N"
                    lineaInteres.cantidad = 1
                    lineaInteres.servicio_id = pg.PagoTarjeta.Tarjeta_Cobro.servicio_id
                    lineaInteres.descripcion = pg.PagoTarjeta.Tarjeta_Cobro.Servicio.descripcion
                    ' The interest line takes the group's rate, so the surcharge is taxed like the
                    ' lines it finances.
                    lineaInteres.iva = gp.iva
                    lineaInteres.moneda_id = 1

                    ' nro_orden continues after the highest existing vOrdenAdic, or starts at 0
                    ' when the list is empty.
                    If Factura.lst_FacturaLinea.Any Then
                        num = Factura.lst_FacturaLinea.Max(Function(x) x.vOrdenAdic) + 1
                    Else
                        num = 0
                    End If
                    lineaInteres.setAdicional("nro_orden", num)
                    Factura.lst_FacturaLinea.Add(lineaInteres)
                End If
                ' Example: a payment of 1000 with recargo 10 gives 100; a group base of 600 over
                ' an overall base of 1000 gives computabilidad 0.6, so 60 is added. An overall
                ' base of zero throws DivideByZeroException on the Decimal division.
                Dim recargo As Decimal = (pg.importe * pg.recargo) / 100
                Dim TotalBaseCalcRecargo As Decimal = gp.lst.Sum(Function(x) x.v_Subtotal - x.interes)
                Dim computabilidad As Decimal = TotalBaseCalcRecargo / vCantBaseCalculo
                Dim vInteresIVA As Decimal = recargo * computabilidad
                ' This accumulates with += because a line that is found again on a later group or
                ' payment receives the sum of the shares.
                lineaInteres.interes += vInteresIVA
            Next
        Next

        ' If the totals rounded to 2 decimals differ by no more than the configured tolerance, the
        ' gap is subtracted from the first active card-interest line. Example: 1100.01 against
        ' 1100.00 lowers its interest by 0.01.
        Dim vTolerancia As Decimal = cfg_Configuracion.Param_TOLERANCIA_AJUSTE_CONTABLE
        Dim vDiferencia As Decimal = Math.Round(Factura.v_TotalFactura, 2, MidpointRounding.AwayFromZero) - Math.Round(Factura.vTotalPagos, 2, MidpointRounding.AwayFromZero)
        If Math.Abs(vDiferencia) <= vTolerancia Then
            Dim l = Factura.lst_FacturaLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.Servicio.tipo.ToUpper.Contains("INTERES TARJETA"))
            If Not l Is Nothing Then
                l.interes -= vDiferencia
            End If
        End If
    End Sub
    ''' <summary>
    ''' First clears the financed data on every active tax row. Only when exactly one active CTA CTE
    ''' payment exists is each tax given that payment's surcharge percentage and its financed
    ''' amount; with none or several, the zeros remain.
    ''' </summary>
    Public Sub AplicarInteresesCtaCteImpuesto()

        For Each l In Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
            l.setAdicional(factura_linea.vNombreAdicPorcInteres, 0)
            l.setAdicional(factura_linea.vNombreAdicImporteFinanciado, 0)
        Next

        Dim lstPagos = Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper = "CTA CTE")
        Dim pagoCtaCte As New pago
        If lstPagos.Count = 1 Then
            pagoCtaCte = lstPagos.First
            Dim vImporteCtaCte As Decimal = pagoCtaCte.ImportePesos ' La suma de cada CtaCte creada Vto.Interes + vto.Impositivo
            Dim vTotalFactura As Decimal = Factura.v_TotalFactura
            Dim vPorcentajeCtaCte As Decimal = 0
            If vTotalFactura <> 0 Then
                ' Example: a current account of 500 on a total of 1000 gives 50.
                vPorcentajeCtaCte = (vImporteCtaCte / vTotalFactura) * 100
            End If
            Dim vRecargoCtaCte As Decimal = pagoCtaCte.PagoCtaCte.vInteresPeso
            Dim vFactor As Decimal = -1
            ' vFactor flips the sign of the summed promotion and used-advance subtotals. vTotalC,
            ' the total plus that value, is the base that each tax's excluded portion is prorated
            ' against.
            Dim TotalBaseExenta As Decimal = vFactor * Factura.lst_FacturaLinea.FindAll(Function(x) x.vEsLineaPromocion OrElse x.vEsAnticipoUtilizado).Sum(Function(x) x.v_Subtotal)
            Dim vTotalC As Decimal = vTotalFactura + TotalBaseExenta
            Dim num As Integer = 0
            For Each imp In (From l In Factura.lst_FacturaImpuesto Where l.EstadoFila <> "D").ToList
                num = num + 1
                Dim vImporte As Decimal = imp.importe
                ' Example: a tax of 210, TotalBaseExenta 100 and vTotalC 1100 give 210 - 19.0909 =
                ' 190.9091, and at 50% the financed amount is 95.4545. A vTotalC of zero throws
                ' DivideByZeroException.
                Dim vImporteSinPorcentajeCtaCte As Decimal = vImporte - (TotalBaseExenta * (vImporte / vTotalC))
                Dim vImporteFinanciado As Decimal = vPorcentajeCtaCte * vImporteSinPorcentajeCtaCte / 100
                imp.setAdicional(factura_impuesto.vNombreAdicPorcInteres, Math.Round(pagoCtaCte.recargo, 4, MidpointRounding.AwayFromZero))
                imp.setAdicional(factura_impuesto.vNombreAdicImporteFinanciado, Math.Round(vImporteFinanciado, 4, MidpointRounding.AwayFromZero))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Relations are loaded before filtering because the filter reads pr.Retencion.sucursal_id. A
    ''' branch id of 0 or less keeps all branches.
    ''' </summary>
    Friend Sub CargarRetenciones(desde As Date, hasta As Date, Sucursal As sucursal)

        lstPagoRetencion = pago_retencion.FillListByParameters(desde, hasta, True, Nothing)
        If Sucursal.id > 0 Then
            pago_retencion.CargarRelacion(lstPagoRetencion)
            lstPagoRetencion = lstPagoRetencion.Select(Function(pr) pr).Where(Function(pr) pr.Retencion.sucursal_id = Sucursal.id).ToList()
        End If

    End Sub

    ''' <summary>
    ''' Toggles the mark: an empty value is replaced by the user name and timestamp, and any other
    ''' value is cleared. Each row is saved immediately within the shared transaction.
    ''' </summary>
    Public Sub MarcarRetenciones(filasSeleccionadas As DataGridViewSelectedRowCollection)
        For Each pr In PagoRetencionesSeleccionadas(filasSeleccionadas)
            With pr
                If .getAdicional("marcado") = "" Then

                    .setAdicional("marcado", ClsVariablesSesion.Instancia.Usuario.nombre & " (" & ClsMain.FechaHora & ")")

                Else
                    .setAdicional("marcado", "")
                End If

                .Update(getConn, gettrn)

            End With
        Next
    End Sub
    ''' <summary>
    ''' Every selected row must be bound to a pago_retencion, otherwise CType throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function PagoRetencionesSeleccionadas(filasSeleccionadas As DataGridViewSelectedRowCollection) As List(Of pago_retencion)
        Dim lst As New List(Of pago_retencion)
        For Each o As DataGridViewRow In filasSeleccionadas

            lst.Add(CType(o.DataBoundItem, pago_retencion))

        Next
        Return lst
    End Function
    ''' <summary>
    ''' The lstProductoAsignadoEnLote list is passed to the search so that two lines in one call
    ''' cannot claim the same stock unit. A missing unit throws and stops the remaining lines,
    ''' leaving the writes already made to the caller's transaction.
    ''' </summary>
    Public Sub ConciliarFacturadoSinStock(depositoId As Integer, lstFL As List(Of factura_linea))
        'que no cuelgue el movimiento/stock de la factura y las líneas
        'evitar la devolución de mercaderia que no se recibió 
        Dim lstProductoAsignadoEnLote As New List(Of Integer)
        For Each fl As factura_linea In lstFL
            Dim vPTD As New producto_stk
            vPTD = producto_stk.BuscarProductoEnStockDeposito(fl.producto_id, depositoId, lstProductoAsignadoEnLote)
            If vPTD IsNot Nothing AndAlso vPTD.id > 0 Then
                vPTD.vendido = True
                vPTD.Update(getConn, gettrn)
                Dim vMov = New movimiento
                'movimiento de stock para que quede registro (no tiene efecto por la venta en conciliacion)
                vMov.fechahora = ClsMain.FechaHora
                vMov.movimiento_estado_id = movimiento_estado.getIdEstado("CONCILIADO", "NEUTRO")
                vMov.producto_stk_id = vPTD.id
                vMov.deposito_id = depositoId
                vMov.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                vMov.factura_id = fl.factura_id
                vMov.Insert(getConn, gettrn)
                'movimiento de stock para que quede registro de la venta
                vMov = New movimiento
                vMov.fechahora = ClsMain.FechaHora
                vMov.movimiento_estado_id = movimiento_estado.getIdEstado("VENTA", "EGRESO")
                vMov.producto_stk_id = vPTD.id
                vMov.deposito_id = depositoId
                vMov.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                vMov.factura_id = fl.factura_id
                vMov.Insert(getConn, gettrn)
                vMov.IncrementarSegundos(getConn, gettrn)

                fl.producto_stk_id = vPTD.id
                fl.Update(getConn, gettrn)
                lstProductoAsignadoEnLote.Add(vPTD.id)
            Else
                Throw New Exception("No se encuentra stock del producto " & fl.Producto.descripcion & ", es posible que haya sido movido del deposito.")
            End If
        Next

    End Sub

    ''' <summary>
    ''' Sums the "cantidad" property through reflection when it exists, otherwise counts the items.
    ''' Example: quantities 2, 1.5 and 1 sum to 4.5, which Convert.ToInt32 rounds to 4. Above 1, the
    ''' dialog lists each item's late-bound numero, and cancelling returns 0.
    ''' </summary>
    Public Shared Function getCantidad(lst As IList, titulo As String, mje As String) As Integer
        Dim Cantidad As Integer
        Dim cantProductos As Integer = lst.Count
        If lst IsNot Nothing AndAlso lst.Count > 0 Then
            Dim pCont As System.Reflection.PropertyInfo = lst.Item(0).GetType().GetProperty("cantidad")

            If pCont IsNot Nothing Then
                cantProductos = Convert.ToInt32(lst.Cast(Of Object).Select(Function(x) CType(pCont.GetValue(x, Nothing), Decimal)).ToList.Sum)
            End If
        End If
        If cantProductos > 1 Then
            Dim m As List(Of Integer) = lst.Cast(Of Object).Select(Function(x) CInt(x.numero)).ToList
            Dim frm As FrmIngresar = New FrmIngresar(mje, titulo, m, "", "", CStr(cantProductos))

            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)

            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                cantProductos = CInt(frm.Tag)
            Else
                Cantidad = 0
                Return Cantidad
            End If
        End If

        Return cantProductos
    End Function
    ''' <summary>
    ''' Offers the choices 1..numMax with numMax preselected. A numMax of 1 or less is returned
    ''' without a dialog, and cancelling returns 0.
    ''' </summary>
    Public Shared Function getCantidad(numMax As Integer, titulo As String, mje As String) As Integer

        Dim cantProductos As Integer = numMax


        If numMax > 1 Then

            Dim lstCant As New List(Of Integer)
            For c = 1 To numMax
                lstCant.Add(c)
            Next


            Dim frm As FrmIngresar = New FrmIngresar(mje, titulo, lstCant, "", "", CStr(cantProductos))

            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)

            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                cantProductos = CInt(frm.Tag)
            Else
                Return 0
            End If

        End If

        Return cantProductos

    End Function

    ''' <summary>
    ''' The previous value is read before MinDate is set, because raising MinDate above Value moves
    ''' Value up, which would hide the original date from the comparison.
    ''' </summary>
    Public Sub AdecuarVencimiento(ByRef dtpVencimiento As DateTimePicker, fechaFactura As Date, actualizarPorCtaCte As Boolean)
        Dim vencimientoFormAnt As Date

        With dtpVencimiento
            vencimientoFormAnt = .Value
            .MinDate = fechaFactura.Date

            ' The date is overwritten only on request and when an active CTA CTE payment
            ' applicable to CLIENTE exists. In that case vPrimerPagoCtaCte supplies the due date
            ' and a tooltip shows for 4000 ms.
            If actualizarPorCtaCte AndAlso Factura.lst_Pago.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo = "CTA CTE" AndAlso x.Forma_pago.aplicable.ToUpper.Contains("CLIENTE")) Then
                'si hay alguno que no fue cuenta corriente el vto. debe ser el usuario que lo cambie.
                Dim vto As Date = Factura.vPrimerPagoCtaCte.vencimiento
                If vencimientoFormAnt <> vto Then
                    .Value = vto
                    ttpVencimiento.IsBalloon = False
                    ttpVencimiento.ToolTipTitle = "Vencimiento actualizado por Cta Cte"
                    ttpVencimiento.ToolTipIcon = ToolTipIcon.Info
                    ttpVencimiento.ShowAlways = True
                    ttpVencimiento.Show("Se cambió al vencimiento de la cuenta corriente.", dtpVencimiento, 4000)
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Wraps the invoice's proceso_id in a one-item list for the list overload.
    ''' </summary>
    Public Sub ArreglarComprobantesInconsistentes(f As factura)
        Dim lst = New List(Of Integer)
        lst.Add(f.proceso_id)
        ArreglarComprobantesInconsistentes(lst)
    End Sub

End Class
