' Recomputes how promotion discounts are spread over the other lines of an invoice or credit note,
' rebuilds or saves the invoice's perception and retention tax rows, and records a rejected cheque
' being returned to the customer. DistribuirPromocionEnLineas writes each regular line's share of
' every promotion into a per-promotion additional on that line. PersistirRedistribucionPromocion
' runs it and then updates the lines through the shared connection and transaction.
' ActualizarPromocionFactura reworks those shares for credit notes, weighing lines against the
' credited invoice held in FacturaDeNota. RecalcularImpuestos rebuilds lst_FacturaImpuesto in
' memory, and a later call with soloPersistir saves or deletes those rows, so the rebuild must
' come first. Option Compare Text makes the = string checks here, such as row state "D" and the
' invoice types, case-insensitive.
Option Compare Text

Imports MySql.Data.MySqlClient
Imports modEntities
Imports System.Linq
Imports modFunciones
Imports Newtonsoft.Json
Imports System.Data
Imports System.Math
Imports System.Drawing.Printing
Imports Telerik.WinControls
Imports Telerik.WinControls.Enumerations
Imports Telerik.WinControls.UI

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Acts only when the first line's invoice is a credit note; each live promotion line gets its
    ''' bonificacion rebuilt as the sum of the shares it assigns to the live regular lines.
    ''' </summary>
    Public Sub ActualizarPromocionFactura(ByVal lstFL As List(Of factura_linea))
        '######################################################################################################
        'SOLO APLICA A NOTAS DE CREDITO
        '######################################################################################################
        If Not lstFL Is Nothing AndAlso lstFL.Count <> 0 AndAlso lstFL.First.Factura.tipo_factura = "NOTA DE CREDITO" Then
            Dim lstFLPromocion = lstFL.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.vEsLineaPromocion)
            ' Weighting base for the proportional case: the subtotal of the credited invoice's
            ' live non-advance lines, not the note's own lines.
            Dim importeTotalFacturaNC = FacturaDeNota.lst_FacturaLinea.FindAll(AddressOf FacturaNotaCreditoNOEsAnticipo).Sum(Function(x) x.v_Subtotal)
            For Each fl_p In lstFLPromocion
                'Recupera las lineas que NO son promocion, ni anticipos usados
                Dim lstLinea = lstFL.FindAll(Function(x) x.EstadoFila <> "D" And x.vEsLineaPromocion = False).ToList
                ' Reset so the += below accumulates only this pass's shares.
                fl_p.bonificacion = 0
                'Calcular el nuevo importe de retorno del bono
                For Each fl In lstLinea
                    Dim promoc_original = fl.vAdicPromocionFactura(CDec(fl_p.promocion_linea_id))
                    Dim porcentajeSobreTotal As Decimal
                    ' The Original slot is written only while it is still zero, so it keeps the
                    ' first non-zero share seen for this promotion even after a later step
                    ' overwrites the current share.
                    If promoc_original <> 0 And fl.vAdicPromocionFacturaOriginal(CDec(fl_p.promocion_linea_id)) = 0 Then
                        fl.vAdicPromocionFacturaOriginal(CDec(fl_p.promocion_linea_id)) = promoc_original
                    End If
                    'Recalcular el bono que estaba asociado a las lineas actuales
                    Dim promoLineaBono As Decimal = 0
                    ' When the promotion does not remove the deposit and nothing has been taken
                    ' off it, each line gets back its original share unchanged.
                    If fl_p.Promocion_linea.vQuitaSeniaNCAdic = False AndAlso fl_p.vPromoQuitadaEnNCAdic = 0 Then
                        'FL_p.vPromoQuitadaEnNCAdic es el importeTotalFacturaNC mayor al valor de seña
                        'porque si es menor la seña sobre quedo contemplada en la linea de promocion
                        'y no se proporciona
                        promoLineaBono = fl.vAdicPromocionFacturaOriginal(CDec(fl_p.promocion_linea_id))
                    Else
                        ' In the proportional case, lines whose service is of type SENIA take no
                        ' share.
                        If fl.servicio_id > 0 AndAlso fl.Servicio.vEsTipo("SENIA") Then
                            promoLineaBono = 0
                        Else
                            If fl.vAdicImporteOriginal <> 0 Then
                                ' Example: a line with original amount 300 over a base of 1000
                                ' weighs 0.3.
                                porcentajeSobreTotal = fl.vAdicImporteOriginal / importeTotalFacturaNC
                            Else
                                ' Without a recorded original amount the current subtotal is used,
                                ' with its sign flipped.
                                porcentajeSobreTotal = (fl.v_Subtotal / importeTotalFacturaNC) * -1
                            End If
                            ' Example: weight 0.3, promotion original 200 and 50 already taken off
                            ' gives 0.3 * 150 = 45.
                            promoLineaBono = porcentajeSobreTotal * (fl_p.vAdicImporteOriginal - fl_p.vPromoQuitadaEnNCAdic)
                        End If
                    End If
                    ' The recomputed share replaces the line's current value for this promotion
                    ' and adds into the promotion's total.
                    fl.vAdicPromocionFactura(CDec(fl_p.promocion_linea_id)) = promoLineaBono
                    fl_p.bonificacion += promoLineaBono
                Next
                ' Rounded to cents away from zero; a promotion whose shares total less than half a
                ' cent is marked deleted.
                If Math.Round(fl_p.bonificacion, 2, MidpointRounding.AwayFromZero) = 0 Then
                    fl_p.EstadoFila = "D"
                End If
            Next
        End If
    End Sub

    ''' <summary>The IVA of a general promotion line: on a conciliado invoice that of the live line with the largest
    ''' subtotal, so the discount takes off its IVA too; 0 otherwise.</summary>
    Public Function IvaPromocionGeneral() As Decimal
        If Not Factura.conciliado Then Return 0
        ' With no live line of positive subtotal FirstOrDefault yields 0; on equal subtotals the
        ' earlier line in list order wins, as OrderByDescending is stable.
        Return Factura.lst_FacturaLinea.Where(Function(x) x.EstadoFila <> "D" AndAlso x.v_Subtotal > 0).OrderByDescending(Function(x) x.v_Subtotal).Select(Function(x) x.iva).FirstOrDefault
    End Function

    ''' <summary>
    ''' Splits each live promotion line's subtotal among live lines that are neither promotions nor
    ''' used advances, storing each share under the promotion prefix plus promotion_linea_id. Shares
    ''' are zeroed first, so repeated calls give the same result instead of adding up.
    ''' </summary>
    Public Sub DistribuirPromocionEnLineas(ByVal lstFL As List(Of factura_linea))

        ' Null or empty input leaves everything unchanged.
        If lstFL Is Nothing OrElse lstFL.Count = 0 Then
            Return
        End If

        Dim esNC = lstFL.First.Factura.tipo_factura = "NOTA DE CREDITO"
        'Determinar el monto de bonificacion 
        Dim lstFLPromocion = lstFL.FindAll(Function(x) x.EstadoFila <> "D" And x.vEsLineaPromocion)
        'Recupera las lineas que NO son promocion, ni anticipos usados
        Dim lstLinea = lstFL.FindAll(Function(x) x.EstadoFila <> "D" And x.vEsLineaPromocion = False And x.vEsAnticipoUtilizado = False).ToList
        ' Denominator for promotions not tied to a product.
        Dim importeTotalFactura = lstLinea.Sum(Function(x) x.v_Subtotal)

        'Limpiar la bonificacion previo recalculo
        For Each fl In lstLinea
            ' Names are lowered before StartsWith because Option Compare Text does not affect
            ' String.StartsWith; shares of promotions no longer present are zeroed as well.
            For Each adic In fl.vLstNombresAdicionales.FindAll(Function(x) x.ToLower.StartsWith(factura_linea.vNombreAdicPromocionFactura))
                fl.setAdicional(adic, 0)
            Next
        Next

        'Calcular el nuevo importe de retorno del bono
        For Each fl_p In lstFLPromocion

            'Recalcular el bono que estaba asociado a las lineas actuales
            Dim porcentajeSobreTotal As Decimal
            For Each fl In lstLinea.Where(
                    Function(x)
                        ' A promotion with vAdicProductoIDPromocion above 0 goes only to lines of
                        ' that product; with 0 it goes to every regular line.
                        Return (fl_p.vAdicProductoIDPromocion > 0 AndAlso x.producto_id = fl_p.vAdicProductoIDPromocion) OrElse fl_p.vAdicProductoIDPromocion = 0
                    End Function).ToList
                porcentajeSobreTotal = 0
                If fl_p.vAdicProductoIDPromocion > 0 Then
                    ' Base for a product promotion: the summed subtotal of that product's lines.
                    Dim SumTotalLineaProductoID = lstLinea.FindAll(
                        Function(x)
                            Return (x.producto_id = fl_p.vAdicProductoIDPromocion)
                        End Function).Sum(Function(x) x.v_Subtotal)
                    If SumTotalLineaProductoID <> 0 Then
                        ' Example: product lines of 600 and 400 take 0.6 and 0.4 of the promotion.
                        porcentajeSobreTotal = fl.v_Subtotal / SumTotalLineaProductoID
                    End If
                ElseIf importeTotalFactura <> 0 Then
                    ' A zero base leaves the weight at 0, so no share is assigned and no division
                    ' by zero occurs.
                    porcentajeSobreTotal = fl.v_Subtotal / importeTotalFactura
                End If
                ' Example: promotion subtotal -100 and weight 0.25 gives -25.0000; Math.Round on
                ' Decimal with digits rounds half to even.
                Dim promoLineaBono As Decimal = Math.Round(fl_p.v_Subtotal * porcentajeSobreTotal, 4)
                If esNC Then
                    ' On credit notes the share is stored as a positive amount.
                    promoLineaBono = Math.Abs(promoLineaBono)
                End If
                ' Added to the value already stored, so promotion lines sharing a
                ' promotion_linea_id accumulate into one additional; missing or non-numeric text
                ' counts as 0.
                Dim valorActualPromocion As String = fl.getAdicional(factura_linea.vNombreAdicPromocionFactura & fl_p.promocion_linea_id)
                Dim valorActualPromocion_f As Decimal = 0
                If IsNumeric(valorActualPromocion) Then
                    valorActualPromocion_f = CDec(valorActualPromocion)
                End If
                fl.setAdicional(factura_linea.vNombreAdicPromocionFactura & fl_p.promocion_linea_id, valorActualPromocion_f + promoLineaBono)
            Next
        Next
    End Sub

    Public Sub PersistirRedistribucionPromocion(ByRef fac As factura)

        ' Shares are computed in memory first, then every line of fac, deleted ones included, is
        ' written through getConn and getTrn.
        DistribuirPromocionEnLineas(fac.lst_FacturaLinea)

        For Each fl In fac.lst_FacturaLinea
            fl.Update(getConn, getTrn)
        Next
    End Sub

    Public Sub RecalcularImpuestos(ByVal factura As factura,
                                   Optional ByVal soloPersistir As Boolean = False)
        Dim facReferenciada As factura
        ' An alias of the argument, not a copy: all changes land on the caller's factura.
        facReferenciada = factura
        ' Taxes apply only when the business is a perception or retention agent and the invoice
        ' letter is A or M; otherwise the final branch empties the tax list.
        If (cfg_Configuracion.Param_ES_AGENTE_DE_PERCEPCION OrElse cfg_Configuracion.Param_ES_AGENTE_DE_RETENCION) AndAlso (facReferenciada.tipo = "A" OrElse facReferenciada.tipo = "M") Then
            If facReferenciada.tipo_factura <> "NOTA DE CREDITO" Then
                If soloPersistir Then
                    'Actualiza los impuestos
                    For Each facImp In facReferenciada.lst_FacturaImpuesto
                        ' Rows marked deleted get factura_id 0 and are deleted; the rest are tied
                        ' to this invoice's id and inserted or updated.
                        If facImp.EstadoFila = "D" Then
                            facImp.factura_id = 0
                            facImp.Delete(getConn, getTrn)
                        Else
                            facImp.factura_id = facReferenciada.id
                            If cfg_Configuracion.Param_ES_AGENTE_DE_RETENCION Then
                                ' For a retention agent each saved row gets a number of "PA-" plus
                                ' the value from ReturnLastNroFacturaImpuesto passed through
                                ' CerosAIzq with width 8.
                                facImp.nro_comprobante = "PA-" & (FuncUtiles.CerosAIzq(FacturaImpuesto.ReturnLastNroFacturaImpuesto, 8, 0, True))
                            End If
                            facImp.InsertUpdate(getConn, getTrn)
                        End If
                    Next
                Else
                    ' Rebuild mode starts from an empty list; rows dropped here are only removed
                    ' from memory, not from the database.
                    facReferenciada.lst_FacturaImpuesto.Clear()
                    If cfg_Configuracion.Param_ES_AGENTE_DE_PERCEPCION Then
                        Dim tmpLstPercepcion = modEntities.ClsEnumerados.Instancia.lstPercepciones.FindAll(
                        Function(x)
                            ' On an "FA" invoice the rows with vPaNoFacturada False apply; on any
                            ' other type those with True. The retention block uses the same
                            ' filter.
                            Return (facReferenciada.tipo_factura = "FA" AndAlso x.vPaNoFacturada = False) OrElse (facReferenciada.tipo_factura <> "FA" AndAlso x.vPaNoFacturada = True)
                        End Function)
                        If Not tmpLstPercepcion Is Nothing AndAlso tmpLstPercepcion.Any Then
                            Dim tmpImporte As Decimal = 0
                            For Each percep In tmpLstPercepcion
                                tmpImporte = 0
                                Dim incluyeProvincia As Boolean
                                ' A provincia_id of 0 applies everywhere; otherwise only when it
                                ' matches the province of the customer's locality.
                                If percep.provincia_id <> 0 Then
                                    If percep.provincia_id = facReferenciada.Entidad.Localidad.provincia_id Then
                                        incluyeProvincia = True
                                    Else
                                        incluyeProvincia = False
                                    End If
                                Else
                                    incluyeProvincia = True
                                End If

                                If incluyeProvincia = True Then
                                    If percep.rubro_id > 0 Then
                                        Dim tmpLstLinea = facReferenciada.lst_FacturaLinea.FindAll(Function(l) l.producto.rubro_id = percep.rubro_id)
                                        ' Base is price without IVA times quantity less the
                                        ' discount without IVA, summed over lines whose product is
                                        ' in that rubro.
                                        Dim tmpBaseImponible = tmpLstLinea.Sum(Function(l) (l.v_PrecioSinIva * l.cantidad) - l.v_BonificacionSinIva)
                                        ' Example: a rate of 3 on a base of 1000 gives 30.00.
                                        tmpImporte = Math.Round((percep.Impuesto.valor * tmpBaseImponible) / 100, 2)
                                    Else
                                        Dim tmpValor = percep.Impuesto.valor
                                        ' Without a rubro all lines count; dividing each line by
                                        ' 100 before summing gives the same percentage as dividing
                                        ' the total.
                                        tmpImporte = Math.Round(tmpValor * facReferenciada.lst_FacturaLinea.Sum(Function(x) (x.v_PrecioSinIva * x.cantidad - x.v_BonificacionSinIva) / 100), 2)
                                    End If
                                End If
                                ' A new row is built even when the province is excluded, but its
                                ' amount then stays 0 and the check below drops it.
                                FacturaImpuesto = New factura_impuesto
                                FacturaImpuesto.impuesto_id = percep.impuesto_id
                                FacturaImpuesto.importe = tmpImporte
                                FacturaImpuesto.vAdicPorcentaje = percep.Impuesto.valor
                                FacturaImpuesto.vAdicRubroId = percep.rubro_id
                                ' Zero-amount rows are not added to the list.
                                If FacturaImpuesto.importe <> 0 Then
                                    facReferenciada.lst_FacturaImpuesto.Add(FacturaImpuesto)
                                End If
                            Next
                        End If
                    End If
                    ' Retention payments are cleared here and not refilled by this method.
                    facReferenciada.lst_PagoRetencion.Clear()
                    If cfg_Configuracion.Param_ES_AGENTE_DE_RETENCION Then
                        'En BASE A LA TABLA PERCEPCION: 
                        'ESTA DEBE ESTAR CONFIGURADA PARA MANEJAR LOS IMPUESTOS DE RETENCION

                        Dim tmpLstRetencion = modEntities.ClsEnumerados.Instancia.lstPercepciones.FindAll(
                        Function(x)
                            Return (facReferenciada.tipo_factura = "FA" AndAlso x.vPaNoFacturada = False) OrElse (facReferenciada.tipo_factura <> "FA" AndAlso x.vPaNoFacturada = True)
                        End Function)
                        'Maneja la transformacion de retenciones sobre las percepciones cargadas
                        If Not tmpLstRetencion Is Nothing AndAlso tmpLstRetencion.Any Then
                            Dim tmpImporte As Decimal = 0
                            For Each ret In tmpLstRetencion
                                ' Retention base is the whole invoice with no rubro or province
                                ' filter; the province is only recorded on the row.
                                Dim importeImponible = facReferenciada.lst_FacturaLinea.Sum(Function(x) (x.v_PrecioSinIva * x.cantidad - x.v_BonificacionSinIva) / 100)
                                tmpImporte = Math.Round(ret.Impuesto.valor * importeImponible, 2)
                                'este es el importe que se debe pagar.

                                FacturaImpuesto = New factura_impuesto
                                FacturaImpuesto.impuesto_id = ret.impuesto_id
                                FacturaImpuesto.importe = tmpImporte
                                FacturaImpuesto.vAdicPorcentaje = ret.Impuesto.valor
                                FacturaImpuesto.vAdicProvinciaId = ret.provincia_id

                                If FacturaImpuesto.importe <> 0 Then
                                    facReferenciada.lst_FacturaImpuesto.Add(FacturaImpuesto)
                                End If
                            Next
                        End If
                    End If
                End If
            Else
                ' For a credit note, work happens only when tax rows are already present, such as
                ' those carried from the credited invoice.
                If facReferenciada.lst_FacturaImpuesto.Any Then
                    If soloPersistir Then
                        ' Same save logic as the invoice branch above.
                        For Each facImp In facReferenciada.lst_FacturaImpuesto
                            If facImp.EstadoFila = "D" Then
                                facImp.factura_id = 0
                                facImp.Delete(getConn, getTrn)
                            Else
                                facImp.factura_id = facReferenciada.id
                                If cfg_Configuracion.Param_ES_AGENTE_DE_RETENCION Then
                                    facImp.nro_comprobante = "PA-" & (FuncUtiles.CerosAIzq(FacturaImpuesto.ReturnLastNroFacturaImpuesto, 8, 0, True))
                                End If
                                facImp.InsertUpdate(getConn, getTrn)
                            End If
                        Next
                    Else
                        'la generacion de la NOTA DE CREDITO que reversa toda la factura, debe
                        'persisitir las percepciones no prorrateadas
                        If cfg_Configuracion.Param_ES_AGENTE_DE_PERCEPCION Then
                            'recupera los impuestos actuales de la factura para guardar
                            'los impuestos no prorrateados, cuando el cliente cambio
                            Dim lstFacImpuesto_nonProrate As New List(Of factura_impuesto)
                            ' Clones keep the old values after the Clear below empties the list.
                            For Each _fi In facReferenciada.lst_FacturaImpuesto
                                Dim _Fii = _fi.Clone
                                lstFacImpuesto_nonProrate.Add(_Fii)
                            Next
                            facReferenciada.lst_FacturaImpuesto.Clear()

                            ' Each previous row is recomputed against this note's lines from the
                            ' percentage and rubro it stored, not from the current catalogue rate.
                            For Each percep In lstFacImpuesto_nonProrate
                                FacturaImpuesto = New factura_impuesto
                                FacturaImpuesto.impuesto_id = percep.impuesto_id
                                ' Additionals are copied before the amount is written, so the
                                ' financed-amount entry set below is the one kept.
                                FacturaImpuesto.adicionales = percep.adicionales
                                Dim tmpImporte As Decimal = 0
                                If percep.vAdicRubroId > 0 Then
                                    Dim tmpLstLinea = facReferenciada.lst_FacturaLinea.FindAll(Function(l) l.producto.rubro_id = percep.vAdicRubroId)
                                    Dim tmpBaseImponible = tmpLstLinea.Sum(Function(l) (l.v_PrecioSinIva * l.cantidad) - l.v_BonificacionSinIva)
                                    tmpImporte = Math.Round((percep.vAdicPorcentaje * tmpBaseImponible) / 100, 2)
                                Else
                                    Dim tmpValor = percep.vAdicPorcentaje
                                    tmpImporte = Math.Round(tmpValor * facReferenciada.lst_FacturaLinea.Sum(Function(x) (x.v_PrecioSinIva * x.cantidad - x.v_BonificacionSinIva) / 100), 2)
                                End If

                                FacturaImpuesto.importe = tmpImporte
                                ' The recomputed amount is also stored under the additional named
                                ' by vNombreAdicImporteFinanciado.
                                FacturaImpuesto.setAdicional(factura_impuesto.vNombreAdicImporteFinanciado, tmpImporte)
                                FacturaImpuesto.vAdicPorcentaje = percep.vAdicPorcentaje
                                FacturaImpuesto.vAdicRubroId = percep.vAdicRubroId
                                ' Left at 0 so the save pass ties it to the invoice id.
                                FacturaImpuesto.factura_id = 0

                                If FacturaImpuesto.importe <> 0 Then
                                    facReferenciada.lst_FacturaImpuesto.Add(FacturaImpuesto)
                                End If
                            Next
                        End If

                        If cfg_Configuracion.Param_ES_AGENTE_DE_RETENCION Then
                            'Maneja la transformacion de retenciones sobre las percepciones cargadas
                            'Recupera los impuestos actuales de la factura para guardar
                            'los impuestos no prorrateados, cuando el cliente cambio
                            Dim lstFacImpuesto_nonProrate As New List(Of factura_impuesto)
                            ' With both agent flags on, this clones the list the perception block
                            ' just rebuilt.
                            For Each _fi In facReferenciada.lst_FacturaImpuesto
                                Dim _Fii = _fi.Clone
                                lstFacImpuesto_nonProrate.Add(_Fii)
                            Next
                            facReferenciada.lst_FacturaImpuesto.Clear()

                            Dim tmpImporte As Decimal = 0
                            For Each ret In lstFacImpuesto_nonProrate
                                Dim importeImponible = facReferenciada.lst_FacturaLinea.Sum(Function(x) (x.v_PrecioSinIva * x.cantidad - x.v_BonificacionSinIva) / 100)
                                ' The rate here comes from the row's Impuesto.valor, and the
                                ' province is carried over from the previous row.
                                tmpImporte = Math.Round(ret.Impuesto.valor * importeImponible, 2)
                                FacturaImpuesto = New factura_impuesto
                                FacturaImpuesto.impuesto_id = ret.impuesto_id
                                FacturaImpuesto.importe = tmpImporte
                                FacturaImpuesto.vAdicPorcentaje = ret.Impuesto.valor
                                FacturaImpuesto.vAdicProvinciaId = ret.vAdicProvinciaId

                                If FacturaImpuesto.importe <> 0 Then
                                    facReferenciada.lst_FacturaImpuesto.Add(FacturaImpuesto)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Else
            ' Not an agent, or an invoice letter other than A or M: no tax rows are kept.
            facReferenciada.lst_FacturaImpuesto.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Records an egress movement in state "RECHAZADO AL CLIENTE" for the cheque at the session's
    ''' branch, inserting it first because the accounting step then receives that movement together
    ''' with this class's Cliente.
    ''' </summary>
    Public Sub EntregarChequeRechazado(ByVal c As cheque)
        Dim cheqMov As New modEntities.cheque_movimiento
        cheqMov.cheque_id = c.id
        cheqMov.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
        cheqMov.movimiento_estado_id = modEntities.movimiento_estado.getIdEstado("RECHAZADO AL CLIENTE", "EGRESO")
        cheqMov.fechahora = ClsMain.FechaHora
        cheqMov.Insert(getConn, getTrn)
        Dim ctbVta As New ClsVentaContable
        ctbVta.EntregarChequeContable(cheqMov, Me.Cliente)
    End Sub

    ''' <summary>Lines of the credited invoice that count for its promotions: not deleted and not an advance.</summary>
    Private Function FacturaNotaCreditoNOEsAnticipo(fl As factura_linea) As Boolean
        Return fl.EstadoFila <> "D" AndAlso Not fl.vEsAnticipoUtilizado
    End Function

End Class
