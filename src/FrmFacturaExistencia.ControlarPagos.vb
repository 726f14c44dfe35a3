' Checks the invoice's payments before it is accepted and opens the payment dialog for each one
' still missing data. The cases are card payments without lot or coupon, third-party cheques
' without loaded data, foreign cash whose bills do not add up, retentions without number,
' retention or net amount, and current-account payments without instalments or due date. Each
' dialog is set up the same way and shown modally, and cancelling any of them returns False at
' once. When dialogs were completed, acceptance is started again through btnAceptar_ButtonClick.
' Option Compare Text makes the string = and <> tests below ignore case.
Option Compare Text
Imports modReportes
Imports modEntities
Imports modServicios
Imports modPermisos
Imports modTarjeta
Imports modStock
Imports modTesoreria
Imports modFiscal
Imports modComunicacion
Imports modRecursos
Imports modProduccion

Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    ''' <summary>Shows a payment dialog modally and disposes it once it is closed.</summary>
    Private Shared Function MostrarYDescartar(frm As Form) As Windows.Forms.DialogResult
        ' Using disposes the form as soon as ShowDialog returns, whatever the result, so callers
        ' must not touch the form after this call.
        Using frm
            Return frm.ShowDialog()
        End Using
    End Function

    ''' <summary>
    ''' Returns True only when the document type skips the checks or no payment needed completing.
    ''' It returns False when a dialog is cancelled, or when dialogs were completed and acceptance
    ''' was re-run, so this pass goes no further.
    ''' </summary>
    Private Function ControlarPagos(sender As Object, e As EventArgs) As Boolean
        ' Set whenever at least one payment dialog is opened, and checked at the end to decide
        ' whether acceptance is restarted.
        Dim pHuboPagoCompleto As Boolean = False
        With Cls.Factura
            ' Type "X" and PREFACTURA skip every check and return True. Under Option Compare Text
            ' "x" and "prefactura" also match.
            If cbxTipo.Text <> "X" AndAlso tipoComprobanteSeleccionado <> "PREFACTURA" Then
                ' Card payments are checked only when the invoice itself reports a card payment
                ' with incomplete data.
                If .v_isHavePagoTarjeta AndAlso Not .v_isHaveCompleteDataPagoTarjeta Then
                    ' Contains is not affected by Option Compare Text, hence the ToLower. ToList
                    ' iterates a snapshot of the matches, so the dialog can edit payments while
                    ' the loop runs.
                    For Each p As pago In .lst_Pago.Where(Function(Paux) Paux.Forma_pago.nombre.ToLower.Contains("tarjeta") And (Paux.PagoTarjeta.Lote_ Is Nothing Or Paux.PagoTarjeta.cupon = 0)).ToList
                        pHuboPagoCompleto = True
                        ' loadForm can return a form other than the FrmPago passed in. The type
                        ' test below configures it only when a FrmPago comes back.
                        Dim pFrm As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, p, False, Decimal.Zero, Nothing, False, False, Date.MinValue, True, Cls.Factura.Cliente, False, Nothing), False)
                        If pFrm.GetType Is GetType(FrmPago) Then
                            With CType(pFrm, FrmPago)
                                ' For a pre-invoice the flag comes from the payment forms: "SI" on
                                ' any payment wins, then "NO", otherwise Nothing. For example,
                                ' forms marked "no" and "si" give True.
                                If Cls.Factura.v_isPreFactura Then
                                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                        .Conciliado = True
                                    ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                        .Conciliado = False
                                    Else
                                        .Conciliado = Nothing
                                    End If
                                Else
                                    .Conciliado = Cls.Factura.conciliado
                                End If
                                ' The voucher label shows VENTA as FACTURA, and any other
                                ' tipo_factura is shown unchanged.
                                If Cls.Factura.tipo_factura = "VENTA" Then
                                    .ComprobanteFormaPago = "FACTURA"
                                Else
                                    .ComprobanteFormaPago = Cls.Factura.tipo_factura
                                End If
                                ' When vRealAdic is False, the "MARCA COMPROBANTE AZUL" parameter
                                ' (passed "(*)" as default) is appended, e.g. "FACTURA (*)".
                                If Not Cls.Factura.vRealAdic Then .ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.", ClsEnumerados.Acceso.Sistema, "SISTEMA")
                            End With
                        End If
                        ' A form that still has an MdiParent cannot be shown with ShowDialog, so
                        ' it is detached first.
                        pFrm.MdiParent = Nothing
                        ' OK refreshes the payments binding so the grid shows the edited data. Any
                        ' other result returns False immediately, and the payments not yet reached
                        ' stay unchecked.
                        If MostrarYDescartar(pFrm) = Windows.Forms.DialogResult.OK Then
                            Me.bgsPagos.ResetBindings(False)
                        Else
                            Return False
                        End If
                    Next
                End If

                ' Third-party cheques, paper or e-cheq, whose cheque data has not been loaded yet.
                For Each p As pago In .lst_Pago.Where(Function(Paux) (Paux.Forma_pago.tipo.ToUpper = "CHEQUE TERCERO" OrElse Paux.Forma_pago.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO") And Not Paux.ChequeMovimiento.Cheque.vDatosCargados).ToList
                    With p.ChequeMovimiento.Cheque
                        ' Checked again per item because an earlier dialog in this loop may
                        ' already have loaded this cheque.
                        If Not .vDatosCargados Then
                            pHuboPagoCompleto = True
                            ' Same dialog setup as for cards: pre-invoice flag from the payment
                            ' forms, VENTA shown as FACTURA, and the blue mark when vRealAdic is
                            ' False.
                            Dim frm As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, p, False, Decimal.Zero, Nothing, False, False, Date.MinValue, True, Cls.Factura.Cliente, False, Nothing), False)
                            If frm.GetType Is GetType(FrmPago) Then
                                With CType(frm, FrmPago)
                                    If Cls.Factura.v_isPreFactura Then
                                        If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                            .Conciliado = True
                                        ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                            .Conciliado = False
                                        Else
                                            .Conciliado = Nothing
                                        End If
                                    Else
                                        .Conciliado = Cls.Factura.conciliado
                                    End If
                                    If Cls.Factura.tipo_factura = "VENTA" Then
                                        .ComprobanteFormaPago = "FACTURA"
                                    Else
                                        .ComprobanteFormaPago = Cls.Factura.tipo_factura
                                    End If
                                    If Not Cls.Factura.vRealAdic Then .ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.", ClsEnumerados.Acceso.Sistema, "SISTEMA")
                                End With
                            End If
                            frm.MdiParent = Nothing
                            If MostrarYDescartar(frm) = Windows.Forms.DialogResult.OK Then
                                Me.bgsPagos.ResetBindings(False)
                            Else
                                Return False
                            End If
                        End If
                    End With
                Next

                ' Cash payments in any currency other than pesos, where the breakdown into bills
                ' must be given.
                For Each pag As pago In Cls.Factura.lst_Pago.Where(Function(Paux) Paux.Forma_pago.tipo.ToLower.Contains("efectivo") And Paux.Forma_pago.moneda_id <> ClsEnumerados.tipoMonedaEnum.Pesos)
                    With pag
                        ' The bills' denominations must add up to the payment amount. For example,
                        ' importe 100 with bills 50 and 20 sums to 70, so the dialog opens.
                        If .v_lst_Billete.Sum(Function(x) x.denominacion) <> .importe Then
                            pHuboPagoCompleto = True
                            Dim frm As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, pag, False, Decimal.Zero, Nothing, False, False, Date.MinValue, True, Cls.Factura.Cliente, False, Nothing), False)
                            If frm.GetType Is GetType(FrmPago) Then
                                With CType(frm, FrmPago)
                                    If Cls.Factura.v_isPreFactura Then
                                        If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                            .Conciliado = True
                                        ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                            .Conciliado = False
                                        Else
                                            .Conciliado = Nothing
                                        End If
                                    Else
                                        .Conciliado = Cls.Factura.conciliado
                                    End If
                                    If Cls.Factura.tipo_factura = "VENTA" Then
                                        .ComprobanteFormaPago = "FACTURA"
                                    Else
                                        .ComprobanteFormaPago = Cls.Factura.tipo_factura
                                    End If
                                    If Not Cls.Factura.vRealAdic Then .ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.", ClsEnumerados.Acceso.Sistema, "SISTEMA")
                                End With
                            End If
                            frm.MdiParent = Nothing
                            ' Same handling as above: OK refreshes the binding, cancelling aborts
                            ' the whole check with False.
                            If MostrarYDescartar(frm) = Windows.Forms.DialogResult.OK Then
                                Me.bgsPagos.ResetBindings(False)
                            Else
                                Return False
                            End If
                        End If
                    End With
                Next

                'Pagos de retenciones
                For Each pag As pago In .lst_Pago.Where(Function(Paux) Paux.Forma_pago.tipo.ToLower = "retencion")
                    ' Payment forms named exactly "retencion", lowercased, so any casing of the
                    ' stored type matches.
                    With pag.PagoRetencion
                        ' A retention is incomplete if any one of these holds: a blank number
                        ' after trimming, retention id 0, or a zero net amount.
                        If .nro_retencion.Trim.Length = 0 Or .Retencion.id = 0 Or .importe_neto = Decimal.Zero Then
                            pHuboPagoCompleto = True
                            Dim frm As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, pag, False, Decimal.Zero, Nothing, False, False, Date.MinValue, True, Cls.Factura.Cliente, False, Nothing), False)
                            If frm.GetType Is GetType(FrmPago) Then
                                With CType(frm, FrmPago)
                                    If Cls.Factura.v_isPreFactura Then
                                        If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                            .Conciliado = True
                                        ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                            .Conciliado = False
                                        Else
                                            .Conciliado = Nothing
                                        End If
                                    Else
                                        .Conciliado = Cls.Factura.conciliado
                                    End If
                                    If Cls.Factura.tipo_factura = "VENTA" Then
                                        .ComprobanteFormaPago = "FACTURA"
                                    Else
                                        .ComprobanteFormaPago = Cls.Factura.tipo_factura
                                    End If
                                    If Not Cls.Factura.vRealAdic Then .ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.", ClsEnumerados.Acceso.Sistema, "SISTEMA")
                                End With
                            End If
                            frm.MdiParent = Nothing
                            ' OK rebinds the payment list, and any other dialog result stops the
                            ' check with False.
                            If MostrarYDescartar(frm) = Windows.Forms.DialogResult.OK Then
                                Me.bgsPagos.ResetBindings(False)
                            Else
                                Return False
                            End If
                        End If
                    End With
                Next

                'Pagos con cuenta cte habilitada
                For Each pag As pago In Cls.Factura.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")
                    ' Incomplete when cuotas equals its type's default, or when vencimiento equals
                    ' the value dbCOLUMNS.getDefaultValue gives for the runtime type of
                    ' vencimiento.
                    If pag.PagoCtaCte.cuotas = Nothing OrElse pag.PagoCtaCte.vencimiento = dbCOLUMNS.getDefaultValue(CObj(pag.PagoCtaCte.vencimiento).GetType()) Then
                        pHuboPagoCompleto = True
                        Dim frm As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, pag, False, Decimal.Zero, Nothing, False, False, Date.MinValue, True, Cls.Factura.Cliente, False, Nothing), False)
                        If frm.GetType Is GetType(FrmPago) Then
                            With CType(frm, FrmPago)
                                If Cls.Factura.v_isPreFactura Then
                                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                        .Conciliado = True
                                    ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                        .Conciliado = False
                                    Else
                                        .Conciliado = Nothing
                                    End If
                                Else
                                    .Conciliado = Cls.Factura.conciliado
                                End If
                                If Cls.Factura.tipo_factura = "VENTA" Then
                                    .ComprobanteFormaPago = "FACTURA"
                                Else
                                    .ComprobanteFormaPago = Cls.Factura.tipo_factura
                                End If
                                If Not Cls.Factura.vRealAdic Then .ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.", ClsEnumerados.Acceso.Sistema, "SISTEMA")
                            End With
                        End If
                        frm.MdiParent = Nothing
                        ' Cancelling here also returns False, and the current-account payments
                        ' after this one are not checked.
                        If MostrarYDescartar(frm) = Windows.Forms.DialogResult.OK Then
                            Me.bgsPagos.ResetBindings(False)
                        Else
                            Return False
                        End If
                    End If
                Next

                ' Acceptance is run again with the same sender and arguments so the now-completed
                ' payments pass through every check. Returning False keeps this pass from also
                ' continuing.
                If pHuboPagoCompleto Then
                    btnAceptar_ButtonClick(sender, e)
                    Return False
                End If
            End If
            ' Reached when the type skipped the checks or no payment needed a dialog.
            Return True
        End With
    End Function

    ''' <summary>
    ''' A new invoice date recalculates the due date picker through AdecuarVencimiento. For
    ''' PRESUPUESTO the due date is left as it is.
    ''' </summary>
    Private Sub dtpFecha_ValueChanged(sender As Object, e As EventArgs) Handles dtpFecha.ValueChanged
        If tipoComprobanteSeleccionado <> "PRESUPUESTO" Then
            Cls.AdecuarVencimiento(dtpVencimiento, dtpFecha.Value, False)
        End If
    End Sub
End Class
