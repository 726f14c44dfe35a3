' Partial form code that checks the payments of ClsFV.Factura for missing data before the sale is
' completed, and reopens FrmPago as a modal dialog for each payment that is still incomplete. It
' also detects lines with no stock assignment, builds the numbers of the products invoice and the
' warranty invoice from the form fields, and links the warranty invoice's ledger entries and id to
' the products invoice. ControlarPagos walks the payment list in five passes: cards, third-party
' cheques, foreign-currency cash, retentions and current account. Each pass prepares the dialog
' the same way and stops at the first cancel. Option Compare Text makes every string = and <> in
' this file ignore case, so "venta" matches "VENTA". All methods read and write the invoices,
' connection and transaction held by ClsFV.
Option Compare Text

Imports modReportes
Imports modTesoreria
Imports modFunciones.FuncUtiles
Imports modFunciones.FechaHora
Imports modEntities.ClsEnumerados
Imports modEntities
Imports modPermisos.ClsPermisos
Imports MySql.Data
Imports modFunciones.ArchivosFunciones
Imports VB = Microsoft.VisualBasic

Partial Public Class FrmFacturaConGarantiaSeparada
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True as soon as a payment dialog is cancelled, and also returns True when at least
    ''' one incomplete payment was found. It returns the Boolean default False when no payment
    ''' needed a dialog, or when the combo reads "X" (or "x", because of Option Compare Text).
    ''' </summary>
    Private Function ControlarPagos(cbxAControlar As ComboBox) As Boolean
        Dim vRetorno As Boolean = False
        Dim FacturaVta = ClsFV.Factura

        If cbxAControlar.Text <> "X" Then

            'controlar datos de pagos
            '********************************************************************************************************************

            Dim PagoAFutuConstrol As pago
            Dim Frm As Form

            Dim FRMPAG As FrmPago


            ' The card pass runs only when the invoice has a card payment and reports its card
            ' data as incomplete. It then picks each payment whose form name contains "tarjeta"
            ' and that has no lote or a cupon of 0.
            If ClsFV.Factura.v_isHavePagoTarjeta Then
                If Not ClsFV.Factura.v_isHaveCompleteDataPagoTarjeta Then
                    For Each PagoAFutuConstrol In (From Paux As pago In ClsFV.Factura.lst_Pago
                                                   Where Paux.Forma_pago.nombre.ToLower.Contains("tarjeta") And (Paux.PagoTarjeta.Lote_ Is Nothing Or Paux.PagoTarjeta.cupon = 0)).ToList

                        vRetorno = True

                        ' Only a returned FrmPago gets configured, but whatever form loadForm
                        ' returns is shown modally below.
                        Frm = loadForm(New FrmPago(ClsVariablesSesion.Instancia, PagoAFutuConstrol,, 0,,,, , True, ClsFV.Factura.Cliente), False)

                        If Frm.GetType Is GetType(FrmPago) Then


                            FRMPAG = Frm
                            ' For a pre-invoice, Conciliado is taken from the payment forms. "SI"
                            ' on any payment wins over "NO" on another, and if neither value
                            ' appears it is set to Nothing. Other invoices copy the invoice's own
                            ' conciliado flag.
                            If ClsFV.Factura.v_isPreFactura Then
                                If ClsFV.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                    FRMPAG.Conciliado = True
                                ElseIf ClsFV.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                    FRMPAG.Conciliado = False
                                Else
                                    FRMPAG.Conciliado = Nothing
                                End If
                            Else
                                FRMPAG.Conciliado = ClsFV.Factura.conciliado
                            End If
                            ' The receipt label is "FACTURA" for sales and the invoice type
                            ' otherwise, so a type of "NOTA CREDITO" is passed through unchanged.
                            If ClsFV.Factura.tipo_factura = "VENTA" Then FRMPAG.ComprobanteFormaPago = "FACTURA" Else FRMPAG.ComprobanteFormaPago = ClsFV.Factura.tipo_factura
                            ' When vRealAdic is False, the label gets a space plus the value of
                            ' the "MARCA COMPROBANTE AZUL" parameter, which is read with "(*)"
                            ' supplied next to the key.
                            If Not ClsFV.Factura.vRealAdic Then FRMPAG.ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.")

                        End If
                        ' WinForms cannot show an MDI child as a modal dialog, so the parent is
                        ' cleared before ShowDialog.
                        Frm.MdiParent = Nothing

                        ' Any result other than OK ends the whole check with True, and later
                        ' payments are not visited.
                        If Frm.ShowDialog() = DialogResult.OK Then
                        Else
                            Return True
                        End If

                    Next
                End If
            End If


            ' Third-party cheques, paper or e-cheq, are reopened while their cheque reports that
            ' its data is not yet loaded. The dialog is prepared exactly as in the card pass.
            For Each PagoAFutuConstrol In (From Paux As pago In ClsFV.Factura.lst_Pago
                                           Where (Paux.Forma_pago.tipo.ToUpper = "CHEQUE TERCERO" Or
                                               Paux.Forma_pago.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO") And
                                               Not Paux.ChequeMovimiento.Cheque.vDatosCargados).ToList

                If (PagoAFutuConstrol.ChequeMovimiento.Cheque.vDatosCargados) Then

                End If

                vRetorno = True

                Frm = loadForm(New FrmPago(ClsVariablesSesion.Instancia, PagoAFutuConstrol,, 0,,,, , True, ClsFV.Factura.Cliente), False)

                If Frm.GetType Is GetType(FrmPago) Then


                    FRMPAG = Frm
                    If ClsFV.Factura.v_isPreFactura Then
                        If ClsFV.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                            FRMPAG.Conciliado = True
                        ElseIf ClsFV.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                            FRMPAG.Conciliado = False
                        Else
                            FRMPAG.Conciliado = Nothing
                        End If
                    Else
                        FRMPAG.Conciliado = ClsFV.Factura.conciliado
                    End If
                    If ClsFV.Factura.tipo_factura = "VENTA" Then FRMPAG.ComprobanteFormaPago = "FACTURA" Else FRMPAG.ComprobanteFormaPago = ClsFV.Factura.tipo_factura
                    If Not ClsFV.Factura.vRealAdic Then FRMPAG.ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.")

                End If
                Frm.MdiParent = Nothing

                If Frm.ShowDialog() = DialogResult.OK Then
                Else
                    Return True
                End If

            Next

            ' Cash in any currency other than moneda_id 1 must be backed by banknotes. This query
            ' has no ToList, so it is evaluated while the loop runs.
            For Each PagoAFutuConstrol In (From pag As pago In ClsFV.Factura.lst_Pago
                                           Where pag.Forma_pago.tipo.ToLower.Contains("efectivo") And
                                            pag.Forma_pago.moneda_id <> 1 _
                                           )

                ' Example: an importe of 100 with banknotes of 50 and 20 sums to 70, so the dialog
                ' opens. Banknotes of 50 and 50 pass.
                If PagoAFutuConstrol.v_lst_Billete.Sum(Function(x) x.denominacion) <> PagoAFutuConstrol.importe Then

                    vRetorno = True

                    Frm = loadForm(New FrmPago(ClsVariablesSesion.Instancia, PagoAFutuConstrol,, 0,,,, , True, ClsFV.Factura.Cliente), False)

                    If Frm.GetType Is GetType(FrmPago) Then


                        FRMPAG = Frm
                        If ClsFV.Factura.v_isPreFactura Then
                            If ClsFV.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                FRMPAG.Conciliado = True
                            ElseIf ClsFV.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                FRMPAG.Conciliado = False
                            Else
                                FRMPAG.Conciliado = Nothing
                            End If
                        Else
                            FRMPAG.Conciliado = ClsFV.Factura.conciliado
                        End If
                        If ClsFV.Factura.tipo_factura = "VENTA" Then FRMPAG.ComprobanteFormaPago = "FACTURA" Else FRMPAG.ComprobanteFormaPago = ClsFV.Factura.tipo_factura
                        If Not ClsFV.Factura.vRealAdic Then FRMPAG.ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.")

                    End If
                    Frm.MdiParent = Nothing

                    If Frm.ShowDialog() = DialogResult.OK Then
                    Else
                        Return True
                    End If

                End If

            Next

            For Each PagoAFutuConstrol In (From Paux As pago In ClsFV.Factura.lst_Pago
                                           Where Paux.Forma_pago.tipo.ToLower = "retencion").ToList

                With PagoAFutuConstrol.PagoRetencion
                    ' A retention counts as incomplete when its number is blank, when it has no
                    ' retention type (id 0), or when its net amount is 0. Any one of these is
                    ' enough.
                    If .nro_retencion.Trim.Length = 0 Or
                        .Retencion.id = 0 Or
                        .importe_neto = 0 Then

                        vRetorno = True

                        Frm = loadForm(New FrmPago(ClsVariablesSesion.Instancia, PagoAFutuConstrol,, 0,,,, , True, ClsFV.Factura.Cliente), False)

                        If Frm.GetType Is GetType(FrmPago) Then


                            FRMPAG = Frm
                            If ClsFV.Factura.v_isPreFactura Then
                                If ClsFV.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                    FRMPAG.Conciliado = True
                                ElseIf ClsFV.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                    FRMPAG.Conciliado = False
                                Else
                                    FRMPAG.Conciliado = Nothing
                                End If
                            Else
                                FRMPAG.Conciliado = ClsFV.Factura.conciliado
                            End If
                            If ClsFV.Factura.tipo_factura = "VENTA" Then FRMPAG.ComprobanteFormaPago = "FACTURA" Else FRMPAG.ComprobanteFormaPago = ClsFV.Factura.tipo_factura
                            If Not ClsFV.Factura.vRealAdic Then FRMPAG.ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.")

                        End If
                        Frm.MdiParent = Nothing

                        If Frm.ShowDialog() = DialogResult.OK Then
                        Else
                            Return True
                        End If

                    End If
                End With
            Next

            ' The tipo must equal "CTA CTE" apart from case, and extra spaces make it fail to
            ' match.
            For Each PagoAFutuConstrol In ClsFV.Factura.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")
                With PagoAFutuConstrol.PagoCtaCte
                    ' A current-account payment is reopened when it has zero instalments or when
                    ' its due date still equals the default value of its type.
                    If .cuotas = 0 OrElse
                        .vencimiento = getDefaultValue(.vencimiento.GetType) Then


                        vRetorno = True

                        Frm = loadForm(New FrmPago(ClsVariablesSesion.Instancia, PagoAFutuConstrol,, 0,,,, , True, ClsFV.Factura.Cliente), False)

                        If Frm.GetType Is GetType(FrmPago) Then


                            FRMPAG = Frm

                            If ClsFV.Factura.v_isPreFactura Then
                                If ClsFV.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                    FRMPAG.Conciliado = True
                                ElseIf ClsFV.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                    FRMPAG.Conciliado = False
                                Else
                                    FRMPAG.Conciliado = Nothing
                                End If
                            Else
                                FRMPAG.Conciliado = ClsFV.Factura.conciliado
                            End If
                            If ClsFV.Factura.tipo_factura = "VENTA" Then FRMPAG.ComprobanteFormaPago = "FACTURA" Else FRMPAG.ComprobanteFormaPago = ClsFV.Factura.tipo_factura
                            If Not ClsFV.Factura.vRealAdic Then FRMPAG.ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.")

                        End If
                        Frm.MdiParent = Nothing

                        If Frm.ShowDialog() = DialogResult.OK Then
                        Else
                            Return True
                        End If

                    End If
                End With
            Next

            ' This return is reached only after all five passes ran without a cancel. It reports
            ' True when any dialog was shown, even if every dialog ended with OK.
            If vRetorno Then Return vRetorno

        End If

        FacturaVta = Nothing

    End Function

    ''' <summary>
    ''' Returns True when the invoice has a product line that is not a service and lacks where its
    ''' goods come from. AndAlso binds tighter than OrElse, so a stock-tracked product needs a
    ''' producto_stk_id and any other product needs a deposito_id.
    ''' </summary>
    Private Function FacturaSinStock() As Boolean
        Dim vRetorno As Boolean = False

        ' Example: a line with producto_id 5, servicio_id 0, a stock-tracked product and
        ' producto_stk_id 0 matches, so Find returns it and the result is True.
        If ClsFV.Factura.lst_FacturaLinea.Find(Function(x As factura_linea) x.producto_id > 0 AndAlso x.servicio_id = 0 AndAlso (x.Producto.es_producto_stk AndAlso x.producto_stk_id = 0 OrElse Not x.Producto.es_producto_stk AndAlso x.deposito_id = 0)) IsNot Nothing Then vRetorno = True


        Return vRetorno

    End Function

    ''' <summary>
    ''' Both numbers have the form point-of-sale text, "-", and the number passed through CerosAIzq
    ''' with width 8. CInt throws if a number box holds text that is not numeric.
    ''' </summary>
    Private Sub ActualizarNroFactura()
        With ClsFV.FacturaDeProductos
            ' CInt drops any leading zeros the user typed, so "00125" and "125" both reach
            ' CerosAIzq as 125.
            .nro_factura = cbxPtoVtaFactProd.Text & "-" & CerosAIzq(CInt(txtNroFactProd.Text), 8)
        End With

        With ClsFV.FacturaDeGarantias
            .nro_factura = cbxPtoVtaFactGarantia.Text & "-" & CerosAIzq(CInt(txtNroFactGarantia.Text), 8)
        End With


        ' Each grid is bound to a new one-item list so that it shows the invoice's updated fields.
        dgvFacturaProductos.DataSource = {ClsFV.FacturaDeProductos}.ToList
        dgvFacturaGarantia.DataSource = {ClsFV.FacturaDeGarantias}.ToList
    End Sub

    ''' <summary>
    ''' Every ledger entry of the warranty invoice takes the products invoice's number as its
    ''' receipt and the conciliado flag of that invoice's point of sale. Each entry is saved on
    ''' ClsFV's connection and transaction, so it commits or rolls back with the rest of that
    ''' transaction.
    ''' </summary>
    Private Sub ActualizarCuentaContableGarantia()
        With ClsFV.FacturaDeGarantias

            For Each l In .v_LstLibroDiarioComprobanteEntidad
                ' The number used is whatever nro_factura the products invoice holds at this
                ' moment, and ActualizarNroFactura is what sets it from the form.
                l.comprobante = ClsFV.FacturaDeProductos.nro_factura
                l.conciliado = ClsFV.FacturaDeProductos.Pto_vta.conciliado
                l.InsertUpdate(ClsFV.getConn, ClsFV.gettrn)
            Next

            'Guarda factura garantías
            ClsFV.FacturaDeProductos.vIdFacturaGarantiaAdic = ClsFV.FacturaDeGarantias.id
            ' The warranty invoice's id is copied before the products invoice is saved, so that id
            ' must already be assigned by the time this method runs.
            ClsFV.FacturaDeProductos.InsertUpdate(ClsFV.getConn, ClsFV.gettrn)

        End With
    End Sub


End Class
