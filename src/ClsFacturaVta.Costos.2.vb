' Fills a product's calculation list from its cost history, and spreads current-account interest
' and payment amounts over a sales invoice. getCostosHistoricos tries a chain of history queries:
' date and price list first, then the invoice currency, then records dated on or before the
' invoice, then later ones. It moves on until some set holds a "COSTO BRUTO" record. The interest
' routine reads the invoice's payments and lines, derives a financed share and a rate, and writes
' both to every eligible line. Option Compare Text makes every "=" between strings here, such as
' the "COSTO BRUTO" and "CTA CTE" checks, ignore case.
Option Compare Text

Imports modEntities

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "COSTOS"

    ''' <summary>
    ''' Clears and refills prod.lstProductoCalculo, then returns that same list object, so the
    ''' caller and the product share the result.
    ''' </summary>
    Private Function getCostosHistoricos(prod As producto, f As factura, listaPrecioId As Integer) As List(Of producto_calculo)
        Dim prodHist As List(Of producto_calculo_historico) = producto_calculo_historico.FillListByProductoFecha(getConn, prod.id, f.Proceso.fechahora, f.Sucursal.empresa_id, False, listaPrecioId)

        ' The date-matched set is used only if it holds a gross cost record; otherwise the
        ' full-history fallbacks below run.
        If prodHist.Exists(Function(x) x.Tipo_Producto_Calculo.tipo = "COSTO BRUTO") Then
            prod.lstProductoCalculo.Clear()
            ' GroupBy keeps source order inside each group, so after the descending sort First()
            ' is the newest record per type and currency. For example, two gross cost rows in one
            ' currency dated earlier and later leave only the later one.
            For Each pcH As producto_calculo_historico In prodHist.OrderByDescending(
                    Function(x) x.fechahora).GroupBy(
                    Function(x) New With {Key .tipo_producto_calculo_id = x.tipo_producto_calculo_id,
                        Key .moneda_id = x.moneda_id},
                    Function(a, b) New With {.tipo_producto_calculo_id = a.tipo_producto_calculo_id, .moneda_id = a.moneda_id, .Group = b}).Select(
                    Function(a) a.Group.First()).ToList
                Dim pC As producto_calculo = producto_calculo.FromProductoCalculoHistorico(pcH)
                prod.lstProductoCalculo.Add(pC)
            Next
        Else
            ' Loads the product's whole history with no date, company or price list filter, for
            ' use by every fallback below.
            Dim prodHistAll As List(Of producto_calculo_historico) = producto_calculo_historico.FillListByProducto(prod.id, getConn)
            prod.lstProductoCalculo.Clear()
            ' Here the sort is ascending, so First() picks the earliest record for each type,
            ' currency and price list in the invoice currency.
            Dim prodHistLP As List(Of producto_calculo_historico) = prodHistAll.Where(Function(x) x.moneda_id = f.Moneda.id).OrderBy(
                    Function(x) x.fechahora).GroupBy(
                    Function(x) New With {
                        Key .tipo_producto_calculo_id = x.tipo_producto_calculo_id,
                        Key .moneda_id = x.moneda_id,
                        Key .lista_precio_id = x.lista_precio_id},
                    Function(a, b) New With {
                        .tipo_producto_calculo_id = a.tipo_producto_calculo_id,
                        .moneda_id = a.moneda_id,
                        .lista_precio_id = a.lista_precio_id,
                        .Group = b}).Select(
                    Function(a) a.Group.First()).ToList

            ' listaPrecioId is passed by value, so switching to the price list of the first gross
            ' cost record found changes only this call's filter.
            If Not prodHistLP.Exists(Function(x) x.moneda_id = f.Moneda.id AndAlso x.lista_precio_id = listaPrecioId) Then
                Dim prodLPCB As producto_calculo_historico = prodHistLP.Find(Function(x) x.Tipo_Producto_Calculo.tipo = "COSTO BRUTO")
                If Not prodLPCB Is Nothing Then
                    listaPrecioId = prodLPCB.lista_precio_id
                End If
            End If
            For Each pcH As producto_calculo_historico In prodHistLP.FindAll(Function(x) x.moneda_id = f.Moneda.id AndAlso x.lista_precio_id = listaPrecioId)
                Dim pC As producto_calculo = producto_calculo.FromProductoCalculoHistorico(pcH)
                prod.lstProductoCalculo.Add(pC)
            Next

            ' Reached when the chosen price list gave no gross cost; the list is rebuilt from
            ' records dated at or before the invoice, newest first.
            If Not prod.lstProductoCalculo.Exists(Function(x) x.Tipo_producto_calculo.tipo = "COSTO BRUTO") Then
                prod.lstProductoCalculo.Clear()
                Dim prodHistAnt As List(Of producto_calculo_historico) = prodHistAll.Where(Function(x) x.fechahora <= f.Proceso.fechahora) _
                        .OrderByDescending(Function(x) x.fechahora).GroupBy(
                            Function(x) New With {
                                .tipo_producto_calculo_id = x.tipo_producto_calculo_id,
                                .moneda_id = x.moneda_id,
                                .lista_precio_id = x.lista_precio_id},
                                Function(a, b) New With {
                                .tipo_producto_calculo_id = a.tipo_producto_calculo_id,
                                .moneda_id = a.moneda_id,
                                .lista_precio_id = a.lista_precio_id,
                                .Group = b}).Select(
                                Function(a) a.Group.First()).ToList
                ' The gross cost test spans every currency, but only records in the invoice
                ' currency are added.
                If prodHistAnt.Exists(Function(x) x.Tipo_Producto_Calculo.tipo = "COSTO BRUTO") Then
                    For Each pcH As producto_calculo_historico In prodHistAnt.FindAll(Function(x) x.moneda_id = f.Moneda.id)
                        Dim pC As producto_calculo = producto_calculo.FromProductoCalculoHistorico(pcH)
                        prod.lstProductoCalculo.Add(pC)
                    Next
                ElseIf Not prod.lstProductoCalculo.Exists(Function(x) x.Tipo_producto_calculo.tipo = "COSTO BRUTO") Then
                    prod.lstProductoCalculo.Clear()
                    ' Last resort: records dated after the invoice, oldest first.
                    For Each pcH As producto_calculo_historico In prodHistAll.Where(Function(x) x.fechahora > f.Proceso.fechahora) _
                            .OrderBy(Function(x) x.fechahora).GroupBy(
                                Function(x) New With {
                                    .tipo_producto_calculo_id = x.tipo_producto_calculo_id,
                                    .moneda_id = x.moneda_id},
                                    Function(a, b) New With {
                                    .tipo_producto_calculo_id = a.tipo_producto_calculo_id,
                                    .moneda_id = a.moneda_id,
                                    .Group = b}).Select(
                                    Function(a) a.Group.First()).ToList
                        Dim pC As producto_calculo = producto_calculo.FromProductoCalculoHistorico(pcH)
                        prod.lstProductoCalculo.Add(pC)
                    Next
                End If
            End If

        End If
        Return prod.lstProductoCalculo
    End Function

    Public Sub CargarContratosParaCostos(desde As Date, hasta As Date, lstServ As List(Of servicio))

    End Sub

    Public Sub ActualizarCostosServiciosContratos(sinCosto As Boolean, ByRef cantLinAct As Integer, ByRef lstFacError As List(Of factura), ByRef lstFLError As List(Of factura_linea))

    End Sub

    Private Function getCostosServicioContratoHistoricos(prod As producto, f As factura, listaPrecioId As Integer) As List(Of producto_calculo)

    End Function

