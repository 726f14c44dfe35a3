' Spreads financing charges over the invoice held in Factura and handles a few related tasks.
' Current-account payments become per-line interest and financed amounts. Card payments with a
' surcharge become one interest line per VAT rate, and a single current-account payment becomes
' financed amounts on the tax rows. All three calculations read only rows whose EstadoFila is not
' "D", and the tax version reuses the line version's promotion/advance scaling. The remaining
' methods load, filter and toggle a mark on withholding records shown in a grid, and reconcile
' invoiced lines with stock units in a deposit, writing through getConn/gettrn.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports modFiscal.ClsFiscal
Imports modEntities.cfg_Configuracion
Imports modComunicacion
Imports modFunciones.modGeneral

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

#Region "METODOS ESPECIAL"

    ''' <summary>
    ''' Credit notes are left untouched. Otherwise every live line's interest fields are zeroed
    ''' first, so lines outside the filter end with no interest: promotions, advances, and lines
    ''' with no product, stock, order, job or service id. Lines inside the filter share the
    ''' current-account interest in proportion to their subtotal.
    ''' </summary>
    Public Sub AplicarInteresesCtaCte()
        If Factura.tipo_factura.ToUpper <> "NOTA DE CREDITO" Then

            ' REINICAR INTERES EN CADA LÍNEA
            For Each fl In Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D")
                fl.setAdicional(modEntities.factura_linea.vNombreAdicPorcInteres, 0)
                fl.setAdicional(modEntities.factura_linea.vNombreAdicImporteFinanciado, 0)
                fl.interes = 0
            Next

            ' Only payments whose method type is "CTA CTE" count as financed.
            Dim lstPagoCtaCte As List(Of modEntities.pago) = Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper = "CTA CTE")
            ' Realmente el interes debe calcularse sobre el total aplicable contablemente
            Dim totalaSumarAplicablePorLineaContable As Decimal
            Dim totalAplicablePorLineaContable As Decimal = Factura.v_TotalFactura
            Dim mult As Decimal = -1
            ' Negated sum of the promotion and used-advance subtotals. Each filtered line is later
            ' adjusted by its share of this amount.
            totalaSumarAplicablePorLineaContable = mult * (From x In Factura.lst_FacturaLinea Where x.EstadoFila <> "D" AndAlso (x.vEsLineaPromocion OrElse x.vEsAnticipoUtilizado) Select x.v_Subtotal).Sum
            Dim aumentarTotalAplicablePorLineaContable As Decimal = totalAplicablePorLineaContable + totalaSumarAplicablePorLineaContable

            ' The 1 only keeps the division below from failing; it is not a real total.
            If aumentarTotalAplicablePorLineaContable = 0 Then aumentarTotalAplicablePorLineaContable = 1 'Para evitar la division por cero.

            Dim totalEnPesosFinanciado As Decimal = 0
            Dim totalPorcDescSinIva As Decimal = 0
            For Each pago As pago In lstPagoCtaCte
                totalEnPesosFinanciado += pago.ImportePesos
                If totalAplicablePorLineaContable <> 0 Then
                    ' The value is recalculated on each pass, but only the last one is used: the
                    ' whole financed amount as a percentage of the invoice total. It stays 0 when
                    ' the invoice total is 0.
                    totalPorcDescSinIva = totalEnPesosFinanciado / totalAplicablePorLineaContable * 100
                End If
            Next
            Dim totalEnPesosDeIntereses As Decimal = (From pago In lstPagoCtaCte Select pago.PagoCtaCte.vInteresPeso()).Sum
            ' Guards the division below. With no current-account payments the interest sum is also
            ' 0, so the percentage comes out 0.
            If totalEnPesosFinanciado = 0 Then totalEnPesosFinanciado = 1

            Dim totalPorcDeInteres As Decimal
            ' Interest as a percentage of the financed amount: 60 of interest on 600 financed
            ' gives 10.
            totalPorcDeInteres = (totalEnPesosDeIntereses * 100) / totalEnPesosFinanciado
            Dim acumulado As Integer = 0
            Dim interesAcumulado As Decimal = 0

            'FILTAR SOLAMENTE WHERE NOT IN (PROMO, ANTICIPO)
            Dim lstFilteredByNotInPromoAndNotInAnticipo As List(Of modEntities.factura_linea) = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" And (x.producto_id > 0 Or x.producto_stk_id > 0 Or x.orden_id > 0 Or x.trabajo_precio_id > 0 Or x.servicio_id > 0) And Not x.vEsAnticipoUtilizado And Not x.vEsLineaPromocion)

            'CALCULAR EL INTERES PARA CADA LINEA
            For Each flSinPromo In lstFilteredByNotInPromoAndNotInAnticipo
                acumulado += 1

                Dim subtotalLinea As Decimal = flSinPromo.v_Subtotal()
                Dim descFrasionPordesc As Decimal
                descFrasionPordesc = 0
                ' Example: invoice total 1000 and promotion subtotal -100 give totalaSumar 100 and
                ' a divisor of 1100. A line of 550 becomes 550 - 100*(550/1100) = 500. Financing
                ' 600 of 1000 (60%) makes 300 of it financed, and at 10% its interest is 30.
                descFrasionPordesc = subtotalLinea - (totalaSumarAplicablePorLineaContable * (subtotalLinea / aumentarTotalAplicablePorLineaContable))

                Dim importeFinanciadoPorLinea As Decimal = (totalPorcDescSinIva * descFrasionPordesc) / 100
                Dim porInteresLinea As Decimal = (importeFinanciadoPorLinea * totalPorcDeInteres) / 100

                ' The last line takes whatever interest is left, so the lines add up exactly to
                ' the payments' interest despite rounding in the shares.
                If acumulado = lstFilteredByNotInPromoAndNotInAnticipo.Count Then
                    porInteresLinea = totalEnPesosDeIntereses - interesAcumulado
                End If
                ' The adicionales are stored rounded to 4 places, while interes keeps full
                ' precision for the remainder step.
                flSinPromo.setAdicional(modEntities.factura_linea.vNombreAdicPorcInteres, Math.Round(totalPorcDeInteres, 4, MidpointRounding.AwayFromZero))
                flSinPromo.setAdicional(modEntities.factura_linea.vNombreAdicImporteFinanciado, Math.Round(importeFinanciadoPorLinea, 4, MidpointRounding.AwayFromZero))
                flSinPromo.interes = porInteresLinea
                interesAcumulado += flSinPromo.interes
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the card-surcharge interest lines from scratch on each call. A surcharge is split
    ''' across VAT groups in proportion to each group's subtotal without interest.
    ''' </summary>
    Public Sub AplicarInteresesTarjeta()

        'REGLA DE NEGOCIO 2019-03-01: 
        'CADA LINEA VENDIDA SE DEBE MULTIPLICAR EL RECARGO DE LA TARJETA POR EL PORCENTAJE DE 
        'INTERES DADO A LA LINEA, SE DEBE HACER DE ESA MANERA PARA QUE FUNCIONE EL RETORNO DEL RECARGO 
        'PARAMETRIZABLE

        'SACAR LOS RENGLONES DE INTERES QUE EXISTÍAN ANTES DE APLICAR EL CALCULO
        'porque el calculo es un proceso destructivo y lo va a recrear cada vez
        Factura.lst_FacturaLinea.RemoveAll(Function(l) l.id = 0 AndAlso l.Servicio.tipo.ToUpper.Contains("INTERES TARJETA"))

        Dim fltrImporteSinInteresAplicable As Decimal
        Dim totalAplicablePorRecargoCuotas As Decimal
        Dim totalFactura As Decimal

        ' Saved interest lines stay in the list but are flagged "D", so every later query skips
        ' them. Unsaved ones were already removed above.
        For Each fl In Factura.lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D" AndAlso l.Servicio.tipo.ToUpper.Contains("INTERES TARJETA")).ToList
            fl.EstadoFila = "D"
        Next

        ' The base is taken after the interest lines are flagged, so their amounts do not count
        ' toward it.
        totalAplicablePorRecargoCuotas = (From l In Factura.lst_FacturaLinea Where l.EstadoFila <> "D" _
                                          Select l.v_Subtotal - l.vInteresPeso).Sum()

        ' Lines are grouped by VAT rate. On a pre-invoice they all fall into one group with rate
        ' 0.
        Dim sucessLstFLsByRecargo = (From l In Factura.lst_FacturaLinea Where l.EstadoFila <> "D" AndAlso Not l.Servicio.tipo.ToUpper.Contains("INTERES TARJETA")
        Group By iva = If(Factura.v_isPreFactura, 0, l.iva) Into Group
        Select New With {
            .lst = Group.ToList(),
            .iva = iva
            }
        ).ToList()

        For Each Sucess In sucessLstFLsByRecargo
            'ENTONCES RECORRO PARA CADA PAGO CON RECARGO CUOTA Y CREO LA LINEA DE INTERES: TODAS LAS LINEAS CON RECARGOS ID IGUAL TIENEN IGUAL INTERES
            For Each pagoTarConRecargo In Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.Trim.ToUpper = "TARJETA" AndAlso x.recargo <> 0).ToList
                ' An interest line created for an earlier payment in the same VAT group is reused,
                ' so several card payments accumulate in one line per rate.
                Dim flInteres As modEntities.factura_linea = Factura.lst_FacturaLinea.Find(Function(x) x.EstadoFila <> "D" AndAlso x.Servicio.tipo.ToUpper.Contains("INTERES TARJETA") _
                                                      AndAlso x.iva = Sucess.iva())
                If flInteres Is Nothing Then

                    'LINEA DE INTERES: GENERO NUEVO ITEM
                    flInteres = New modEntities.factura_linea
                    flInteres.EstadoFila = "N"
                    flInteres.cantidad = 1
                    ' The service and description come from the card charge configuration of the
                    ' first payment that creates the line.
                    flInteres.servicio_id = pagoTarConRecargo.PagoTarjeta.Tarjeta_Cobro.servicio_id
                    flInteres.descripcion = pagoTarConRecargo.PagoTarjeta.Tarjeta_Cobro.Servicio.descripcion
                    flInteres.iva = Sucess.iva()
                    flInteres.moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos 'ID moneda PESO
                    Dim nroOrder = 0
                    If Factura.lst_FacturaLinea.Any = True Then
                        ' The new line is placed after the highest existing order number, or at 0
                        ' in an empty list.
                        nroOrder = Factura.lst_FacturaLinea.Max(Function(x) x.vOrdenAdic) + 1
                    Else
                        nroOrder = 0
                    End If
                    flInteres.setAdicional("nro_orden", nroOrder)
                    Factura.lst_FacturaLinea.Add(flInteres)
                End If

                ' A payment of 1000 with recargo 10 yields 100 of interest.
                Dim interesEnPesos As Decimal = (pagoTarConRecargo.importe * pagoTarConRecargo.recargo) / 100
                ' Groups holding 700 and 300 of a 1000 base receive 70 and 30 of that 100.
                Dim porcInteres As Decimal = Sucess.lst.Sum(Function(x) x.v_Subtotal - x.interes) / totalAplicablePorRecargoCuotas
                Dim proporcion As Decimal = interesEnPesos * porcInteres

                flInteres.interes += proporcion
            Next
        Next

        ' Despite its name, totalFactura holds the accounting adjustment tolerance.
        totalFactura = modEntities.cfg_Configuracion.Param_TOLERANCIA_AJUSTE_CONTABLE
        fltrImporteSinInteresAplicable = Math.Round(Factura.v_TotalFactura, 2, MidpointRounding.AwayFromZero) - Math.Round(Factura.vTotalPagos, 2, MidpointRounding.AwayFromZero)

        ' If the rounded total and payments differ by no more than the tolerance (for example 0.01
        ' against 0.05), the difference is taken off the first live interest line's interest.
        If Math.Abs(fltrImporteSinInteresAplicable) <= totalFactura Then
            Dim line As modEntities.factura_linea
            line = Factura.lst_FacturaLinea.Find(Function(l) l.EstadoFila <> "D" AndAlso l.Servicio.tipo.ToUpper.Contains("INTERES TARJETA"))
            If Not line Is Nothing Then
                line.interes -= fltrImporteSinInteresAplicable
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets financed amount and rate adicionales on the invoice's tax rows, using the same
    ''' promotion/advance scaling as AplicarInteresesCtaCte.
    ''' </summary>
    Public Sub AplicarInteresesCtaCteImpuesto()
        Dim lstPagoCtaCte As List(Of modEntities.pago)
        Dim pagoCtaCteImp As modEntities.pago

        For Each fi In Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")
            fi.setAdicional(modEntities.factura_linea.vNombreAdicPorcInteres, 0) : fi.setAdicional(modEntities.factura_linea.vNombreAdicImporteFinanciado, 0)
        Next

        lstPagoCtaCte = Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper = "CTA CTE")
        pagoCtaCteImp = New modEntities.pago

        ' Only runs with exactly one current-account payment. With none or several, the tax rows
        ' keep the zeros set above.
        If lstPagoCtaCte.Count = 1 Then
            pagoCtaCteImp = lstPagoCtaCte.First

            Dim totalEnPesosFinanciado As Decimal
            Dim totalPorcDescSinIva As Decimal
            Dim totalEnPesosDeIntereses As Decimal
            Dim totalAplicablePorLinea As Decimal

            totalEnPesosFinanciado = pagoCtaCteImp.ImportePesos
            totalAplicablePorLinea = Factura.v_TotalFactura
            totalPorcDescSinIva = 0
            If totalAplicablePorLinea <> 0 Then
                totalPorcDescSinIva = (totalEnPesosFinanciado / totalAplicablePorLinea) * 100
            End If

            totalEnPesosDeIntereses = pagoCtaCteImp.PagoCtaCte.vInteresPeso

            Dim aumentarTotalAplicablePorLinea As Decimal
            Dim mult As Decimal = -1
            Dim totalaSumarAplicablePorLinea As Decimal
            totalaSumarAplicablePorLinea = mult * (From x In Factura.lst_FacturaLinea Where x.EstadoFila <> "D" AndAlso (x.vEsLineaPromocion OrElse x.vEsAnticipoUtilizado) Select x.v_Subtotal).Sum
            aumentarTotalAplicablePorLinea = totalAplicablePorLinea + totalaSumarAplicablePorLinea

            Dim acumulado As Integer = 0

            'FILTAR SOLAMENTE WHERE NOT IN (PROMO, ANTICIPO)
            Dim lstFilteredByNotInPromoAndNotInAnticipo As List(Of modEntities.factura_impuesto)

            ' Despite the list's name, every live tax row is taken; the promotion/advance filter
            ' does not apply to taxes.
            lstFilteredByNotInPromoAndNotInAnticipo = Factura.lst_FacturaImpuesto.FindAll(Function(x) x.EstadoFila <> "D")

            'CALCULAR EL INTERES PARA CADA LINEA
            For Each iFltrdPromoAndAnticipo In lstFilteredByNotInPromoAndNotInAnticipo
                acumulado += 1

                Dim impuestoLinea As Decimal
                impuestoLinea = iFltrdPromoAndAnticipo.importe
                Dim descFrasionPordesc As Decimal
                ' This is the line version's formula with the tax amount in place of the subtotal.
                ' There is no guard for a zero divisor here.
                descFrasionPordesc = impuestoLinea - (totalaSumarAplicablePorLinea * (impuestoLinea / aumentarTotalAplicablePorLinea))

                Dim importeFinanciadoPorLinea As Decimal = (totalPorcDescSinIva * descFrasionPordesc) / 100

                ' The stored rate is the payment's recargo, not a percentage derived from the
                ' interest amount. No interest amount is written to tax rows.
                iFltrdPromoAndAnticipo.setAdicional(modEntities.factura_impuesto.vNombreAdicPorcInteres, Math.Round(pagoCtaCteImp.recargo, 4, MidpointRounding.AwayFromZero))

                iFltrdPromoAndAnticipo.setAdicional(modEntities.factura_impuesto.vNombreAdicImporteFinanciado, Math.Round(importeFinanciadoPorLinea, 4, MidpointRounding.AwayFromZero))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads the withholdings in the date range and keeps only those whose invoice belongs to the
    ''' given branch.
    ''' </summary>
    Friend Sub CargarRetenciones(desde As Date, hasta As Date, Sucursal As modEntities.sucursal)
        lstPagoRetencion = modEntities.pago_retencion.FillListByParameters(desde, hasta, True, Nothing)
        ' Each withholding gets its invoice (its own or its payment's), which the branch filter, the
        ' double-click message and F12 read. An id of 0 keeps withholdings from all branches.
        modEntities.pago_retencion.CargarRelacion(lstPagoRetencion)
        If Sucursal.id > 0 Then
            ' The filter reads pp.factura, so it relies on the relations loaded just above.
            lstPagoRetencion = (From pr In lstPagoRetencion).Where(Function(pp) pp.factura.sucursal_id = Sucursal.id).ToList
        End If
    End Sub

    ''' <summary>
    ''' Toggles the "marcado" adicional on each selected withholding. An empty mark becomes the
    ''' session user's name with the current date and time. An existing mark is cleared.
    ''' </summary>
    Public Sub MarcarRetenciones(filasSeleccionadas As DataGridViewSelectedRowCollection)
        For Each pr In PagoRetencionesSeleccionadas(filasSeleccionadas)
            If pr.getAdicional("marcado") = "" Then
                pr.setAdicional("marcado", CType(modEntities.ClsVariablesSesion.Instancia.Usuario, modEntities.entidad).nombre & " (" & FechaHora & ")")
            Else
                pr.setAdicional("marcado", "")
            End If
            ' Each record is written as soon as it is toggled, within the current connection and
            ' transaction.
            pr.Update(getConn, gettrn)
        Next

    End Sub

    Public Function PagoRetencionesSeleccionadas(filasSeleccionadas As DataGridViewSelectedRowCollection) As List(Of modEntities.pago_retencion)
        Dim lstPr As New List(Of modEntities.pago_retencion)

        For Each fila As DataGridViewRow In filasSeleccionadas
            ' The grid must be bound to pago_retencion objects. The list follows the order of the
            ' selection collection.
            lstPr.Add(fila.DataBoundItem)
        Next

        Return lstPr

    End Function
