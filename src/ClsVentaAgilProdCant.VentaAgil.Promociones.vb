' Applies and refreshes promotions on the invoice lines held in Factura.lst_FacturaLinea, editing
' that shared list in place and marking dropped lines with EstadoFila "D" instead of removing
' them. AgregarPromocionAutomaticaVB merges matching lines, looks up the first applicable
' promotion for the merged quantity, sizes the bonus through CantidadAgregar and then creates,
' updates or withdraws the promotion line. ActPromocionesFact can first run the web recalculation,
' then recomputes the bonus of every non-automatic promotion line. ClasificarLineasPromoWeb sorts
' the non-deleted lines into manual lines and bonus groups, and FirmaPromosWeb turns that result
' into a delimited string. Option Compare Text makes literal comparisons such as "PORCENTAJE" or
' "D" case-insensitive.
Option Compare Text

Imports modEntities
Imports System.Text

Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain

    Private Sub AgregarPromocionAutomaticaVB(ByVal fl As factura_linea)
        If fl Is Nothing Then Return
        ' Collects every line that matches fl on product, price, deposit, bonus, unit and affected
        ' unit, so repeated entries of one product are treated as a single quantity.
        Dim flList = Factura.lst_FacturaLinea.FindAll(Function(x) x.producto_id = fl.producto_id AndAlso
                                                               x.precio = fl.precio AndAlso
                                                               x.v_deposito_id = fl.v_deposito_id AndAlso
                                                               x.bonificacion = fl.bonificacion AndAlso
                                                               x.unidad_id = fl.unidad_id AndAlso
                                                               x.producto_unidad_afectada_id = fl.producto_unidad_afectada_id).ToList
        ' For example, matching lines of 3 and 2 give a total of 5. An empty match gives 0.
        Dim cantSumada As Decimal = flList.Select(Function(x) x.cantidad).Sum
        ' From here on fl is the first matching line, which may not be the object that was passed
        ' in.
        If flList IsNot Nothing AndAlso flList.Any Then fl = flList.First


        ' With no matching line the total is 0, so it falls back to the line's own quantity.
        ' Exchange lines keep 0.
        If cantSumada = 0 And Not fl.vEsCambio Then
            cantSumada = fl.cantidad
        End If

        ' Asks for promotions scoped to the whole invoice or to an invoice line, filtered by
        ' product, the client's first category, price list, summed quantity and entity.
        Dim lineasPromo = promocion_linea.getLstPromocionLinea(String.Join(",", {"FACTURA CLIENTE", "FACTURA LINEA CLIENTE"}.ToList), fl.vProducto, Factura.Entidad.Cliente.vPrimerCliCategoria.cliente_categoria_id, fl.vAdicListaPrecioId, cantSumada, Nothing, "", Factura.entidad_id)

        ' This is the existing promotion line for the same product, found whatever its bonus is.
        ' It is the one that gets updated or withdrawn.
        Dim flPromoPrincipal = Factura.lst_FacturaLinea.Find(Function(x) x.producto_id = fl.producto_id AndAlso
                                                                         x.precio = fl.precio AndAlso
                                                                         x.v_deposito_id = fl.v_deposito_id AndAlso
                                                                         x.promocion_linea_id > 0 AndAlso
                                                                         x.unidad_id = fl.unidad_id AndAlso
                                                                         x.producto_unidad_afectada_id = fl.producto_unidad_afectada_id)

        Dim flPromoNoAutomatica = Factura.lst_FacturaLinea.Find(Function(x) x.producto_id = fl.producto_id AndAlso
                                 x.precio = fl.precio AndAlso
                                 x.v_deposito_id = fl.v_deposito_id AndAlso
                                 x.promocion_linea_id > 0 AndAlso
                                 (x.bonificacion = fl.bonificacion OrElse x.bonificacion <> 0) AndAlso
                                 x.unidad_id = fl.unidad_id AndAlso
                                 x.producto_unidad_afectada_id = fl.producto_unidad_afectada_id)

        'Todo lo necesario para poder determinar si no se muestra mas la promocion es promocionSinAplicar
        Dim promocionSinAplicar As Boolean = False

        ' Only the first returned promotion is used. A QUITAR_PROMO value on the line suppresses
        ' promotions entirely.
        If lineasPromo.Count > 0 AndAlso fl.getAdicional("QUITAR_PROMO") = "" Then

            Dim pl = lineasPromo.First
            'Determinar la cantidad a agregar
            Dim cantBonif As Decimal = CantidadAgregar(pl, cantSumada)
            ' The quantity left at full price. For example, a total of 7 with 2 bonus units leaves
            ' 5.
            Dim CantAfec As Decimal = cantSumada - cantBonif

            ' Whole-invoice promotions leave the full quantity on the product line.
            If pl.vAplicableA("FACTURA CLIENTE") Then
                CantAfec = cantSumada
            End If

            Dim descripcion As String = fl.vDescripcionOriginal

            If cantBonif <> 0 Then
                If flPromoPrincipal Is Nothing Then
                    ' When every unit is bonus, fl itself becomes the promotion line. Otherwise a
                    ' clone becomes the promotion line and fl keeps only the charged units.
                    If CantAfec = 0 Then
                        flPromoPrincipal = fl
                    Else
                        flPromoPrincipal = fl.Clone
                        fl.cantidad = CantAfec
                        Factura.lst_FacturaLinea.Add(flPromoPrincipal)
                    End If
                    ' The other matching lines were already counted in cantSumada.
                    For Each otra In flList
                        If otra IsNot fl Then
                            otra.cantidad = 0
                            otra.EstadoFila = "D"
                        End If
                    Next
                End If
                ' Overwrites the clone's copied quantity with the bonus quantity.
                flPromoPrincipal.cantidad = cantBonif
                flPromoPrincipal.descripcion = String.Format("{0} {1}", pl.descripcion, fl.vDescripcionResguardo)
                flPromoPrincipal.Promocion_linea = pl
                flPromoPrincipal.promocion_linea_id = pl.id
                flPromoPrincipal.vAdicProductoIDPromocion = pl.producto_id
                ' Percentage bonus is price × units × rate / 100. For example, 100 × 2 × 10 / 100
                ' = 20. The other branch gives a fixed amount per unit, so 15 × 2 = 30.
                If pl.tipo = "PORCENTAJE" Then
                    flPromoPrincipal.bonificacion = ((fl.precio * cantBonif) * pl.descuento) / 100
                    If pl.vAplicableA("FACTURA CLIENTE") Then
                        flPromoPrincipal.vAdicPorcPromocion = pl.descuento
                    End If
                Else
                    flPromoPrincipal.bonificacion = pl.descuento * cantBonif
                    flPromoPrincipal.setAdicional(factura_linea.vNombreAdicPorcPromocion, 0)
                End If

                ' A whole-invoice promotion line carries no price of its own, only the bonus.
                If pl.vAplicableA("FACTURA CLIENTE") Then
                    flPromoPrincipal.precio = 0
                End If

            Else
                promocionSinAplicar = True
            End If

        Else
            promocionSinAplicar = True
        End If

        ' Reached when no promotion applies or the bonus quantity is 0. A line that carries an
        ' automatic promotion itself is turned back into a plain line. Otherwise the separate
        ' promotion line is marked deleted.
        If promocionSinAplicar Then 'Cambio de cantidades, no se muestra mas la promocion para esa cantidad, el producto sigue
            If fl.promocion_linea_id > 0 AndAlso fl.Promocion_linea.vAutomaticaAdic Then
                fl.bonificacion = 0
                fl.promocion_linea_id = 0
                fl.Promocion_linea = Nothing
                fl.vAdicProductoIDPromocion = 0
                fl.descripcion = fl.vDescripcionResguardo
            Else
                If flPromoPrincipal IsNot Nothing Then
                    flPromoPrincipal.EstadoFila = "D"
                End If
                fl.descripcion = fl.vDescripcionResguardo
            End If
        End If

    End Sub

    ''' <summary>
    ''' Bonus units for a quantity: the multiples of the "every N" threshold times the units granted
    ''' each time. Units granted defaults to 1 when 0.
    ''' </summary>
    Function CantidadAgregar(ByVal promLin As promocion_linea, ByVal cant As Decimal) As Decimal
        Dim cant_promocion As Integer = promLin.vPLCantPromocionAdic
        If cant_promocion = 0 Then cant_promocion = 1
        Dim res As Decimal
        ' A zero threshold skips the division and grants units for every unit bought.
        If promLin.vPLCantCadaAdic <> 0 Then
            Dim CantMults As Decimal = cant / promLin.vPLCantCadaAdic
            ' Truncates unless both decimal-quantity settings are on and the promotion allows
            ' decimal thresholds. For example, 7 bought with a threshold of 3 gives 7/3 = 2.33,
            ' truncated to 2, times 1 = 2 bonus units.
            If Not (cfg_Configuracion.Param_USA_PRODUCTO_CANTIDAD = "1" AndAlso
               cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES = "SI") OrElse
                Not promLin.vCantCadaDecimalAdic Then
                CantMults = Math.Truncate(CantMults) 'Trunco según param COMPRA AGIL CON CANTIDAD NO UNITARIA CON DECIMALES
            End If
            res = CantMults * cant_promocion
        Else
            res = cant * cant_promocion
        End If
        Return res
    End Function


    ''' <summary>
    ''' Always returns Nothing. It works only through its side effects on the invoice lines.
    ''' </summary>
    Function ActPromocionesFact()
        Dim ofertasWeb As HashSet(Of Integer) = Nothing
        ' The web recalculation is skipped for credit notes and when it is disabled.
        If ClsPromocionesWeb.CalcularEnLaWeb AndAlso Factura.tipo_factura <> "NOTA DE CREDITO" Then

            ofertasWeb = RecalcularPromocionesWeb()

        End If

        Dim BonificacionesNoAutomaticas As List(Of factura_linea) = Factura.lst_FacturaLinea.FindAll(Function(x) x.promocion_linea_id > 0 AndAlso
                                                                                                                 x.Promocion_linea.vAutomaticaAdic = False)

        If BonificacionesNoAutomaticas.Count > 0 Then
            For Each fl In BonificacionesNoAutomaticas

                ' Reloads the promotion definition by id from the database. First requires at
                ' least one record to come back.
                Dim promLin = promocion_linea.FillListByPromocionLinea(fl.promocion_linea_id, ClsVariablesSesion.Instancia.getConn).First
                Dim promCorrecta As Boolean = False

                ' And binds tighter than OrElse, so a line qualifies only if it holds the stored
                ' value that matches its promotion type (percentage or amount).
                If promLin.tipo = "PORCENTAJE" AndAlso fl.getAdicional("porcentaje_promocion") <> "" _
                    OrElse
                   promLin.tipo = "IMPORTE" AndAlso fl.getAdicional("importe_promocion") <> "" Then
                    promCorrecta = True
                End If

                If promCorrecta Then
                    Dim promFl1 = fl
                    promFl1.cantidad = promFl1.cantidad
                    promFl1.descripcion = promLin.descripcion
                    promFl1.promocion_linea_id = promLin.id

                    ' On reconciled invoices the promotion line takes the VAT of the non-deleted
                    ' line with the largest positive subtotal. If there is none, it uses the
                    ' default sales VAT parameter, but only when that parameter is numeric.
                    If Factura.conciliado Then
                        Dim Ivas = (From x In Factura.lst_FacturaLinea _
                                    Select x.v_Subtotal, x _
                                    Where x.EstadoFila <> "D" And v_Subtotal > 0 _
                                    Order By v_Subtotal Descending _
                                    Select x.iva, x.vTipoIvaAdic).ToList
                        If Ivas IsNot Nothing AndAlso Ivas.Any Then
                            promFl1.iva = Ivas.First.iva
                            promFl1.vTipoIvaAdic = Ivas.First.vTipoIvaAdic
                        Else
                            Dim IvaParamString As String = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO
                            If IsNumeric(IvaParamString) Then
                                promFl1.iva = CDec(IvaParamString)
                            End If
                        End If
                    End If

                    If promLin.tipo = "PORCENTAJE" Then
                        If promLin.vAplicableA("FACTURA CLIENTE") Then
                            Dim TotalFactura As Decimal = 0
                            ' The base is the total of the non-deleted lines of the promoted
                            ' product. Otherwise it is the invoice total with this line's current
                            ' bonus added back, so the discount does not shrink its own base. For
                            ' example, 900 + 100 at 10% gives 100.
                            If promFl1.vAdicProductoIDPromocion <> 0 Then
                                TotalFactura = Factura.lst_FacturaLinea.FindAll(
                                                    Function(x) x.vNoBorrada AndAlso
                                                                x.producto_id = promFl1.vAdicProductoIDPromocion).Sum(Function(x) x.vTotalPromo)
                            Else
                                TotalFactura = Factura.v_TotalFactura + promFl1.bonificacion
                            End If
                            promFl1.bonificacion = Math.Round(TotalFactura * fl.getAdicional("porcentaje_promocion") / 100, 2)
                        End If
                    ElseIf promLin.tipo = "IMPORTE" Then
                        ' Credit notes store the fixed amount as a negative value.
                        If Factura.tipo_factura = "NOTA DE CREDITO" Then
                            promFl1.bonificacion = fl.getAdicional("importe_promocion") * -1
                        Else
                            promFl1.bonificacion = fl.getAdicional("importe_promocion")
                        End If
                    End If
                End If

            Next
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Splits the non-deleted lines into manual promotion lines (Puestas) and bonus lines grouped
    ''' by product, promotion and price (Grupos).
    ''' </summary>
    Private Function ClasificarLineasPromoWeb() As LineasPromoWeb
        Dim res = New LineasPromoWeb With {
            .Grupos = New List(Of List(Of factura_linea)),
            .Puestas = New List(Of factura_linea)
        }

        Dim lineasNoBorradas = Me.Factura.lst_FacturaLinea.FindAll(Function(lin) lin.EstadoFila <> "D")

        res.Automaticas = ClsPromocionesWeb.PromocionesAutomaticas((lineasNoBorradas.Select(Function(lin) lin.promocion_linea_id)))
        ' A line is manual when its promotion applies to customer invoices or to either kind of
        ' credit note, and the web service does not list it as automatic.
        Dim esManual As Func(Of factura_linea, Boolean) =
            Function(fl) fl.Promocion_linea IsNot Nothing AndAlso
                         (fl.Promocion_linea.vAplicableA(ETIQ_FACTURA_CLIENTE) OrElse
                          fl.Promocion_linea.vAplicableA(ETIQ_NOTA_DE_CREDITO) OrElse
                          fl.Promocion_linea.vAplicableA(ETIQ_NOTA_DE_CREDITO_PROVEEDOR)) AndAlso
                             Not res.Automaticas.Contains(fl.promocion_linea_id)

        res.Puestas = lineasNoBorradas.FindAll(Function(lin) esManual(lin))

        ' Bonus lines are those whose promotion uses discounts, prices, price by quantity or
        ' buy-X-quantity, excluding the manual ones.
        Dim lineasBonif As List(Of factura_linea) = lineasNoBorradas.FindAll(Function(fl)
                                                                                 Return fl.Promocion_linea IsNot Nothing AndAlso
                                                                                        (fl.Promocion_linea.vPromoUtilizaDescuento OrElse
                                                                                         fl.Promocion_linea.vPromPreciosUtilizan OrElse
                                                                                         fl.Promocion_linea.vPromUtilizaPrecioConCant OrElse
                                                                                         fl.Promocion_linea.vPromociones_Compra_X_CantidadUtilizan) AndAlso
                                                                                        Not esManual(fl)
                                                                             End Function)
        For Each fl In lineasBonif
            Dim grupo As List(Of factura_linea) = Nothing
            If Not res.EsManual(fl) Then
                ' Every line in a group shares product, promotion and price, so checking all of
                ' them is the same as checking the first. Lines that res.EsManual reports as
                ' manual always get a group of their own.
                grupo = res.Grupos.Find(Function(g) g.All(Function(lin) lin.producto_id = fl.producto_id AndAlso lin.promocion_linea_id = fl.promocion_linea_id AndAlso lin.precio = fl.precio))
            End If
            If grupo Is Nothing Then
                grupo = New List(Of factura_linea)
                res.Grupos.Add(grupo)
            End If
            grupo.Add(fl)
        Next

        Return res
    End Function

    ''' <summary>
    ''' Builds "branch|groups|manual lines|payment forms", with ";" after each entry and ":" between
    ''' fields. Equal classifications therefore produce equal strings.
    ''' </summary>
    Private Function FirmaPromosWeb(ByVal c As LineasPromoWeb, ByVal clienteSucursalId As Integer, ByVal formas As List(Of Integer)) As String
        Dim res As StringBuilder = New StringBuilder()

        res.Append(clienteSucursalId).Append("|")

        For Each grupo In c.Grupos
            ' Each group contributes product, price, deposit and summed quantity. Its summed bonus
            ' is included only for manual groups and is 0 otherwise. For example, a group with
            ' product 10, price 2.5, deposit 1 and 3 units gives "10:2.5:1:3:0;".
            res.Append(grupo(0).producto_id).Append(":").Append(grupo(0).precio).Append(":").Append(grupo(0).v_deposito_id).Append(":").Append(grupo.Sum(Function(lin) lin.cantidad)).Append(":").Append(If(c.EsManual(grupo(0)), grupo.Sum(Function(lin) lin.bonificacion), 0)).Append(";")
        Next

        res.Append("|")

        For Each lin In c.Puestas
            res.Append(lin.promocion_linea_id).Append(":").Append(lin.cantidad).Append(":").Append(lin.bonificacion).Append(";")
        Next

        ' The payment form ids come last, joined by commas in the order they were given.
        res.Append("|").Append(String.Join(",", formas))

        Return res.ToString
    End Function

End Class