#End Region

#Region "PAGOS"
    ''' <summary>
    ''' Only an invoice with exactly one payment gets its amount set to the invoice total; with zero
    ''' or several payments nothing changes.
    ''' </summary>
    Public Sub ActualizarPagoPorDefecto()
        If Factura.lst_Pago.Count = 1 Then
            With Factura.lst_Pago.First
                .importe = Factura.v_TotalFactura
            End With
        End If
    End Sub
#End Region

#Region "PROMOCIONES"
    ''' <summary>
    ''' Divides the summed current-account interest among the invoice's product, order, job or
    ''' service lines. For each line it stores a percentage, a financed amount and an interest
    ''' value.
    ''' </summary>
    Public Sub AplicarInteresesCtaCte()
        Dim lstPagoCtaCte As List(Of pago)
        Dim porctPago As Decimal
        Dim acumPago As Decimal = 0.0
        Dim totFactura As Decimal
        Dim acumInteresCtaCte As Decimal = 0.0
        Dim porctInteresCtaCtePorPagoNoFinanciados As Decimal
        Dim totPromoAnticipo As Decimal
        Dim totFacSinIntxAnticipo As Decimal
        Dim lpc As Integer
        Dim acumInxAnticipo As Decimal
        Dim lstFLPromo As List(Of factura_linea)
        ' Credit notes leave before the reset loop, so their lines keep whatever interest values
        ' they already had.
        If Factura.tipo_factura.ToUpper = "NOTA DE CREDITO" Then
            Exit Sub
        End If

        'Inicializo atributos en la linea
        For Each lf As factura_linea In Factura.lst_FacturaLinea.FindAll(
        Function(x) CStr(x.EstadoFila) <> "D")
            lf.setAdicional(factura_linea.vNombreAdicPorcInteres, 0D)
            lf.setAdicional(factura_linea.vNombreAdicImporteFinanciado, 0D)
            lf.interes = 0.0
        Next

        ' Rows whose EstadoFila is "D" are skipped here and in every line filter below.
        lstPagoCtaCte = Factura.lst_Pago.FindAll(Function(x) CStr(x.EstadoFila) <> "D" AndAlso x.Forma_pago.tipo.ToUpper = "CTA CTE")
        totFactura = Factura.v_TotalFactura
        ' The sign is flipped, so promotion and advance lines summing to -100 give 100. On a 900
        ' total that makes the base 1000.
        totPromoAnticipo = -1 * Factura.lst_FacturaLinea.FindAll(Function(x) CStr(x.EstadoFila) <> "D" AndAlso (x.vEsLineaPromocion OrElse x.vEsAnticipoUtilizado)).Sum(Function(x) x.v_Subtotal)
        totFacSinIntxAnticipo = totFactura + totPromoAnticipo
        ' Forced to 1 so the per-line division by this base cannot fail when promotions cancel the
        ' total.
        If totFacSinIntxAnticipo = 0 Then
            totFacSinIntxAnticipo = 1
        End If
        ' porctPago is recomputed on the running sum each pass, so after the loop it is all
        ' payments over the total. Payments of 300 and 200 on 1000 give 50. If the total is zero
        ' it stays 0.
        For Each pago As pago In lstPagoCtaCte
            acumPago += pago.ImportePesos
            If Not totFactura = 0 Then
                porctPago = (acumPago / totFactura) * 100
            End If
            acumInteresCtaCte += pago.PagoCtaCte.vInteresPeso
        Next

        ' With no payments the interest sum is also 0, so the 1 only avoids dividing by zero and
        ' the rate comes out 0.
        If acumPago = 0 Then
            acumPago = 1
        End If
        ' Interest per payment amount as a percentage; 50 of interest on 500 paid gives 10.
        porctInteresCtaCtePorPagoNoFinanciados = ((acumInteresCtaCte) * 100) / acumPago
        lpc = 0
        acumInxAnticipo = 0.0
        'Por pago no financiado y por anticipo, hay que proporcionalizar el interes entre las lineas de factura

        lstFLPromo = Factura.lst_FacturaLinea.FindAll(Function(x) CStr(x.EstadoFila) <> "D" And
                                                              (x.producto_id > 0 Or x.producto_stk_id > 0 Or
                                                               x.orden_id > 0 Or x.trabajo_precio_id > 0 Or
                                                               x.servicio_id > 0) And
                                                               Not x.vEsAnticipoUtilizado And
                                                               Not x.vEsLineaPromocion)
        ' lpc counts processed lines so the last one can be recognised.
        For Each fl As factura_linea In lstFLPromo
            lpc += 1
            Dim subFl As Decimal = fl.v_Subtotal
            Dim subFlSinAcumInt As Decimal = 0.0
            ' Takes off the line's proportional part of promotions and advances. A 400 line with
            ' 100 over a base of 1000 gives 400 - 100 * 0.4 = 360.
            subFlSinAcumInt = subFl - (totPromoAnticipo * (subFl / totFacSinIntxAnticipo))

            'Calculo que porcentaje del subtotal de la linea representa el financiado en funcion del pago no financiado
            Dim subFinanciadoFracLinea As Decimal = (porctPago * subFlSinAcumInt) / 100
            'Calculo cual es el interes financiado en la linea en base a todos los no pagos financiados en la factura
            Dim iinterFinanciadoLinea As Decimal = (subFinanciadoFracLinea * porctInteresCtaCtePorPagoNoFinanciados) / 100
            'Si es la ultima linea asigno el remanente de interes financiado para evitar diferencias por redondeo
            If lpc = lstFLPromo.Count Then
                ' Because the last line gets the sum minus what earlier lines took, the line
                ' interests always add up exactly to acumInteresCtaCte.
                iinterFinanciadoLinea = acumInteresCtaCte - acumInxAnticipo
            End If

            ' Only the stored percentage and financed amount are rounded, to 4 decimals away from
            ' zero. fl.interes keeps full precision so the running total stays exact.
            fl.setAdicional(factura_linea.vNombreAdicPorcInteres, Math.Round(porctInteresCtaCtePorPagoNoFinanciados, 4, MidpointRounding.AwayFromZero))
            fl.setAdicional(factura_linea.vNombreAdicImporteFinanciado, Math.Round(subFinanciadoFracLinea, 4, MidpointRounding.AwayFromZero))
            fl.interes = iinterFinanciadoLinea
            acumInxAnticipo += fl.interes
        Next
    End Sub

#End Region

End Class