#End Region

#Region "EVENTOS"
    ''' <summary>
    ''' Assigns a physical stock unit in the deposit to each invoiced line, marks the unit sold,
    ''' logs the movements and links the line to it.
    ''' </summary>
    Public Sub ConciliarFacturadoSinStock(depositoId As Integer, lstFL As List(Of modEntities.factura_linea))
        Dim lstProductoStkAcumulado As List(Of Integer) = New List(Of Integer)

        For Each fl In lstFL
            Dim psASumar = New modEntities.producto_stk

            ' Ids already assigned in this call are passed in so that two lines of the same
            ' product get different units.
            psASumar = modEntities.producto_stk.BuscarProductoEnStockDeposito(fl.producto_id, depositoId, lstProductoStkAcumulado)

            If Not psASumar Is Nothing AndAlso psASumar.id > 0 Then

                psASumar.vendido = True
                psASumar.Update(getConn, gettrn)

                Dim mov = New modEntities.movimiento

                mov.fechahora = modEntities.ClsMain.FechaHora
                ' Each unit gets two movements with the same timestamp: a neutral reconciliation
                ' and a sale egress.
                mov.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("CONCILIADO", "NEUTRO")
                mov.producto_stk_id = psASumar.id
                mov.deposito_id = depositoId
                mov.usuario_id = CType(modEntities.ClsVariablesSesion.Instancia.Usuario, modEntities.entidad).id
                mov.factura_id = fl.factura_id
                mov.Insert(getConn, gettrn)

                Dim movEgr As New modEntities.movimiento
                movEgr.fechahora = modEntities.ClsMain.FechaHora
                movEgr.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("VENTA", "EGRESO")
                movEgr.producto_stk_id = psASumar.id
                movEgr.deposito_id = depositoId
                movEgr.usuario_id = CType(modEntities.ClsVariablesSesion.Instancia.Usuario, modEntities.entidad).id
                movEgr.factura_id = fl.factura_id
                movEgr.Insert(getConn, gettrn)
                ' After insertion, IncrementarSegundos is called on the egress movement only.
                movEgr.IncrementarSegundos(getConn, gettrn)

                fl.producto_stk_id = psASumar.id
                fl.Update(getConn, gettrn)

                ' Records the id so later lines skip this unit.
                lstProductoStkAcumulado.Add(psASumar.id)

            Else
                ' A line with no available unit aborts the loop. Updates already made for earlier
                ' lines stay in gettrn, and their fate is left to the caller.
                Throw New Exception("No se encuentra stock del producto " & fl.Producto.descripcion & ", es posible que haya sido movido del deposito.")
            End If

        Next

    End Sub

#End Region

End Class
