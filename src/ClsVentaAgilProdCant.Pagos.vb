' Handles the payment side of a quick sale, credit note or debit note. It opens the payment form,
' spreads current-account (CTA CTE) financing interest over the invoice lines, scales that
' interest when a returned quantity changes, adds a change row when payments exceed the total, and
' fills placeholders in command text. ModificarPagosVentaONCDevolucion drives a full cycle on a
' fresh instance: it reopens AbrirCargarPagos until PagosValidos holds or the user gives up,
' recalculates interest when a CTA CTE payment exists, then persists inside a transaction. The
' interest routines share one line filter and one proration scheme, where the last qualifying line
' can absorb the rounding remainder. Option Compare Text makes each `=` string comparison here
' case-insensitive.
Option Compare Text

Imports modEntities
Imports modFiscal
Partial Public Class ClsVentaAgilProdCant
    Inherits ClsMain

    ''' <summary>
    ''' Returns False and sets Fac.lst_Pago to Nothing when loading is cancelled or saving fails, so
    ''' the caller keeps no half-loaded payments; it returns True only after a commit.
    ''' </summary>
    Private Shared Function ModificarPagosVentaONCDevolucion(ByVal Fac As factura, ByVal frmPagos As modTesoreria.FrmPagos) As Boolean
        Dim obj As New ClsVentaAgilProdCant
        obj.Factura = Fac

        ' Stays True while the user keeps choosing to reopen the payment form; it is cleared only
        ' once PagosValidos accepts the loaded list.
        Dim flagPagosCargados As Boolean = True
        'cargar pagos
        Do While flagPagosCargados
            If obj.AbrirCargarPagos(True) = False Then
                'apagar si se cancela la carga de pagos.
                Fac.lst_Pago = Nothing
                Return False
            Else
                If obj.PagosValidos Then
                    flagPagosCargados = False
                Else
                    If MessageBox.Show("No ha cargado todos los pagos. ¿Desea seguir cargando?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                        flagPagosCargados = True
                    Else
                        Fac.lst_Pago = Nothing
                        Return False
                    End If
                End If
            End If
        Loop

        ' The comparison is case-insensitive under Option Compare Text. Interest must be spread
        ' over the lines before the due date is copied and the invoice is persisted.
        If Fac.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then
            obj.ActualizarAdicionalesInteresesCtaCte()
            Fac.vencimiento = Fac.vVencimientoCtaCte
        End If

        Dim hasSaved As Boolean = False
        ' The transaction is opened first so PersistirFacturaVenta writes through it; on any
        ' exception the rollback discards partial writes before the payments are cleared.
        obj.IniciarTrn()
        Try
            obj.PersistirFacturaVenta(Fac.conciliado, Fac.tipo, Fac.Pto_vta, True, "")

            obj.gettrn.Commit()
            hasSaved = True

        Catch ex As Exception
            obj.gettrn.Rollback()
            MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Fac.lst_Pago = Nothing
            Return False
        End Try

        If hasSaved Then MessageBox.Show(My.Resources.Resources.EXITO_GUARDAR, "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return True
    End Function

    ''' <summary>
    ''' Spreads the interest of a single CTA CTE payment over the qualifying lines; with zero or
    ''' several such payments it changes nothing and returns no value.
    ''' </summary>
    Private Function ActualizarAdicionalesCtaCte()

        Dim lst_pagosCtaCte As List(Of pago) = Me.Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper() = "CTA CTE")

        Dim pagoIncial As New pago
        If lst_pagosCtaCte.Count = 1 Then
            pagoIncial = lst_pagosCtaCte.First()

            Dim ImportePago As Decimal = pagoIncial.ImportePesos
            Dim TotalFactura As Decimal = Me.Factura.v_TotalFactura
            Dim PorcentajeDelTotalPagado As Decimal = 0
            If TotalFactura <> 0 Then
                ' Example: a payment of 500 on a total of 1000 gives 50.
                PorcentajeDelTotalPagado = (ImportePago / TotalFactura) * 100
            End If
            Dim porcInt As Decimal = pagoIncial.PagoCtaCte.vInteresPeso

            ' Sums the promotion and used-advance lines; for a credit note the sign is flipped
            ' before it is added to the total.
            Dim totalDescPromos = Me.Factura.lst_FacturaLinea.FindAll(Function(x) x.vEsLineaPromocion OrElse x.vEsAnticipoUtilizado).Sum(Function(x) x.v_Subtotal)
            If Me.Factura.tipo_factura = "NOTA DE CREDITO" Then
                totalDescPromos = totalDescPromos * -1
            End If
            Dim totalFacturaConPromo As Decimal = TotalFactura + totalDescPromos
            ' Keeps the per-line share below from dividing by zero.
            If totalFacturaConPromo = 0 Then totalFacturaConPromo = 1

            Dim indexLinea As Integer = 0
            Dim SumaInt As Decimal = 0

            ' Only lines that are not deleted, point to a product, stock product, order, job price
            ' or service, and are not promotion or advance lines take a share of the interest.
            Dim lstlineasCompletas As List(Of factura_linea) = Me.Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" And
                                                                               (x.producto_id > 0 Or
                                                                                x.producto_stk_id > 0 Or
                                                                                x.orden_id > 0 Or
                                                                                x.trabajo_precio_id > 0 Or
                                                                                x.servicio_id > 0) And
                                                                                Not x.vEsAnticipoUtilizado And
                                                                                Not x.vEsLineaPromocion)

            For Each linea In lstlineasCompletas
                indexLinea += 1
                Dim cantLinea As Decimal = linea.cantidad
                linea.setAdicional(factura_linea.vNombreAdicPorcPromocion, 0D)
                Dim subtotalLinea As Decimal = linea.v_Subtotal
                ' Example: subtotal 400, total with promos 1000 and no promos gives 400; at 50%
                ' paid the financed amount is 200, and with recargo 10 the interest is 20.
                Dim sub_promoDistrib_Linea = (subtotalLinea - ((totalDescPromos) * (subtotalLinea / totalFacturaConPromo)))
                Dim importeMonetizadoLinea As Decimal = (PorcentajeDelTotalPagado * sub_promoDistrib_Linea) / 100
                Dim intLinealPeso As Decimal = (importeMonetizadoLinea * pagoIncial.recargo) / 100
                ' The last line gets the interest total minus what earlier lines took, so rounding
                ' drift ends up on one line.
                If indexLinea = lstlineasCompletas.Count Then
                    intLinealPeso = porcInt - SumaInt
                End If
                linea.setAdicional(factura_linea.vNombreAdicPorcInteres, Math.Round(pagoIncial.recargo, 4, MidpointRounding.AwayFromZero))
                linea.setAdicional(factura_linea.vNombreAdicImporteFinanciado, Math.Round(importeMonetizadoLinea, 4, MidpointRounding.AwayFromZero))
                linea.interes = intLinealPeso

                'El cliente PIDIO que los intereses anteriores al 18/01/2021 NO se actualicen para las NC que tengan pago CTA CTE.
                'SE CONTROLA PARAMETRO 
                If Factura.tipo_factura = "NOTA DE CREDITO" Then
                    ' When the parameter is "1" the line keeps its interest in proportion to its
                    ' quantity; otherwise both the interest and its percentage are zeroed.
                    If "1" = parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", modEntities.ClsEnumerados.Acceso.Instancia, "CONTABLE, VENTA") Then
                        linea.interes = linea.interes / cantLinea * linea.cantidad
                    Else
                        linea.interes = 0D
                        linea.setAdicional(factura_linea.vNombreAdicPorcInteres, 0D)
                    End If
                End If

                ' Accumulates the value after the credit-note adjustment, so the last line's
                ' remainder is measured against adjusted interests.
                SumaInt += linea.interes

            Next
        End If

    End Function

    ''' <summary>
    ''' Clears interest data on every non-deleted line, then spreads the combined interest of all
    ''' CTA CTE payments over the qualifying lines in proportion to their promo-adjusted subtotals.
    ''' With no CTA CTE payments, every line ends with zero interest.
    ''' </summary>
    Public Sub ActualizarAdicionalesInteresesCtaCte()

        For Each linea In Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D")
            linea.setAdicional(factura_linea.vNombreAdicPorcInteres, 0D)
            linea.setAdicional(factura_linea.vNombreAdicImporteFinanciado, 0D)
            linea.interes = 0
        Next
        Dim lst_pagosCtaCte As List(Of pago) = Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper() = "CTA CTE")
        Dim TotalFactura As Decimal = Factura.v_TotalFactura

        ' The sign is always flipped here, unlike the credit-note-only flip in
        ' ActualizarAdicionalesCtaCte.
        Dim totalDescPromos As Decimal = -1 * Factura.lst_FacturaLinea.FindAll(Function(x) x.vEsLineaPromocion OrElse x.vEsAnticipoUtilizado).Sum(Function(x) x.v_Subtotal)

        Dim totalFacturaConPromo As Decimal = TotalFactura + totalDescPromos
        If totalFacturaConPromo = 0 Then
            totalFacturaConPromo = 1
        End If

        Dim ImporteTotalPagosCtaCte As Decimal = 0
        Dim PorcentajeDelTotalPagado As Decimal = 0
        Dim InteresTotalCtaCte As Decimal = 0
        ' The percentage is recomputed on the running sum, so after the loop it reflects all CTA
        ' CTE payments together.
        For Each pg In lst_pagosCtaCte
            ImporteTotalPagosCtaCte += pg.ImportePesos
            If TotalFactura <> 0 Then
                PorcentajeDelTotalPagado = (ImporteTotalPagosCtaCte / TotalFactura) * 100
            End If
            InteresTotalCtaCte += pg.PagoCtaCte.vInteresPeso

        Next
        ' Guards the division below; with no CTA CTE payments the interest total is 0, so the
        ' percentage is 0.
        If ImporteTotalPagosCtaCte = 0 Then
            ImporteTotalPagosCtaCte = 1
        End If
        ' Example: payments of 600 and 400 carrying 60 and 20 of interest give 80 * 100 / 1000 =
        ' 8%.
        Dim PorcentajeInteresTotal As Decimal = (InteresTotalCtaCte * 100) / ImporteTotalPagosCtaCte

        Dim indexLinea As Integer = 0
        Dim sumaInt As Decimal = 0

        Dim lstlineasCompletas As List(Of factura_linea) = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" And
                                                                                   (x.producto_id > 0 Or
                                                                                    x.producto_stk_id > 0 Or
                                                                                    x.orden_id > 0 Or
                                                                                    x.trabajo_precio_id > 0 Or
                                                                                    x.servicio_id > 0) And
                                                                                    Not x.vEsAnticipoUtilizado And
                                                                                    Not x.vEsLineaPromocion)

        For Each linea In lstlineasCompletas
            indexLinea += 1
            Dim subtotalLinea As Decimal = linea.v_Subtotal
            Dim sub_promoDistrib_Linea As Decimal = 0

            sub_promoDistrib_Linea = (subtotalLinea - ((totalDescPromos) * (subtotalLinea / totalFacturaConPromo)))
            Dim importeMonetizadoLinea As Decimal = (PorcentajeDelTotalPagado * sub_promoDistrib_Linea) / 100
            ' Continuing the example with a total of 1000 fully paid on account: a line of 250 is
            ' financed at 250 and takes 20 of interest.
            Dim intLinealPeso As Decimal = (importeMonetizadoLinea * PorcentajeInteresTotal) / 100

            ' The last qualifying line takes the remainder so the line interests add up exactly to
            ' InteresTotalCtaCte.
            If indexLinea = lstlineasCompletas.Count Then
                intLinealPeso = InteresTotalCtaCte - sumaInt
            End If
            linea.setAdicional(factura_linea.vNombreAdicPorcInteres, Math.Round(PorcentajeInteresTotal, 4, MidpointRounding.AwayFromZero))
            linea.setAdicional(factura_linea.vNombreAdicImporteFinanciado, Math.Round(importeMonetizadoLinea, 4, MidpointRounding.AwayFromZero))
            linea.interes = intLinealPeso
            sumaInt += linea.interes
        Next

    End Sub

    ''' <summary>
    ''' Shows the payment form modally and, on OK, replaces Factura.lst_Pago with the list the form
    ''' leaves in its Tag; returns False on any other result and leaves the list as it was.
    ''' </summary>
    Friend Function AbrirCargarPagos(Optional ByVal seEstaModifPagos As Boolean = False) As Boolean

        Dim frmDestino As Form = modPermisos.ClsPermisos.loadMForm(New modTesoreria.FrmPagos(New List(Of Integer), Factura, seEstaModifPagos))
        ' Cleared so the form returned by loadMForm can be shown with ShowDialog, which is not
        ' allowed for an MDI child.
        frmDestino.MdiParent = Nothing
        ' The settings below are applied only when loadMForm hands back the payment form itself.
        If frmDestino.GetType Is GetType(modTesoreria.FrmPagos) Then
            With CType(frmDestino, modTesoreria.FrmPagos)
                ' For a pre-invoice the reconciled flag comes from the loaded payments: any "SI"
                ' form wins over "NO", and with neither it is set to Nothing.
                If Factura.v_isPreFactura Then
                    If Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper() = "SI") Then
                        .Conciliado = True
                    ElseIf Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper() = "NO") Then
                        .Conciliado = False
                    Else
                        .Conciliado = Nothing
                    End If
                Else
                    .Conciliado = Factura.conciliado
                End If
                ' Payment forms are keyed by "FACTURA" for sales and by the document type
                ' otherwise.
                If Factura.tipo_factura = "VENTA" Then
                    .ComprobanteFormaPago = "FACTURA"
                Else
                    .ComprobanteFormaPago = Factura.tipo_factura
                End If
            End With
        End If

        If frmDestino.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Factura.lst_Pago = DirectCast(frmDestino.Tag, List(Of pago))
            frmDestino.Dispose()
            Return True

        Else
            frmDestino.Dispose()
            Return False
        End If

    End Function

    ''' <summary>
    ''' With a line, rescales that line's values to a new quantity; without one, reworks interest
    ''' for the lines when a single CTA CTE payment covers only part of the total.
    ''' </summary>
    Public Function ActualizarAdicionales(Optional ByVal fl As factura_linea = Nothing, Optional ByVal cantAnt As Decimal = 0)

        If fl IsNot Nothing Then
            ' cantAnt must be nonzero here, since Decimal division by zero throws. Example:
            ' bonificacion 40 going from 4 units to 1 becomes 10; the financed amount and interest
            ' scale the same way.
            fl.bonificacion = fl.bonificacion / cantAnt * fl.cantidad
            fl.setAdicional(factura_linea.vNombreAdicPorcPromocion, 0D)

            Dim porcIncremento = fl.vAdicImporteFinanciado / cantAnt * fl.cantidad
            fl.setAdicional(factura_linea.vNombreAdicImporteFinanciado, porcIncremento)


            'El cliente PIDIO que los intereses anteriores al 18/01/2021 NO se actualicen para las NC que tengan pago CTA CTE.
            'SE CONTROLA PARAMETRO 
            If "1" = parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", modEntities.ClsEnumerados.Acceso.Instancia, "CONTABLE, VENTA") Then
                fl.interes = fl.interes / cantAnt * fl.cantidad
            Else
                fl.interes = 0D
                fl.setAdicional(factura_linea.vNombreAdicPorcInteres, 0D)
            End If

        Else

            Dim lst_pagosCtaCte As List(Of pago) = Factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper() = "CTA CTE")

            Dim pagoIncial As New pago
            If lst_pagosCtaCte.Count = 1 Then
                pagoIncial = lst_pagosCtaCte.First()

                Dim ImportePago As Decimal = pagoIncial.ImportePesos
                ' A payment equal to the total leaves the lines untouched.
                If ImportePago <> Factura.v_TotalFactura Then
                    Dim TotalFactura As Decimal = Factura.v_TotalFactura
                    Dim PorcentajeDelTotalPagado As Decimal = 0
                    If TotalFactura <> 0 Then
                        PorcentajeDelTotalPagado = (ImportePago / TotalFactura) * 100
                    End If
                    Dim porcInt As Decimal = pagoIncial.PagoCtaCte.vInteresPeso

                    ' Promotion and advance subtotals are negated and added to the total, as in
                    ' ActualizarAdicionalesInteresesCtaCte.
                    Dim totalDescPromos = -1 * Factura.lst_FacturaLinea.FindAll(Function(x) x.vEsLineaPromocion OrElse x.vEsAnticipoUtilizado).Sum(Function(x) x.v_Subtotal)
                    Dim totalFacturaConPromo As Decimal = TotalFactura + totalDescPromos

                    Dim indexLinea As Integer = 0
                    Dim SumaInt As Decimal = 0

                    Dim lstlineasCompletas As List(Of factura_linea) = Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" And
                                                                                                       (x.producto_id > 0 Or
                                                                                                        x.producto_stk_id > 0 Or
                                                                                                        x.orden_id > 0 Or
                                                                                                        x.trabajo_precio_id > 0 Or
                                                                                                        x.servicio_id > 0) And
                                                                                                        Not x.vEsAnticipoUtilizado And
                                                                                                        Not x.vEsLineaPromocion)

                    For Each linea In lstlineasCompletas
                        indexLinea += 1
                        ' Without a previous quantity, each line takes the remaining quantity of
                        ' the sale line it returns.
                        Dim cantLinea As Decimal = cantAnt
                        If cantLinea = 0 Then
                            cantLinea = linea.CredDeb.Factura_linea.v_CantidadRemanente
                        End If
                        linea.setAdicional(factura_linea.vNombreAdicPorcPromocion, 0D)
                        Dim subtotalLinea As Decimal = linea.v_Subtotal
                        Dim sub_promoDistrib_Linea = (subtotalLinea - ((totalDescPromos) * (subtotalLinea / totalFacturaConPromo)))
                        Dim importeMonetizadoLinea As Decimal = (PorcentajeDelTotalPagado * sub_promoDistrib_Linea) / 100
                        Dim intLinealPeso As Decimal = (importeMonetizadoLinea * pagoIncial.recargo) / 100
                        If indexLinea = lstlineasCompletas.Count Then
                            Dim A = porcInt - SumaInt
                        End If
                        linea.setAdicional(factura_linea.vNombreAdicPorcInteres, Math.Round(pagoIncial.recargo, 4, MidpointRounding.AwayFromZero))
                        linea.setAdicional(factura_linea.vNombreAdicImporteFinanciado, Math.Round(importeMonetizadoLinea, 4, MidpointRounding.AwayFromZero))

                        'El cliente PIDIO que los intereses anteriores al 18/01/2021 NO se actualicen para las NC que tengan pago CTA CTE.
                        'SE CONTROLA PARAMETRO 
                        If "1" = parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", modEntities.ClsEnumerados.Acceso.Instancia, "CONTABLE, VENTA") Then
                            ' Example: remaining quantity 5, returned quantity 2 and interest 50
                            ' give 20.
                            linea.interes = linea.interes / cantLinea * linea.cantidad
                        Else
                            linea.interes = 0D
                            linea.setAdicional(factura_linea.vNombreAdicPorcInteres, 0D)
                        End If

                        SumaInt += linea.interes
                    Next
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds a negative "vuelto" (change) payment when payments exceed the total of a sale or debit
    ''' note; returns True only when such a row is added.
    ''' </summary>
    Friend Function CargarVuelto() As Boolean
        ' Array Contains uses ordinal equality, so unlike `=` this test is case-sensitive.
        If {"VENTA", "NOTA DE DEBITO"}.Contains(Factura.tipo_factura) Then
            Dim dcm_vuelto As Decimal = Factura.vTotalPagos - Factura.v_TotalFactura
            If dcm_vuelto > 0 Then
                ' Earlier change rows are removed and the excess is measured again, so only one
                ' change row is kept and it matches the current payments.
                Factura.lst_Pago.RemoveAll(Function(x) x.vuelto)
                dcm_vuelto = Factura.vTotalPagos - Factura.v_TotalFactura
                If dcm_vuelto > 0 Then

                    Dim objPago As New pago
                    ' Example: payments of 1000 on a total of 950 give a change row of -50.
                    objPago.importe = dcm_vuelto * -1
                    objPago.vuelto = True

                    Dim TipoFacturaFP As String = Factura.tipo_factura.ToUpper
                    If Factura.tipo_factura = "VENTA" Then
                        TipoFacturaFP = "FACTURA"
                    End If

                    ' Picks a non-reconciled form of payment with sign -1 for the document type
                    ' and idioma_pais_id 1; the type match is case-insensitive under Option
                    ' Compare Text.
                    objPago.Forma_pago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = TipoFacturaFP And x.signo = -1 And x.idioma_pais_id = 1 And x.operacion_conciliada = "NO")
                    ' No match, or an id of 0, means no cash form of payment with sign -1 exists
                    ' for this document type, and the save is stopped with an exception.
                    If objPago.Forma_pago Is Nothing OrElse objPago.Forma_pago.id = 0 Then
                        Throw New Exception(String.Format("No se encontró una forma de pago EFECTIVO ($) para {0} CLIENTE.", Factura.tipo_factura))
                    Else
                        objPago.forma_pago_id = objPago.Forma_pago.id
                    End If
                    objPago.Factura = Factura
                    Factura.lst_Pago.Add(objPago)
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only for credit notes, stamps every line, deleted ones included, with the current deposit's
    ''' id.
    ''' </summary>
    Friend Sub AsignarDepositoALineasNC()
        If tipoFactura = "NOTA DE CREDITO" Then
            For Each item In Factura.lst_FacturaLinea
                item.v_deposito_id = Me.Deposito.id
            Next
        End If
    End Sub

    ''' <summary>
    ''' Prompts the user for each {key} or {key\default} placeholder in textoOrigen and replaces it
    ''' in place through ByRef. Returns False on the first cancelled prompt, leaving earlier
    ''' replacements applied.
    ''' </summary>
    Public Function TipoComandaValida(ByRef textoOrigen As String) As Boolean
        Dim lst_clavesColocadas As New List(Of String)
        If textoOrigen.Contains("{") Then
            ' Each piece after a '{' that holds a '}' is one placeholder; pieces without '}' are
            ' left as plain text.
            Dim arrayBloques As String() = textoOrigen.Split("{"c)
            For Each bloque In arrayBloques
                If bloque.Contains("}") Then
                    'Esto está bien
                    Dim contenidoBloque As String = bloque.Substring(0, bloque.IndexOf("}"))
                    ' Underscores become spaces only in the label shown to the user; the text
                    ' still holds the original key.
                    Dim claveVariable As String = contenidoBloque.Replace("_", " ")
                    Dim valorDefaultVariable As String = ""
                    ' Example: "Numero_mesa\1" is shown as "Numero mesa" with default "1".
                    If claveVariable.Contains("\") Then
                        valorDefaultVariable = claveVariable.Substring(claveVariable.IndexOf("\") + 1)
                        claveVariable = claveVariable.Substring(0, claveVariable.IndexOf("\"))
                    End If
                    lst_clavesColocadas.Add(claveVariable)
                    Dim FrmD As New modFunciones.FrmIngresar("Indique el siguiente dato:", claveVariable, valorDefaultVariable, "S"c, 0D, True, True)
                    modEstilos.ClsEstilo.AplicarEstilo(FrmD, modEntities.ClsVariablesSesion.Instancia)
                    If FrmD.ShowDialog = DialogResult.OK Then
                        ' Replace changes every copy of the same placeholder, so a repeated
                        ' placeholder is prompted again but its later answer finds nothing left to
                        ' replace.
                        textoOrigen = textoOrigen.Replace("{" & contenidoBloque & "}", FrmD.Tag)
                        FrmD.Dispose()
                    Else
                        FrmD.Dispose()
                        Return False
                    End If
                End If
                'Sino es esto nomàs
            Next
        End If
        Return True
    End Function


End Class
