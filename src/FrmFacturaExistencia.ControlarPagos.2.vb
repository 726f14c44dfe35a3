' Before an invoice is accepted, this checks that each payment has the extra data its payment type
' needs, and opens the payment editor for any payment that lacks it. The checks run in a fixed
' order over Cls.Factura.lst_Pago: card payments, third-party cheques and e-cheques,
' foreign-currency cash, withholdings, then current-account payments. Every check builds a FrmPago
' the same way, shows it modally, and refreshes the bgsPagos binding when the user confirms. If
' the user cancels any editor, the whole check returns False at once. If anything was edited, the
' accept button handler runs again and the check returns False. A separate handler keeps the due
' date in line with the invoice date.
Option Compare Text

Imports modEntidad.ClsConexion
Imports modEntities.ClsEnumerados
Imports modEntities.ClsEnumerados.EstadoAuditoria
Imports modEntities.ClsEnumerados.Acceso
Imports modEntities.Utils
Imports modEntities.dbCOLUMNS
Imports modEntities.parametro
Imports modEntities.permiso
Imports modEntities.ClsVariablesSesion
Imports modEntities.ClsEnumerados.Velocidad
Imports modEntities
Imports modPermisos
Imports modFunciones
Imports modReportes
Imports modTesoreria

Partial Public Class FrmFacturaExistencia
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when no payment needed editing, or when the whole check is skipped for type "X"
    ''' or PREFACTURA. Returns False when the user cancels an editor, or after edits have been made
    ''' and the accept handler has been run again. sender and e are used only to pass on to
    ''' btnAceptar_ButtonClick.
    ''' </summary>
    Private Function ControlarPagos(sender As Object, e As EventArgs) As Boolean
        Dim tieneError As Boolean = False
        Dim factura As factura = Cls.Factura
        'Compruebo que no sea egreso de stock y que no sea prefactura
        If Me.cbxTipo.Text <> "X" AndAlso Me.tipoComprobanteSeleccionado <> "PREFACTURA" Then
            'Parte que controla los pagos que tienen error al completar el cupon de los pagos con Tarjeta o E-Cheqs (falta cupon para fact electronica)
            If Cls.Factura.v_isHavePagoTarjeta Then
                ' The card check runs only when the invoice has a card payment and its card-data
                ' flag reports incomplete data. The query below then picks out the specific
                ' payments to edit.
                If Not Cls.Factura.v_isHaveCompleteDataPagoTarjeta Then
                    ' A payment is selected when its form name contains "tarjeta" and it has no
                    ' lot or a zero coupon. And/Or do not short-circuit, so PagoTarjeta is read
                    ' for every payment in the list, not only card ones. ToList fixes the set of
                    ' payments before any dialog opens, so edits made inside the loop do not
                    ' change which payments are visited.
                    For Each Pago In (From Paux In Cls.Factura.lst_Pago Where Paux.Forma_pago.nombre.ToLower.Contains("tarjeta") And (Paux.PagoTarjeta.Lote_ Is Nothing Or Paux.PagoTarjeta.cupon = 0)).ToList
                        tieneError = True
                        ' The settings inside the type check apply only when loadForm returns a
                        ' FrmPago. Any other form it returns is still shown modally and disposed.
                        Dim frm As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Pago, False, 0, Nothing, False, False, Nothing, True, Cls.Factura.Cliente, False, Nothing), False)
                        If frm.GetType Is GetType(FrmPago) Then
                            With DirectCast(frm, FrmPago)
                                ' For a pre-invoice, a payment whose form has operacion_conciliada
                                ' "SI" outranks one with "NO". For example, payments marked "no"
                                ' and "si" give True, payments marked only "no" give False, and
                                ' neither mark gives Nothing. Otherwise the invoice's own
                                ' conciliado value is used.
                                If Cls.Factura.v_isPreFactura Then
                                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                        .Conciliado = True
                                    Else
                                        If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                            .Conciliado = False
                                        Else
                                            .Conciliado = Nothing
                                        End If
                                    End If
                                Else
                                    .Conciliado = Cls.Factura.conciliado
                                End If
                                ' Under Option Compare Text this equality ignores case, so "venta"
                                ' is also labelled FACTURA. Any other invoice type is passed
                                ' through unchanged.
                                If Cls.Factura.tipo_factura = "VENTA" Then : .ComprobanteFormaPago = "FACTURA" : Else : .ComprobanteFormaPago = Cls.Factura.tipo_factura
                                End If
                                ' When vRealAdic is False, a space and the "MARCA COMPROBANTE
                                ' AZUL" parameter value are appended. For example, this gives
                                ' "FACTURA (*)" when the parameter yields the "(*)" default passed
                                ' here.
                                If Not Cls.Factura.vRealAdic Then : .ComprobanteFormaPago &= " " & modEntities.parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.", ClsEnumerados.Acceso.sistema, "SISTEMA")
                                End If
                            End With
                        End If
                        ' MdiParent is cleared because WinForms refuses to show a form as a modal
                        ' dialog while it is an MDI child.
                        frm.MdiParent = Nothing
                        ' The result is captured before Dispose, because a form shown with
                        ' ShowDialog is not disposed when it closes.
                        Dim resultado As System.Windows.Forms.DialogResult = frm.ShowDialog()
                        frm.Dispose()
                        If resultado = System.Windows.Forms.DialogResult.OK Then
                            ' ResetBindings(False) refreshes the displayed values only, leaving
                            ' the schema as it is, so the payments grid shows what the editor
                            ' changed.
                            bgsPagos.ResetBindings(False)
                        Else
                            ' Cancelling stops all later checks, and the accept handler is not run
                            ' again.
                            Return False
                        End If
                    Next
                End If
            End If
            ' This selects payments whose type is "CHEQUE TERCERO" or "E-CHEQ CHEQUE TERCERO" and
            ' whose cheque details are not yet loaded. Because And does not short-circuit,
            ' ChequeMovimiento.Cheque is read for every payment. As in the card check, ToList
            ' fixes the set before any dialog opens.
            For Each Pago In (From Paux In Cls.Factura.lst_Pago Where (Paux.Forma_pago.tipo.ToUpper = "CHEQUE TERCERO" OrElse Paux.Forma_pago.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO") And Paux.ChequeMovimiento.Cheque.vDatosCargados = False).ToList
                'Puse cargados y no Cliente en false al final porque da error al chequear (Cuenta bancaria) con cliente
                'Si hay cheques a los que les falta cargar los datos adicionales al Detalle del Cheque son controlados continuando al Cargar Datos Adicionales a Detalle de Cheque
                tieneError = True
                ' This editor setup is repeated in each of the five checks. A change to how
                ' FrmPago is prepared has to be made in all five.
                Dim frm As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Pago, False, 0, Nothing, False, False, Nothing, True, Cls.Factura.Cliente, False, Nothing), False)
                If frm.GetType Is GetType(FrmPago) Then
                    With DirectCast(frm, FrmPago)
                        If Cls.Factura.v_isPreFactura Then
                            If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                .Conciliado = True
                            Else
                                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                    .Conciliado = False
                                Else
                                    .Conciliado = Nothing
                                End If
                            End If
                        Else
                            .Conciliado = Cls.Factura.conciliado
                        End If
                        If Cls.Factura.tipo_factura = "VENTA" Then : .ComprobanteFormaPago = "FACTURA" : Else : .ComprobanteFormaPago = Cls.Factura.tipo_factura
                        End If
                        If Not Cls.Factura.vRealAdic Then : .ComprobanteFormaPago &= " " & modEntities.parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.", ClsEnumerados.Acceso.sistema, "SISTEMA")
                        End If

                    End With
                End If
                frm.MdiParent = Nothing
                Dim resultado As System.Windows.Forms.DialogResult = frm.ShowDialog()
                frm.Dispose()
                If resultado = System.Windows.Forms.DialogResult.OK Then
                    bgsPagos.ResetBindings(False)
                Else
                    Return False
                End If
            Next
            'Controla Pagos en EFECTIVO extranjero que tengan el detalle de billete igual valor y en moneda correcta
            For Each Pago In (From pag In Cls.Factura.lst_Pago Where pag.Forma_pago.tipo.ToLower.Contains("efectivo") And Not pag.Forma_pago.moneda_id = 1)
                ' This applies to cash payments in any currency other than moneda_id 1. The note
                ' denominations must add up exactly to the amount: notes of 100 and 50 pass for
                ' 150, but a single 100 for 150 opens the editor. An empty note list sums to 0, so
                ' any non-zero amount fails. This query has no ToList, so it is evaluated lazily
                ' while the dialogs run.
                If Pago.v_lst_Billete.Sum(Function(x) x.denominacion) <> Pago.importe Then
                    tieneError = True
                    Dim frm As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Pago, False, 0, Nothing, False, False, Nothing, True, Cls.Factura.Cliente, False, Nothing), False)
                    If frm.GetType Is GetType(FrmPago) Then
                        With DirectCast(frm, FrmPago)
                            If Cls.Factura.v_isPreFactura Then
                                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                    .Conciliado = True
                                Else
                                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                        .Conciliado = False
                                    Else
                                        .Conciliado = Nothing
                                    End If
                                End If
                            Else
                                .Conciliado = Cls.Factura.conciliado
                            End If
                            If Cls.Factura.tipo_factura = "VENTA" Then : .ComprobanteFormaPago = "FACTURA" : Else : .ComprobanteFormaPago = Cls.Factura.tipo_factura
                            End If
                            If Not Cls.Factura.vRealAdic Then : .ComprobanteFormaPago &= " " & modEntities.parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.", ClsEnumerados.Acceso.sistema, "SISTEMA")
                            End If

                        End With
                    End If
                    frm.MdiParent = Nothing
                    Dim resultado As System.Windows.Forms.DialogResult = frm.ShowDialog()
                    frm.Dispose()
                    If resultado = System.Windows.Forms.DialogResult.OK Then
                        bgsPagos.ResetBindings(False)
                    Else
                        Return False
                    End If
                End If
            Next
            'Parte que controla los pagos retencion que no esten completos
            For Each Pago In (From pag In Cls.Factura.lst_Pago Where pag.Forma_pago.tipo.ToLower = "retencion")
                Dim pagret As pago_retencion = Pago.PagoRetencion
                ' A withholding is incomplete when its number is blank, its Retencion id is 0, or
                ' its net amount is 0. Or evaluates all three tests, so nro_retencion and
                ' Retencion are both read even when the first test already fails.
                If pagret.nro_retencion.Trim.Length = 0 Or pagret.Retencion.id = 0 Or pagret.importe_neto = 0 Then
                    tieneError = True
                    Dim frm As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Pago, False, 0, Nothing, False, False, Nothing, True, Cls.Factura.Cliente, False, Nothing), False)
                    If frm.GetType Is GetType(FrmPago) Then
                        With DirectCast(frm, FrmPago)
                            If Cls.Factura.v_isPreFactura Then
                                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                    .Conciliado = True
                                Else
                                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                        .Conciliado = False
                                    Else
                                        .Conciliado = Nothing
                                    End If
                                End If
                            Else
                                .Conciliado = Cls.Factura.conciliado
                            End If
                            If Cls.Factura.tipo_factura = "VENTA" Then : .ComprobanteFormaPago = "FACTURA" : Else : .ComprobanteFormaPago = Cls.Factura.tipo_factura
                            End If
                            If Not Cls.Factura.vRealAdic Then : .ComprobanteFormaPago &= " " & modEntities.parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.", ClsEnumerados.Acceso.sistema, "SISTEMA")
                            End If

                        End With
                    End If
                    frm.MdiParent = Nothing
                    Dim resultado As System.Windows.Forms.DialogResult = frm.ShowDialog()
                    frm.Dispose()
                    If resultado = System.Windows.Forms.DialogResult.OK Then
                        bgsPagos.ResetBindings(False)
                    Else
                        Return False
                    End If
                End If
                pagret = Nothing
            Next
            'Parte que controla los pagos Cta Cte que no tengan establecidas cuotas o/y vencimiento del mismo
            For Each Pago In Cls.Factura.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")
                ' This applies to current-account payments, matched on "CTA CTE" without regard to
                ' case because of Option Compare Text. A payment needs editing when it has zero
                ' instalments, or when its due date still equals the default value that dbCOLUMNS
                ' gives for that date type. FindAll returns a new list, so the set of payments is
                ' fixed before any dialog opens.
                If Pago.PagoCtaCte.cuotas = 0 OrElse Pago.PagoCtaCte.vencimiento = dbCOLUMNS.getDefaultValue(Pago.PagoCtaCte.vencimiento.GetType) Then
                    tieneError = True
                    Dim frm As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Pago, False, 0, Nothing, False, False, Nothing, True, Cls.Factura.Cliente, False, Nothing), False)
                    If frm.GetType Is GetType(FrmPago) Then
                        With DirectCast(frm, FrmPago)
                            If Cls.Factura.v_isPreFactura Then
                                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                    .Conciliado = True
                                Else
                                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                        .Conciliado = False
                                    Else
                                        .Conciliado = Nothing
                                    End If
                                End If
                            Else
                                .Conciliado = Cls.Factura.conciliado
                            End If
                            If Cls.Factura.tipo_factura = "VENTA" Then : .ComprobanteFormaPago = "FACTURA" : Else : .ComprobanteFormaPago = Cls.Factura.tipo_factura
                            End If
                            If Not Cls.Factura.vRealAdic Then : .ComprobanteFormaPago &= " " & modEntities.parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.", ClsEnumerados.Acceso.sistema, "SISTEMA")
                            End If

                        End With
                    End If
                    frm.MdiParent = Nothing
                    Dim resultado As System.Windows.Forms.DialogResult = frm.ShowDialog()
                    frm.Dispose()
                    If resultado = System.Windows.Forms.DialogResult.OK Then
                        bgsPagos.ResetBindings(False)
                    Else
                        Return False
                    End If
                End If
            Next
            ' Reaching this point means every editor opened was confirmed. The accept handler is
            ' then run again with the same sender and e, so acceptance restarts with the corrected
            ' payments. False is returned so this run does not continue on top of that one.
            If tieneError Then
                btnAceptar_ButtonClick(sender, e)
                Return False
            End If
        End If
        factura = Nothing

        ' Also reached directly for stock-exit type "X" and PREFACTURA vouchers, where no payment
        ' is checked.
        Return True

    End Function

    ''' <summary>
    ''' When the date changes, the due-date picker is adjusted from the new date through
    ''' Cls.AdecuarVencimiento. Budgets (PRESUPUESTO) are excluded, so their due date stays as the
    ''' user set it.
    ''' </summary>
    Private Sub dtpFecha_ValueChanged(sender As Object, e As EventArgs) Handles dtpFecha.ValueChanged
        If Me.tipoComprobanteSeleccionado <> "PRESUPUESTO" Then
            Cls.AdecuarVencimiento(dtpVencimiento, dtpFecha.Value, False)
        End If
    End Sub


End Class
