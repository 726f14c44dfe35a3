' Checks that every payment on the current invoice (ClsFV.Factura) has its details filled in, and
' reopens each incomplete one in a modal FrmPago dialog before the invoice goes on. It also builds
' the numbers of the product and guarantee invoices and writes the guarantee invoice's ledger
' entries under the product invoice's number. All methods share the invoices held by ClsFV, and
' the ledger writes use ClsFV's connection and transaction. Option Compare Text makes plain = and
' <> string comparisons here case-insensitive, but String methods such as Contains are not
' affected.
Option Compare Text

Imports modEntities
Imports modTesoreria
Imports modFunciones

Partial Public Class FrmFacturaConGarantiaSeparada
    Inherits System.Windows.Forms.Form

    ''' <summary>Shows a payment dialog modally and disposes it once it is closed.</summary>
    Private Shared Function MostrarYDescartar(frm As Form) As Windows.Forms.DialogResult
        ' A form shown with ShowDialog is not disposed when it closes, so the Using block releases
        ' it once the dialog result has been read.
        Using frm
            Return frm.ShowDialog()
        End Using
    End Function

    ''' <summary>
    ''' Walks the payments in five passes: cards, third-party cheques, foreign-currency cash,
    ''' retentions and CTA CTE. Each incomplete payment is opened in FrmPago in that order. Returns
    ''' True as soon as a dialog ends with anything but OK. Returns True at the end if any payment
    ''' needed a dialog, even when every dialog was accepted. Returns False only when nothing had to
    ''' be completed or the combo text is "X".
    ''' </summary>
    Private Function ControlarPagos(cbxAControlar As ComboBox) As Boolean

        Dim fact = ClsFV.Factura

        Dim result As Boolean = False
        ' Because of Option Compare Text, "x" also skips every check.
        If cbxAControlar.Text <> "X" Then
            If fact.v_isHavePagoTarjeta AndAlso Not fact.v_isHaveCompleteDataPagoTarjeta Then
                ' ToList takes a snapshot before any dialog edits the payments. And and Or
                ' evaluate both sides, so every payment in the list must carry a non-null
                ' PagoTarjeta.
                For Each Paux In fact.lst_Pago.Where(Function(x) LCase(x.Forma_pago.nombre).Contains("tarjeta") And (x.PagoTarjeta.Lote_ Is Nothing Or x.PagoTarjeta.cupon = 0)).ToList
                    result = True
                    ' The dialog is built for the single payment Paux. The returned form is only
                    ' configured below when it really is a FrmPago; any other form is still shown
                    ' modally.
                    Dim f As Form = modPermisos.ClsPermisos.loadForm(New FrmPago(modEntities.ClsVariablesSesion.Instancia, Paux, False, cliente:=fact.Cliente), False)
                    Dim fPago As FrmPago

                    If f.GetType Is GetType(FrmPago) Then
                        fPago = CType(f, FrmPago)
                        With fPago
                            ' On a pre-invoice, "SI" on any payment wins over "NO". For example,
                            ' payments marked NO and SI give True. Payments with neither give
                            ' Nothing. Other invoices take the invoice's own flag. The same block
                            ' is repeated in each later pass.
                            If fact.v_isPreFactura Then
                                If fact.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                    .Conciliado = True
                                ElseIf fact.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                    .Conciliado = False
                                Else
                                    .Conciliado = Nothing
                                End If
                            Else
                                .Conciliado = fact.conciliado
                            End If

                            ' A "VENTA" invoice is labelled "FACTURA" in the dialog; any other
                            ' type passes its own name.
                            If fact.tipo_factura = "VENTA" Then
                                .ComprobanteFormaPago = "FACTURA"
                            Else
                                .ComprobanteFormaPago = fact.tipo_factura
                            End If

                            ' When vRealAdic is False, the label gets a space plus the MARCA
                            ' COMPROBANTE AZUL parameter. For example, with the value "(*)", a
                            ' sale becomes "FACTURA (*)".
                            If Not fact.vRealAdic Then
                                'agrego letra caracteristica de facturas/comprobantes blue
                                .ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.")
                            End If
                            fPago = Nothing
                        End With
                    End If
                    ' ShowDialog cannot show an MDI child, so the parent link is cleared first.
                    f.MdiParent = Nothing
                    ' A cancelled dialog ends the whole check at once; the remaining payments and
                    ' passes are not visited.
                    If MostrarYDescartar(f) <> Windows.Forms.DialogResult.OK Then
                        Return True
                    End If
                Next
            End If

            ' Only "CHEQUE TERCERO" and "E-CHEQ CHEQUE TERCERO" payments whose cheque data is not
            ' yet loaded are reopened.
            For Each Paux In fact.lst_Pago.Where(Function(x) (UCase(x.Forma_pago.tipo) = "CHEQUE TERCERO" OrElse UCase(x.Forma_pago.tipo) = "E-CHEQ CHEQUE TERCERO") And Not x.ChequeMovimiento.Cheque.vDatosCargados).ToList

                Dim tieneCheque As Boolean = Paux.ChequeMovimiento.Cheque.vDatosCargados

                result = True
                Dim f As Form = modPermisos.ClsPermisos.loadForm(New FrmPago(modEntities.ClsVariablesSesion.Instancia, Paux, False, cliente:=fact.Cliente), False)
                Dim fPago As FrmPago

                If f.GetType Is GetType(FrmPago) Then
                    fPago = CType(f, FrmPago)
                    With fPago
                        If fact.v_isPreFactura Then
                            If fact.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                .Conciliado = True
                            ElseIf fact.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                .Conciliado = False
                            Else
                                .Conciliado = Nothing
                            End If
                        Else
                            .Conciliado = fact.conciliado
                        End If

                        If fact.tipo_factura = "VENTA" Then
                            .ComprobanteFormaPago = "FACTURA"
                        Else
                            .ComprobanteFormaPago = fact.tipo_factura
                        End If

                        If Not fact.vRealAdic Then
                            'agrego letra caracteristica de facturas/comprobantes blue
                            .ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.")
                        End If
                        fPago = Nothing
                    End With
                End If
                f.MdiParent = Nothing
                If MostrarYDescartar(f) <> Windows.Forms.DialogResult.OK Then
                    Return True
                End If
            Next

            'Aquì controlo el monto de los billetes en comprobantes blue
            For Each Paux In fact.lst_Pago.Where(Function(pag) pag.Forma_pago.tipo.ToLower.Contains("efectivo") And pag.Forma_pago.moneda_id <> ClsEnumerados.tipoMonedaEnum.Pesos)
                ' Each banknote is a separate entry, so the denominations must add up exactly to
                ' the amount. For example, an amount of 150 with notes of 100 and 20 sums to 120
                ' and reopens the dialog. An empty note list sums to 0, so it passes only when the
                ' amount is 0.
                If Paux.v_lst_Billete.Sum(Function(x) x.denominacion) <> Paux.importe Then
                    result = True
                    Dim f As Form = modPermisos.ClsPermisos.loadForm(New FrmPago(modEntities.ClsVariablesSesion.Instancia, Paux, False, cliente:=fact.Cliente), False)
                    Dim fPago As FrmPago

                    If f.GetType Is GetType(FrmPago) Then
                        fPago = CType(f, FrmPago)
                        With fPago
                            If fact.v_isPreFactura Then
                                If fact.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                    .Conciliado = True
                                ElseIf fact.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                    .Conciliado = False
                                Else
                                    .Conciliado = Nothing
                                End If
                            Else
                                .Conciliado = fact.conciliado
                            End If

                            If fact.tipo_factura = "VENTA" Then
                                .ComprobanteFormaPago = "FACTURA"
                            Else
                                .ComprobanteFormaPago = fact.tipo_factura
                            End If

                            If Not fact.vRealAdic Then
                                'agrego letra caracteristica de facturas/comprobantes blue
                                .ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.")
                            End If
                            fPago = Nothing
                        End With
                    End If
                    f.MdiParent = Nothing
                    If MostrarYDescartar(f) <> Windows.Forms.DialogResult.OK Then
                        Return True
                    End If
                End If
            Next

            ' The comparison is ToLower against "retencion", so only that exact type matches, with
            ' no partial names.
            For Each Paux In fact.lst_Pago.Where(Function(pag) pag.Forma_pago.tipo.ToLower = "retencion")
                Dim Pret = Paux.PagoRetencion
                ' A retention is incomplete if its number is blank after trimming, its retention
                ' id is 0 or its net amount is 0. Because Or evaluates every operand,
                ' nro_retencion must not be Nothing.
                If Pret.nro_retencion.Trim.Length = 0 Or Pret.Retencion.id = 0 Or Pret.importe_neto = 0 Then
                    result = True
                    Dim f As Form = modPermisos.ClsPermisos.loadForm(New FrmPago(modEntities.ClsVariablesSesion.Instancia, Paux, False, cliente:=fact.Cliente), False)
                    Dim fPago As FrmPago

                    If f.GetType Is GetType(FrmPago) Then
                        fPago = CType(f, FrmPago)
                        With fPago
                            If fact.v_isPreFactura Then
                                If fact.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                    .Conciliado = True
                                ElseIf fact.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                    .Conciliado = False
                                Else
                                    .Conciliado = Nothing
                                End If
                            Else
                                .Conciliado = fact.conciliado
                            End If

                            If fact.tipo_factura = "VENTA" Then
                                .ComprobanteFormaPago = "FACTURA"
                            Else
                                .ComprobanteFormaPago = fact.tipo_factura
                            End If

                            If Not fact.vRealAdic Then
                                'agrego letra caracteristica de facturas/comprobantes blue
                                .ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.")
                            End If
                            fPago = Nothing
                        End With
                    End If
                    f.MdiParent = Nothing
                    If MostrarYDescartar(f) <> Windows.Forms.DialogResult.OK Then
                        Return True
                    End If
                End If
                Pret = Nothing
            Next

            'añado sección para comprobar las fechas de vencimiento de los pagos CTA CTE
            For Each Paux In fact.lst_Pago.FindAll(Function(x) x.Forma_pago.tipo = "CTA CTE")
                'comprobar si las fechas de vencimiento estan completas
                If Paux.PagoCtaCte.cuotas = 0 OrElse Paux.PagoCtaCte.vencimiento = dbCOLUMNS.getDefaultValue(Paux.PagoCtaCte.vencimiento.GetType) Then
                    result = True
                    Dim f As Form = modPermisos.ClsPermisos.loadForm(New FrmPago(modEntities.ClsVariablesSesion.Instancia, Paux, False, cliente:=fact.Cliente), False)
                    Dim fPago As FrmPago

                    If f.GetType Is GetType(FrmPago) Then
                        fPago = CType(f, FrmPago)
                        With fPago
                            If fact.v_isPreFactura Then
                                If fact.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                                    .Conciliado = True
                                ElseIf fact.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                                    .Conciliado = False
                                Else
                                    .Conciliado = Nothing
                                End If
                            Else
                                .Conciliado = fact.conciliado
                            End If

                            If fact.tipo_factura = "VENTA" Then
                                .ComprobanteFormaPago = "FACTURA"
                            Else
                                .ComprobanteFormaPago = fact.tipo_factura
                            End If

                            If Not fact.vRealAdic Then
                                'agrego letra caracteristica de facturas/comprobantes blue
                                .ComprobanteFormaPago &= " " & parametro.GetValor("MARCA COMPROBANTE AZUL", "(*)", "Marca (caracter/es) para indicar que un comprobante es azul.")
                            End If
                            fPago = Nothing
                        End With
                    End If
                    f.MdiParent = Nothing
                    If MostrarYDescartar(f) <> Windows.Forms.DialogResult.OK Then
                        Return True
                    End If
                End If
            Next

            ' This point is reached only when every opened dialog returned OK.
            If result Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reports True if any line is a product (producto_id &gt; 0 and servicio_id = 0) that lacks
    ''' where it comes from. A stock-tracked product needs producto_stk_id, and any other product
    ''' needs deposito_id. For example, producto_id 5, servicio_id 0, es_producto_stk True and
    ''' producto_stk_id 0 gives True. AndAlso means Producto is read only for product lines.
    ''' </summary>
    Private Function FacturaSinStock() As Boolean
        If ClsFV.Factura.lst_FacturaLinea.Find(Function(x) x.producto_id > 0 _
                                               AndAlso x.servicio_id = 0 _
                                               AndAlso ((x.Producto.es_producto_stk AndAlso x.producto_stk_id = 0) _
                                               OrElse (Not x.Producto.es_producto_stk AndAlso x.deposito_id = 0))) IsNot Nothing Then
            Return True
        End If
        Return False
    End Function

    Private Sub ActualizarNroFactura()
        ' Each number is the point-of-sale text, a dash, and the typed number passed through
        ' FuncUtiles.CerosAIzq with 8 as its width argument. CInt throws if the text box does not
        ' hold a number.
        ClsFV.FacturaDeProductos.nro_factura = cbxPtoVtaFactProd.Text & "-" & FuncUtiles.CerosAIzq(CInt(txtNroFactProd.Text), 8, 0, True)
        ClsFV.FacturaDeGarantias.nro_factura = cbxPtoVtaFactGarantia.Text & "-" & FuncUtiles.CerosAIzq(CInt(txtNroFactGarantia.Text), 8, 0, True)

        ' Each grid gets a new one-element list holding its invoice, so it rebinds and shows the
        ' new number.
        dgvFacturaProductos.DataSource = {ClsFV.FacturaDeProductos}.ToList
        dgvFacturaGarantia.DataSource = {ClsFV.FacturaDeGarantias}.ToList
    End Sub

    ''' <summary>
    ''' Writes the guarantee invoice's ledger entries under the product invoice's number, then links
    ''' the product invoice to the guarantee invoice. Every write runs inside ClsFV's current
    ''' transaction, and nothing here commits it.
    ''' </summary>
    Private Sub ActualizarCuentaContableGarantia()
        With ClsFV.FacturaDeGarantias

            For Each Ld In .v_LstLibroDiarioComprobanteEntidad
                Ld.comprobante = ClsFV.FacturaDeProductos.nro_factura
                ' The entries take their conciliado flag from the product invoice's point of sale,
                ' not from the guarantee invoice.
                Ld.conciliado = ClsFV.FacturaDeProductos.Pto_vta.conciliado
                Ld.InsertUpdate(ClsFV.getConn, ClsFV.gettrn)
            Next

            ' The guarantee invoice's id is read at this point, so it must already be set before
            ' this runs. Otherwise the product invoice stores whatever id it holds then.
            ClsFV.FacturaDeProductos.vIdFacturaGarantiaAdic = ClsFV.FacturaDeGarantias.id
            ClsFV.FacturaDeProductos.InsertUpdate(ClsFV.getConn, ClsFV.gettrn)
        End With
    End Sub


End Class
