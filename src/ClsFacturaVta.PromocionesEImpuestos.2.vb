' Recomputes promotion and tax data of an invoice held in memory and writes it through the class's
' connection and transaction (getConn, gettrn). DistribuirPromocionEnLineas spreads each promotion
' line's subtotal over the other lines as per-promotion adicionales. On credit notes,
' ActualizarPromocionFactura rescales those shares from the originating invoice in FacturaDeNota,
' and PersistirRedistribucionPromocion redistributes and then updates each line.
' RecalcularImpuestos rebuilds perception and retention rows in lst_FacturaImpuesto, and with
' soloPersistir set it only writes or deletes them, so the calculating call must come before the
' persisting one. EntregarChequeRechazado records a rejected cheque handed back to the client.
' Option Compare Text makes the = and <> string tests on tipo_factura, tipo and EstadoFila
' case-insensitive.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports modEntities
Imports modEntities.ClsMain
Imports modFunciones

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain

#Region "Promocion"

    ''' <summary>
    ''' Acts only on credit notes, judged by the Factura of the first line; for any other invoice
    ''' type it does nothing. Each surviving promotion line gets its bonificacion rebuilt as the sum
    ''' of the shares it assigns to the non-promotion lines.
    ''' </summary>
    Public Sub ActualizarPromocionFactura(lstFL As List(Of factura_linea))
        If lstFL Is Nothing OrElse lstFL.Count = 0 Then Exit Sub

        If lstFL.First.Factura.tipo_factura = "NOTA DE CREDITO" Then
            Dim lstFLPromo As List(Of factura_linea) = lstFL.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.vEsLineaPromocion)
            ' Base for the proportional split: the subtotal of the originating invoice's lines
            ' that pass soloLineasAplicaPromo. On the proportional branch below it must be
            ' nonzero, because Decimal division by zero throws.
            Dim subtotFacOrig As Decimal = FacturaDeNota.lst_FacturaLinea.FindAll(AddressOf FacturaDeNota.soloLineasAplicaPromo).Sum(Function(x) x.v_Subtotal)

            For Each flPromo In lstFLPromo
                ' Rebuilt for each promotion line. Unlike DistribuirPromocionEnLineas, lines
                ' flagged as used advances are not excluded here.
                Dim lstFLNoPromo As List(Of factura_linea) = lstFL.FindAll(Function(x) x.EstadoFila <> "D" And Not x.vEsLineaPromocion).ToList

                ' Reset before accumulating, so repeated calls do not add onto a previous result.
                flPromo.bonificacion = 0
                For Each flnp In lstFLNoPromo
                    'si no halla aun no se le adiciono el @ADIC_PROMOCION_FACT_X.
                    If flnp.vAdicPromocionFactura(flPromo.promocion_linea_id) <> 0 And flnp.vAdicPromocionFacturaOriginal(flPromo.promocion_linea_id) = 0 Then
                        'tomo la bonificacion original.
                        flnp.vAdicPromocionFacturaOriginal(flPromo.promocion_linea_id) = flnp.vAdicPromocionFactura(flPromo.promocion_linea_id)
                    End If

                    Dim bonificNewNC As Decimal = 0
                    'si no quitan el saldo de senas
                    If Not flPromo.Promocion_linea.vQuitaSeniaNCAdic AndAlso flPromo.vPromoQuitadaEnNCAdic = 0 Then
                        ' Nothing is being taken off for advances, so the line keeps the share it
                        ' had on the original invoice, as snapshotted above.
                        bonificNewNC = flnp.vAdicPromocionFacturaOriginal(flPromo.promocion_linea_id)
                    Else
                        If flnp.servicio_id > 0 AndAlso flnp.Servicio.vEsTipo("SENIA") Then
                            'si la linea a la cual le han cargado promoción y quieren quitar la seña la va a descargar completamente.
                            bonificNewNC = 0
                        Else
                            Dim coeficiente As Decimal
                            If flnp.vAdicImporteOriginal <> 0 Then
                                ' Example: a line whose original amount is 300 against
                                ' subtotFacOrig 1000 gives 0.3; with a promotion original of 100
                                ' and 20 already removed, the share is 0.3 * 80 = 24.
                                coeficiente = flnp.vAdicImporteOriginal / subtotFacOrig
                            Else
                                ' Lines with no original amount use their current subtotal
                                ' instead, with the sign inverted.
                                coeficiente = (flnp.v_Subtotal / subtotFacOrig) * -1
                            End If
                            'En la NC se muestra el monto de promoción sin las señas que quita
                            bonificNewNC = coeficiente * (flPromo.vAdicImporteOriginal - flPromo.vPromoQuitadaEnNCAdic)
                        End If
                    End If

                    ' Overwrites the share under the same promotion id that the snapshot check
                    ' reads, so later calls still see the original through
                    ' vAdicPromocionFacturaOriginal.
                    flnp.vAdicPromocionFactura(flPromo.promocion_linea_id) = bonificNewNC
                    flPromo.bonificacion += bonificNewNC
                Next

                ' A total that rounds to zero at two decimals marks the promotion line deleted.
                ' For example, 0.004 becomes 0.00 and is dropped, while 0.005 rounds away from
                ' zero to 0.01 and is kept.
                If Math.Round(flPromo.bonificacion, 2, MidpointRounding.AwayFromZero) = 0 Then flPromo.EstadoFila = "D"
            Next
        End If
    End Sub

    Public Sub DistribuirPromocionEnLineas(lstFL As List(Of factura_linea))
        If lstFL Is Nothing OrElse lstFL.Count = 0 Then Exit Sub

        ' On credit notes every computed share is made positive further down.
        Dim lineasNC As Boolean = lstFL.First.Factura.tipo_factura = "NOTA DE CREDITO"

        'Obtengo todas las lineas promos
        Dim lstFLPromo As List(Of factura_linea) = lstFL.FindAll(Function(x) x.EstadoFila <> "D" And x.vEsLineaPromocion)

        'Obtengo todas las lineas NO promos
        '  SOLO PARA OBTENER EL SUBTOTAL.
        Dim lstFLNoPromo As List(Of factura_linea) = (lstFL.FindAll(Function(x) x.EstadoFila <> "D" And Not x.vEsLineaPromocion And Not x.vEsAnticipoUtilizado).ToList)

        'La primera vez me fijo si hay lineas adicionales de la promo.
        Dim subTotal As Decimal = lstFLNoPromo.Sum(Function(x) x.v_Subtotal)

        'Limpio todos los adicionales de promociones. Luego los vuelve a crear abajo para mayor seguridad
        For Each lp As factura_linea In lstFLNoPromo
            ' Matching lowers the adicional name but not vNombreAdicPromocionFactura. Values are
            ' set to 0 rather than removed, so the accumulation below starts from zero on every
            ' call.
            For Each a As String In lp.vLstNombresAdicionales.FindAll(Function(x) x.ToLower.StartsWith(factura_linea.vNombreAdicPromocionFactura))
                lp.setAdicional(a, 0)
            Next
        Next

        For Each lpromo As factura_linea In lstFLPromo
            ' AndAlso binds tighter than OrElse, and the OrElse alternative contradicts the first
            ' test. A line therefore qualifies only when its promocion_linea_id is 0, the
            ' promotion's id is not 0, and vdtAplicacionHasta is not earlier than
            ' Factura.fechahora. That Factura is the class member, not the line's own invoice.
            For Each l As factura_linea In lstFLNoPromo.Where(Function(x)
                                                                  ' Entra cuando las lineas que quiero obtener de la Factura son distintas a la promo.
                                                                  Return x.promocion_linea_id <> lpromo.promocion_linea_id AndAlso
                                                                     (lpromo.Promocion_linea.vdtAplicacionHasta >= Factura.fechahora AndAlso
                                                                      x.promocion_linea_id = 0 OrElse
                                                                      x.promocion_linea_id = lpromo.promocion_linea_id)
                                                              End Function).ToList

                Dim coeficiente As Decimal = 0
                ' With a product id, the base is the subtotal of the lines of that product.
                ' Otherwise it is the whole non-promotion subtotal. A zero base leaves the
                ' coefficient at 0, so the line receives nothing.
                If lpromo.vAdicProductoIDPromocion > 0 Then
                    'Pregunto si la promo depende de un PRODUCTO ID. (Mercado Libre)
                    Dim subtotalPromoProd As Decimal = lstFLNoPromo.FindAll(Function(x) Not x.vEsLineaPromocion AndAlso x.producto_id = lpromo.vAdicProductoIDPromocion).Sum(Function(x) x.v_Subtotal)
                    If subtotalPromoProd <> 0 Then coeficiente = l.v_Subtotal / subtotalPromoProd
                Else
                    If subTotal <> 0 Then coeficiente = l.v_Subtotal / subTotal
                End If

                ' Example: a promotion subtotal of -50 with a line of 200 out of a subTotal of
                ' 1000 gives a coefficient of 0.2 and a share of -10. On a credit note it becomes
                ' 10. Math.Round here uses the default to-even midpoint rule at four decimals.
                Dim pro As Decimal = Math.Round(lpromo.v_Subtotal * coeficiente, 4)
                If lineasNC Then pro = Math.Abs(pro)

                ' The key is the promotion prefix plus the promotion line id, so several promotion
                ' lines sharing an id add onto the same adicional of a line. A non-numeric stored
                ' value counts as 0.
                Dim valorPromoVieja As String = l.getAdicional(factura_linea.vNombreAdicPromocionFactura & lpromo.promocion_linea_id)
                Dim tmp As Decimal = 0
                If IsNumeric(valorPromoVieja) Then tmp = CDec(valorPromoVieja)
                l.setAdicional(factura_linea.vNombreAdicPromocionFactura & lpromo.promocion_linea_id, tmp + pro)
            Next
        Next
    End Sub

    Public Sub PersistirRedistribucionPromocion(ByRef fac As factura)
        Me.DistribuirPromocionEnLineas(fac.lst_FacturaLinea)
        ' Every line is updated inside the class transaction, including those marked "D".
        For Each l As factura_linea In fac.lst_FacturaLinea
            l.Update(Me.getConn, Me.gettrn)
        Next
    End Sub

#End Region

#Region "Impuestos"

    ''' <summary>
    ''' Only invoices of tipo A or M are handled, and only when the configuration marks the business
    ''' as a perception or retention agent. In every other case the tax list is emptied.
    ''' </summary>
    Public Sub RecalcularImpuestos(factura As factura, Optional soloPersistir As Boolean = False)
        If (modEntities.cfg_Configuracion.Param_ES_AGENTE_DE_PERCEPCION OrElse modEntities.cfg_Configuracion.Param_ES_AGENTE_DE_RETENCION) AndAlso _
           (factura.tipo = "A" OrElse factura.tipo = "M") Then
            If factura.tipo_factura <> "NOTA DE CREDITO" Then
                If soloPersistir Then
                    ' Persistence pass: rows marked "D" are detached and deleted, and the rest are
                    ' linked to the invoice id and inserted or updated.
                    For Each fimp In factura.lst_FacturaImpuesto
                        If fimp.EstadoFila = "D" Then
                            fimp.factura_id = 0
                            fimp.Delete(Me.getConn, Me.gettrn)
                        Else
                            fimp.factura_id = factura.id
                            ' The receipt number is taken inside the loop, so each row gets
                            ' whatever ReturnLastNroFacturaImpuesto returns at that moment.
                            If cfg_Configuracion.Param_ES_AGENTE_DE_RETENCION Then fimp.nro_comprobante = "PA-" + FuncUtiles.CerosAIzq(FacturaImpuesto.ReturnLastNroFacturaImpuesto, 8, 0, True)
                            fimp.InsertUpdate(Me.getConn, Me.gettrn)
                        End If
                    Next
                Else

                    ' Full rebuild: any row computed earlier is discarded and recreated from the
                    ' active perception and retention settings.
                    factura.lst_FacturaImpuesto.Clear()

                    ' Percepciones
                    If cfg_Configuracion.Param_ES_AGENTE_DE_PERCEPCION Then
                        Dim lstPercepciones As List(Of percepcion) = modEntities.ClsEnumerados.Instancia.lstPercepciones
                        Dim perc As List(Of percepcion) = lstPercepciones.FindAll(AddressOf factura.soloPercepcionesActivas)

                        If perc IsNot Nothing AndAlso perc.Any Then
                            Dim calculoFinal As Decimal = 0
                            For Each p In perc
                                Dim aplicaProv As Boolean
                                ' A provincia_id of 0 applies everywhere. Otherwise it must equal
                                ' the province of the client's locality, or the perception is
                                ' skipped.
                                If p.provincia_id <> 0 Then
                                    If p.provincia_id = factura.Entidad.Localidad.provincia_id Then
                                        aplicaProv = True
                                    Else
                                        aplicaProv = False
                                    End If
                                Else
                                    aplicaProv = True
                                End If

                                If aplicaProv Then
                                    If p.rubro_id > 0 Then
                                        ' Rubro-bound perceptions use only the lines selected by
                                        ' vEsEnPercepFactCompra, with net price times quantity
                                        ' minus the net discount. Example: at 3% on a net of 1900,
                                        ' the amount is 57.00.
                                        Dim subTotal As Decimal = factura.lst_FacturaLinea.FindAll(Function(l) l.vEsEnPercepFactCompra(p)) _
                                                                                          .Sum(Function(l) (l.v_PrecioSinIva * l.cantidad) - l.v_BonificacionSinIva)
                                        calculoFinal = (p.Impuesto.valor * subTotal) / 100
                                        calculoFinal = Math.Round(calculoFinal, 2)
                                    Else
                                        ' Without a rubro, every non-deleted line counts. The /100
                                        ' is applied per line before summing, and the total is
                                        ' then rounded to two decimals.
                                        calculoFinal = Math.Round(p.Impuesto.valor * factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D").Sum(Function(x) ((x.v_PrecioSinIva * x.cantidad) - x.v_BonificacionSinIva) / 100), 2)
                                    End If

                                    ' FacturaImpuesto is a class field that gets reassigned each
                                    ' time, so after the method it refers to the last row created.
                                    FacturaImpuesto = New factura_impuesto
                                    FacturaImpuesto.impuesto_id = p.impuesto_id
                                    FacturaImpuesto.importe = calculoFinal
                                    FacturaImpuesto.vAdicPorcentaje = p.Impuesto.valor
                                    FacturaImpuesto.vAdicRubroId = p.rubro_id
                                    ' Zero amounts produce no row at all.
                                    If FacturaImpuesto.importe <> 0 Then
                                        factura.lst_FacturaImpuesto.Add(FacturaImpuesto)
                                    End If
                                End If
                            Next
                        End If
                    End If

                    ' Retention payments are cleared alongside the tax rows on every full
                    ' recalculation.
                    factura.lst_PagoRetencion.Clear()
                    If cfg_Configuracion.Param_ES_AGENTE_DE_RETENCION Then
                        Dim lstRetenciones As List(Of percepcion) = modEntities.ClsEnumerados.Instancia.lstPercepciones
                        Dim perc As List(Of percepcion) = lstRetenciones.FindAll(AddressOf factura.soloRetencionesActivas)

                        If perc IsNot Nothing AndAlso perc.Any Then
                            Dim calculoFinal As Decimal = 0
                            For Each p In perc
                                ' Retentions have no province filter, and the sum runs over all
                                ' lines without checking EstadoFila. The province is only stored
                                ' on the row.
                                calculoFinal = p.Impuesto.valor * factura.lst_FacturaLinea.Sum(Function(x) ((x.v_PrecioSinIva * x.cantidad) - x.v_BonificacionSinIva) / 100)
                                calculoFinal = Math.Round(calculoFinal, 2)

                                FacturaImpuesto = New factura_impuesto
                                FacturaImpuesto.impuesto_id = p.impuesto_id
                                FacturaImpuesto.importe = calculoFinal
                                FacturaImpuesto.vAdicPorcentaje = p.Impuesto.valor
                                FacturaImpuesto.vAdicProvinciaId = p.provincia_id
                                If FacturaImpuesto.importe <> 0 Then
                                    factura.lst_FacturaImpuesto.Add(FacturaImpuesto)
                                End If
                            Next
                        End If
                    End If
                End If
            Else
                ' On credit notes, rows are recomputed only from those already in the list, so an
                ' empty list stays empty.
                If factura.lst_FacturaImpuesto.Any Then
                    If soloPersistir Then
                        For Each fimp In factura.lst_FacturaImpuesto
                            If fimp.EstadoFila = "D" Then
                                fimp.factura_id = 0
                                fimp.Delete(Me.getConn, Me.gettrn)
                            Else
                                fimp.factura_id = factura.id
                                If cfg_Configuracion.Param_ES_AGENTE_DE_RETENCION Then fimp.nro_comprobante = "PA-" + FuncUtiles.CerosAIzq(FacturaImpuesto.ReturnLastNroFacturaImpuesto, 8, 0, True)
                                fimp.InsertUpdate(Me.getConn, Me.gettrn)
                            End If
                        Next
                    Else
                        If cfg_Configuracion.Param_ES_AGENTE_DE_PERCEPCION Then
                            Dim lstVieja As New List(Of factura_impuesto)
                            ' Rows are cloned first because the list is cleared before the rebuild
                            ' reads them.
                            For Each fimp In factura.lst_FacturaImpuesto
                                lstVieja.Add(fimp.Clone)
                            Next
                            factura.lst_FacturaImpuesto.Clear()
                            For Each viejo In lstVieja
                                FacturaImpuesto = New factura_impuesto
                                FacturaImpuesto.impuesto_id = viejo.impuesto_id
                                ' Copying the adicionales first means the values set below are
                                ' applied on top of the cloned set.
                                FacturaImpuesto.adicionales = viejo.adicionales  'al hacer esto se mantiene el codigo de regimen de percepcion

                                Dim calculoFinal As Decimal = 0
                                ' Uses the percentage and rubro stored on the old row, not the
                                ' current configuration. Every old row is rebuilt this way,
                                ' including retention rows.
                                If viejo.vAdicRubroId > 0 Then
                                    Dim subTotal As Decimal = factura.lst_FacturaLinea.FindAll(Function(l) l.vEsEnPercepFactCompra(viejo)) _
                                                                                      .Sum(Function(l) (l.v_PrecioSinIva * l.cantidad) - l.v_BonificacionSinIva)
                                    calculoFinal = (viejo.vAdicPorcentaje * subTotal) / 100
                                    calculoFinal = Math.Round(calculoFinal, 2)
                                Else
                                    calculoFinal = Math.Round(viejo.vAdicPorcentaje * factura.lst_FacturaLinea.Sum(Function(x) ((x.v_PrecioSinIva * x.cantidad) - x.v_BonificacionSinIva) / 100), 2)
                                End If

                                FacturaImpuesto.importe = calculoFinal
                                ' The recomputed amount is also stored in the financed-amount
                                ' adicional.
                                FacturaImpuesto.setAdicional(factura_impuesto.vNombreAdicImporteFinanciado, calculoFinal)
                                FacturaImpuesto.vAdicPorcentaje = viejo.vAdicPorcentaje
                                FacturaImpuesto.vAdicRubroId = viejo.vAdicRubroId

                                FacturaImpuesto.factura_id = 0

                                ' A row that computes to zero is dropped from the list, so a later
                                ' call no longer sees it.
                                If FacturaImpuesto.importe <> 0 Then
                                    factura.lst_FacturaImpuesto.Add(FacturaImpuesto)
                                End If
                            Next
                        End If
                        ' Works on whatever the list holds at this point. Rows of active
                        ' perceptions rebuilt by the perception block above are kept as they are.
                        ' The rate comes from the current Impuesto.valor, not from the stored
                        ' percentage.
                        If cfg_Configuracion.Param_ES_AGENTE_DE_RETENCION Then
                            Dim lstVieja As New List(Of factura_impuesto)
                            For Each fimp In factura.lst_FacturaImpuesto
                                lstVieja.Add(fimp.Clone)
                            Next
                            factura.lst_FacturaImpuesto.Clear()
                            Dim calculoFinal As Decimal = 0
                            For Each viejo In lstVieja
                                ' Rows whose tax matches a currently active perception are kept
                                ' untouched. Every other row is rebuilt below without copying its
                                ' adicionales.
                                If cfg_Configuracion.Param_ES_AGENTE_DE_PERCEPCION AndAlso modEntities.ClsEnumerados.Instancia.lstPercepciones.FindAll(AddressOf factura.soloPercepcionesActivas).Exists(Function(p) p.impuesto_id = viejo.impuesto_id) Then
                                    factura.lst_FacturaImpuesto.Add(viejo)
                                    Continue For
                                End If
                                'la provincia sólo existe en el caso de las retenciones.
                                calculoFinal = viejo.Impuesto.valor * factura.lst_FacturaLinea.Sum(Function(x) ((x.v_PrecioSinIva * x.cantidad) - x.v_BonificacionSinIva) / 100)
                                calculoFinal = Math.Round(calculoFinal, 2)

                                FacturaImpuesto = New factura_impuesto
                                FacturaImpuesto.impuesto_id = viejo.impuesto_id
                                FacturaImpuesto.importe = calculoFinal
                                FacturaImpuesto.vAdicPorcentaje = viejo.Impuesto.valor
                                FacturaImpuesto.vAdicProvinciaId = viejo.vAdicProvinciaId
                                If FacturaImpuesto.importe <> 0 Then
                                    factura.lst_FacturaImpuesto.Add(FacturaImpuesto)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Else
            ' Tax rows are cleared whenever the invoice type or the agent configuration does not
            ' call for them.
            factura.lst_FacturaImpuesto.Clear()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Inserts a movement for the cheque under the session's branch and the "RECHAZADO AL
    ''' CLIENTE"/"EGRESO" state, stamped with ClsMain.FechaHora. It then hands that inserted
    ''' movement and the class's Cliente to the accounting step.
    ''' </summary>
    Public Sub EntregarChequeRechazado(c As cheque)
        Dim chM As New cheque_movimiento
        With chM
            .cheque_id = c.id
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .movimiento_estado_id = movimiento_estado.getIdEstado("RECHAZADO AL CLIENTE", "EGRESO")
            .fechahora = ClsMain.FechaHora
            .Insert(Me.getConn, Me.gettrn)
        End With

        Dim vc As New ClsVentaContable
        ' Runs after the movement has been inserted, so the accounting step receives a movement
        ' that has already been written.
        vc.EntregarChequeContable(chM, Me.Cliente)
    End Sub


End Class
