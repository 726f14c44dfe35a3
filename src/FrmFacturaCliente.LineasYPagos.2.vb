' Event handlers on the customer invoice form for changing line quantities, applying customer
' advances, managing payments (add, edit, delete, change, card-voucher cancellation, third-party
' cheques) and recomputing totals. They share state through Cls, which holds the invoice, the
' selected line (FacturaLinea) and the selected payment (Pago). Almost every change ends by
' resetting bgsPagos and calling ActualizarLineas so the grids and totals follow the edited lists.
' Totals flow from CalcularTotalPago into CalcularTotalFactura and then CalcularDiferencia, which
' compares TotalPedido with TotalPago. Option Compare Text makes the = string comparisons here
' case-insensitive, but calls to String.Equals still compare exactly.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modPermisos
Imports modEstilos
Imports modTesoreria

Partial Public Class FrmFacturaCliente
    Inherits Form


#Region "Calculos"


#Region "Modificacion de Cantidad de Publicaciones"

    Private Sub btnModificarCantidad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificarCantidad.Click
        ' And binds tighter than Or, so this reads as (a service other than the deposit service)
        ' or (a product with no stock-item id); both sides are always evaluated because And and Or
        ' don't short-circuit.
        If Cls.FacturaLinea.servicio_id > 0 And Cls.FacturaLinea.servicio_id <> Cls.ServicioSenia.id Or Cls.FacturaLinea.producto_id > 0 And Cls.FacturaLinea.producto_stk_id = 0 Then
            Dim cantidadActual As Decimal = 1


            ' A zero or negative quantity is offered to the user as 1.
            If Cls.FacturaLinea.cantidad > 0 Then cantidadActual = Cls.FacturaLinea.cantidad


            Dim es_decimales As String = parametro.GetValor("USA DECIMALES CONCEPTO", "0", "1 = Permite indicar la cantidad en decimales de un concepto en la factura. 0 = No permite cantidad en decimales")
            Dim formato As String = "I"
            ' The input format switches from "I" to "D" for service lines when USA DECIMALES
            ' CONCEPTO is above zero, or for non-stock products when PRODUCTO CANTIDAD CON
            ' DECIMALES is exactly "SI" (Equals is case-sensitive).
            If ((Cls.FacturaLinea.servicio_id > 0 And Cls.FacturaLinea.servicio_id <> Cls.ServicioSenia.id) AndAlso CInt(es_decimales) > 0) OrElse (Not Cls.FacturaLinea.Producto.es_producto_stk AndAlso parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO", "SI: si es sistema maneja cantidades de productos con decimales, NO: si solo maneja cantidades entera").Equals("SI")) Then formato = "D"


            Dim frm As New FrmIngresar("Indique la cantidad para la línea.", "Cantidad", cantidadActual, formato, 0, False, True)

            ' AplicarEstilo takes a Form, so the dialog goes through a Form variable and is cast
            ' back.
            Dim formulario As Form = frm
            ClsEstilo.AplicarEstilo(formulario, ClsVariablesSesion.Instancia)
            frm = formulario
            ' The dialog returns the entered quantity in Tag; a non-numeric Tag is treated like a
            ' cancel.
            If frm.ShowDialog = DialogResult.OK AndAlso IsNumeric(frm.Tag) Then
                ' The discount scales with the new quantity, e.g. unit discount 5 with quantity 3
                ' gives 15.
                Dim bonificacionLinea As Decimal = Cls.FacturaLinea.vBonificacionUnitaria * frm.Tag

                Cls.FacturaLinea.bonificacion = bonificacionLinea

                ' This must run before cantidad is overwritten, because it divides by the old
                ' quantity: financed 30 over 3 units with a new quantity of 5 gives 30 / 3 * 5 =
                ' 50. A zero old quantity divides by 1 instead.
                Dim FinanciacionUnitaria As Decimal = Cls.FacturaLinea.vAdicImporteFinanciado / If(Cls.FacturaLinea.cantidad <> 0, Cls.FacturaLinea.cantidad, 1D) * frm.Tag

                Cls.FacturaLinea.setAdicional(factura_linea.vNombreAdicImporteFinanciado, FinanciacionUnitaria)
                Cls.FacturaLinea.cantidad = frm.Tag
                ' A quantity of 0 deletes the line from the invoice.
                If Cls.FacturaLinea.cantidad = 0 Then Cls.Factura.lst_FacturaLinea.Remove(Cls.FacturaLinea)

                ' With a null sender the grid is not refreshed here.
                If sender IsNot Nothing Then ActualizarLineas()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits a line that consumes customer advances, whose price is stored as a negative amount.
    ''' The available amount is the rounded creditor balance made positive, e.g. -1500.456 becomes
    ''' 1500.46. Entering 1000 sets the price to -1000; an amount above the balance hands off to
    ''' btnModificarImporte_Click with no sender instead.
    ''' </summary>
    Private Sub ModificarAnticipo()
        Dim factLin As factura_linea = Cls.FacturaLinea

        Dim importe As Decimal = Math.Round(factLin.v_LibroDiario.v_ImporteAcreedor, 2)
        If importe < 0 Then importe *= -1
        Dim frm As New FrmIngresar("Utilizar anticipos del cliente por un total de $" & importe, "Importe", Math.Round(factLin.precio * -1, 2), "D", 0, True, True)

        If frm.ShowDialog = DialogResult.OK Then
            ' The sign of the entry is ignored; IIf evaluates both branches before choosing one.
            Dim importeIngresado As Decimal = IIf(frm.Tag < 0, frm.Tag * -1, frm.Tag)

            If importeIngresado > importe Then
                btnModificarImporte_Click(Nothing, Nothing)
            Else
                factLin.precio = importeIngresado * -1

                ActualizarLineas()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits a payment that uses an advance credit note found in lstNCAnticipos by the payment's
    ''' invoice id. The limit is the note's first line with VAT added, e.g. price 1000 at 21 gives
    ''' 1210. An entry above it reopens this dialog recursively until a valid amount is entered or
    ''' the dialog is cancelled. Nothing happens when no matching note is found.
    ''' </summary>
    Private Sub ModificarAnticipoPago()
        Dim fact As factura = Cls.lstNCAnticipos.Find(Function(x) x.id = Cls.Pago.Factura.id)

        If fact IsNot Nothing Then
            ' First needs the note to have at least one line.
            Dim factLin As factura_linea = fact.lst_FacturaLinea.First
            Dim importe As Decimal = Math.Round((factLin.precio * (100 + factLin.iva)) / 100, 2)

            Dim frm As New FrmIngresar("Utilizar anticipos del cliente por un total de $" & importe, "Importe", Cls.Pago.importe, "D", 0, True, True)

            If frm.ShowDialog = DialogResult.OK Then
                Dim importeIngresado As Decimal = frm.Tag

                If importeIngresado > importe Then
                    ModificarAnticipoPago()
                Else
                    Cls.Pago.importe = importeIngresado
                    bgsPagos.ResetBindings(False)
                    CalcularTotalFactura()
                End If

            End If

        End If
    End Sub
#End Region


#Region "Modificacion de Precio"

#End Region

#End Region


#Region "Lineas"
    Private Sub dgvLineas_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvLineas.SelectionChanged
        ' Only a single selected row sets the current line; any other selection clears
        ' Cls.FacturaLinea, so handlers reading it see Nothing.
        If dgvLineas.SelectedRows.Count = 1 Then
            With dgvLineas.CurrentRow.DataBoundItem
                Cls.FacturaLinea = dgvLineas.CurrentRow.Cells(colFacturaLinea.Index).Value
                ' Selecting a promotion line drops its promotion line from the selected-promotions
                ' list.
                If .promocion_linea_id > 0 Then Cls.lst_PromocionesSeleccionada.Remove(Cls.FacturaLinea.Promocion_linea)
            End With
        Else
            Cls.FacturaLinea = Nothing
        End If
    End Sub

#End Region


#Region "Pagos"

    Private Sub btnAgregarPago_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAgregarPago.Click
        ' An invoice built from a prefactura (and not itself a prefactura) needs the MODIFICAR
        ' PAGO DE PREFACTURA permission, or an approval in FrmAutorizar, before payments change.
        If Cls.Factura.Prefactura.id > 0 And Cls.Factura.v_isPreFactura = False Then
            Dim frm As New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PAGO DE PREFACTURA", "")

            If Not usuario_autorizado.EstaAutorizado("MODIFICAR PAGO DE PREFACTURA", 0) Then
                If frm.ShowDialog <> DialogResult.OK Then Return
            End If
        End If

        ' The payment form receives the outstanding difference, the current payments, the invoice
        ' date and the client; loadForm returns a plain Form that is cast at the next step.
        Dim ff As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Cls.Factura.v_isPreFactura, CalcularDiferencia(), Cls.Factura.lst_Pago, dtpFecha.Value, True, Cls.Factura.Cliente, 1), False)

        Dim formPago As FrmPago = ff


        ' For a prefactura the flag comes from the existing payments: any "SI" payment method
        ' gives True, otherwise any "NO" gives False, otherwise Nothing. A regular invoice passes
        ' its own conciliado value.
        If Cls.Factura.v_isPreFactura Then
            If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                formPago.Conciliado = True
            Else
                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                    formPago.Conciliado = False
                Else
                    formPago.Conciliado = Nothing
                End If
            End If

        Else
            formPago.Conciliado = Cls.Factura.conciliado
        End If
        ' Sales invoices are passed as "FACTURA"; every other invoice type passes its type
        ' unchanged.
        If Cls.Factura.tipo_factura = "VENTA" Then
            formPago.ComprobanteFormaPago = "FACTURA"
        Else
            formPago.ComprobanteFormaPago = Cls.Factura.tipo_factura
        End If
        ' This only drops the typed reference; ff still refers to the same form.
        formPago = Nothing

        ff.MdiParent = Nothing

        ' The new payment comes back in Tag. It is linked to the invoice and made current before
        ' AdecuarImportePago runs, and only then added to the list.
        If ff.ShowDialog = DialogResult.OK Then
            Dim pago As pago = ff.Tag
            pago.Factura = Cls.Factura
            Cls.Pago = pago
            Cls.AdecuarImportePago()
            Cls.Factura.lst_Pago.Add(pago)
            bgsPagos.ResetBindings(False)
            ActualizarLineas()
        End If
    End Sub

    Private Sub btnModificarPago_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificarPago.Click
        If dgvPago.CurrentRow IsNot Nothing Then

            ' A conciliated invoice paying with a non-conciliated document is taken as the use of
            ' an advance credit note and edited through ModificarAnticipoPago.
            If Cls.Factura.conciliado And Not Cls.Pago.Factura.conciliado Then
                ModificarAnticipoPago()
                Return
            End If
            Dim pagoAnulador As pago

            If Cls.Pago.Forma_pago.tipo.ToUpper = "TARJETA" Then
                ' A card payment can't be edited while another payment points to it through
                ' Pago_Tarjeta with the same nonzero voucher, i.e. a cancelling voucher made by
                ' btnAnularCupon_Click.
                pagoAnulador = Cls.Factura.lst_Pago.Find(Function(x) x.PagoTarjeta.Pago_Tarjeta.cupon = Cls.Pago.PagoTarjeta.cupon And x.PagoTarjeta.Pago_Tarjeta.cupon <> 0)
                If pagoAnulador IsNot Nothing Then
                    MessageBox.Show("Se ha cargado el cupón número " & pagoAnulador.PagoTarjeta.cupon & " que anula a este cupón. Debe eliminarlo para poder modificar el cupón original.")
                    Return
                End If
            End If

            ' The selected payment object is handed to FrmPagoFactura together with its current
            ' amount, and OK then recomputes amounts from it.
            Dim ff As Form = ClsPermisos.loadForm(New FrmPagoFactura(ClsVariablesSesion.Instancia, dgvPago.CurrentRow.DataBoundItem, CType(dgvPago.CurrentRow.DataBoundItem, pago).importe, True), False)

            Dim formPagoFactura As FrmPagoFactura = ff


            ' Same conciliation rule as when adding a payment.
            If Cls.Factura.v_isPreFactura Then
                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                    formPagoFactura.Conciliado = True
                Else
                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                        formPagoFactura.Conciliado = False
                    Else
                        formPagoFactura.Conciliado = Nothing
                    End If
                End If

            Else
                formPagoFactura.Conciliado = Cls.Factura.conciliado
            End If
            If Cls.Factura.tipo_factura = "VENTA" Then
                formPagoFactura.ComprobanteFormaPago = "FACTURA"
            Else
                formPagoFactura.ComprobanteFormaPago = Cls.Factura.tipo_factura
            End If
            formPagoFactura = Nothing

            ff.MdiParent = Nothing

            ' On OK only amounts and bindings are refreshed, because the list already holds the
            ' payment object.
            If ff.ShowDialog = DialogResult.OK Then
                Cls.AdecuarImportePago()
                bgsPagos.ResetBindings(False)
                ActualizarLineas()
            End If
        End If
    End Sub

    Private Sub btnEliminarPago_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminarPago.Click

        If dgvPago.SelectedRows.Count > 0 Then
            ' Same prefactura authorization as when adding a payment.
            If Cls.Factura.Prefactura.id > 0 And Cls.Factura.v_isPreFactura = False Then
                Dim frm As New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PAGO DE PREFACTURA", "")

                If Not usuario_autorizado.EstaAutorizado("MODIFICAR PAGO DE PREFACTURA", 0) Then
                    If frm.ShowDialog <> DialogResult.OK Then Return
                End If


            End If


            ' Deleting an advance-note payment also frees the note by removing it from
            ' lstNCAnticipos.
            If Cls.Factura.conciliado And Not Cls.Pago.Factura.conciliado Then
                Cls.lstNCAnticipos.Remove(Cls.lstNCAnticipos.Find(Function(x) x.id = Cls.Pago.Factura.id))
            Else
                ' A card payment that already has a cancelling voucher can't be deleted until that
                ' voucher is deleted.
                If Cls.Pago.Forma_pago.tipo.ToUpper = "TARJETA" Then
                    Dim pagoAnulador As pago
                    pagoAnulador = Cls.Factura.lst_Pago.Find(Function(x) x.PagoTarjeta.Pago_Tarjeta.cupon = Cls.Pago.PagoTarjeta.cupon And x.PagoTarjeta.Pago_Tarjeta.cupon <> 0)
                    If pagoAnulador IsNot Nothing Then
                        MessageBox.Show("Se ha cargado el cupón número " & pagoAnulador.PagoTarjeta.cupon & " que anula a este cupón. Debe eliminarlo para poder eliminar el cupón original.")
                        Return
                    End If
                End If
            End If

            ' The payment removed is the one at the binding source's current position.
            Cls.Factura.lst_Pago.Remove(bgsPagos.Item(bgsPagos.Position))
            bgsPagos.ResetBindings(False)
            ActualizarLineas()

        End If
    End Sub

    ''' <summary>
    ''' Adding or removing payment rows recomputes every total.
    ''' </summary>
    Private Sub dgvPago_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles dgvPago.RowsAdded
        CalcularTotalPago()
    End Sub

    Private Sub dgvPago_RowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles dgvPago.RowsRemoved
        CalcularTotalPago()
    End Sub

    Private Sub VueltoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVuelto.Click
        Dim aut As New FrmAutorizar(ClsVariablesSesion.Instancia, "AREGAR VUELTO", "")

        ' OrElse short-circuits, so the approval dialog only opens when the user lacks the AREGAR
        ' VUELTO permission.
        If usuario_autorizado.EstaAutorizado("AREGAR VUELTO", "Autoriza al usuario a agregar vuelto en la factura o recibo.", 0) OrElse aut.ShowDialog = DialogResult.OK Then
            ' The change form gets the absolute difference, so an overpayment of -250 offers 250.
            Dim ff As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Math.Abs(CalcularDiferencia), True), False)
            Dim formPago As FrmPago = ff

            ' Same conciliation rule as when adding a payment.
            If Cls.Factura.v_isPreFactura Then
                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                    formPago.Conciliado = True
                Else
                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                        formPago.Conciliado = False
                    Else
                        formPago.Conciliado = Nothing
                    End If
                End If

            Else
                formPago.Conciliado = Cls.Factura.conciliado
            End If
            If Cls.Factura.tipo_factura = "VENTA" Then
                formPago.ComprobanteFormaPago = "FACTURA"
            Else
                formPago.ComprobanteFormaPago = Cls.Factura.tipo_factura
            End If
            formPago = Nothing
            ff.MdiParent = Nothing
            If ff.ShowDialog = DialogResult.OK Then
                Cls.Pago = ff.Tag
                With Cls.Pago
                    Cls.AdecuarImportePago()
                    ' Change is stored as a negative payment: 250 becomes -250, and a value
                    ' already negative stays negative.
                    If .vuelto Then .importe = Math.Abs(.importe) * -1
                End With
                ' Tag is the same object as Cls.Pago, so the adjusted amount is what gets added.
                Cls.Factura.lst_Pago.Add(ff.Tag)
                bgsPagos.ResetBindings(False)
                ActualizarLineas()
            End If
        End If

    End Sub
    Private Sub btnAnularCupon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnularCupon.Click
        Dim pagoOriginal As pago = Cls.Pago

        ' Proposes the next voucher number, e.g. original voucher 1234 for 500 offers 1235 for
        ' -500.
        Dim frm As New FrmIngresar("Cupón de anulación por " & pagoOriginal.importe * -1, "Número de Cupón:", pagoOriginal.PagoTarjeta.cupon + 1, "N", 0, True, True)
        If frm.ShowDialog = DialogResult.OK Then
            ' A number already used by a payment on this invoice reopens the prompt recursively.
            If Cls.Factura.lst_Pago.Exists(Function(pag) pag.PagoTarjeta.cupon = frm.Tag) Then
                MessageBox.Show("El número de cupón indicado ya existe. Intente nuevamente.")
                btnAnularCupon_Click(sender, e)
            Else

                ' The card data is cloned separately so that changing the voucher number doesn't
                ' alter the original payment.
                Dim pagoAnulacion As pago = pagoOriginal.Clone
                pagoAnulacion.PagoTarjeta = pagoOriginal.PagoTarjeta.Clone

                pagoAnulacion.importe = pagoOriginal.importe * -1
                pagoAnulacion.PagoTarjeta.cupon = frm.Tag
                ' Pointing Pago_Tarjeta at the original card record is what the edit and delete
                ' handlers match to detect a cancelled voucher.
                pagoAnulacion.PagoTarjeta.Pago_Tarjeta = pagoOriginal.PagoTarjeta
                pagoAnulacion.PagoTarjeta.Lote_ = pagoOriginal.PagoTarjeta.Lote_


                Cls.Factura.lst_Pago.Add(pagoAnulacion)
                bgsPagos.ResetBindings(False)
                ActualizarLineas()

            End If
        End If
    End Sub
    Private Sub btnCheques_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheques.Click

        ' Same prefactura authorization as when adding a payment.
        If Cls.Factura.Prefactura.id > 0 And Cls.Factura.v_isPreFactura = False Then
            Dim frm As New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PAGO DE PREFACTURA", "")

            If Not usuario_autorizado.EstaAutorizado("MODIFICAR PAGO DE PREFACTURA", 0) Then
                If frm.ShowDialog <> DialogResult.OK Then Return
            End If
        End If

        ' Collects the distinct ids of payment methods of type third-party cheque or e-cheq,
        ' case-insensitively via ToUpper.
        Dim idsFP As List(Of Integer) = (From fp As forma_pago In ClsEnumerados.Instancia.Formas_Pago Where fp.tipo.ToUpper = "CHEQUE TERCERO" OrElse fp.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO" Select fp.id Distinct).ToList
        Dim ff As Form = ClsPermisos.loadForm(New FrmPagos(idsFP, Cls.Factura, False), False)

        ' The conciliation and receipt settings apply only when loadForm actually returns a
        ' FrmPagos.
        If ff.GetType Is GetType(FrmPagos) Then
            Dim formPagos As FrmPagos = ff

            If Cls.Factura.v_isPreFactura Then
                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                    formPagos.Conciliado = True
                Else
                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                        formPagos.Conciliado = False
                    Else
                        formPagos.Conciliado = Nothing
                    End If
                End If

            Else
                formPagos.Conciliado = Cls.Factura.conciliado
            End If
            If Cls.Factura.tipo_factura = "VENTA" Then
                formPagos.ComprobanteFormaPago = "FACTURA"
            Else
                formPagos.ComprobanteFormaPago = Cls.Factura.tipo_factura
            End If
            formPagos = Nothing
        End If
        ff.MdiParent = Nothing

        If ff.ShowDialog = DialogResult.OK Then

            ' On OK the whole payment list is replaced by the list the form returns in Tag.
            Cls.Factura.lst_Pago.Clear()
            Cls.Factura.lst_Pago.AddRange(ff.Tag)
            bgsPagos.ResetBindings(False)
            ActualizarLineas()
        End If


    End Sub

#End Region


#Region "Importes"

    Private Function CalcularTotalFactura() As Decimal
        ' TotalPromo sums the discounts of promotion lines whose row state isn't "D".
        TotalPromo = (From l As factura_linea In Cls.Factura.lst_FacturaLinea Where CStr(l.EstadoFila) <> "D" And l.promocion_linea_id <> 0).Sum(Function(x) x.bonificacion)
        lblPromocion.Text = String.Format("Promoción: {0:c}", TotalPromo)


        ' TotalPedido mirrors the invoice total that CalcularDiferencia subtracts payments from.
        Total = Cls.Factura.v_TotalFactura

        lblTotalFactura.Text = String.Format("Total: {0:c}", Total)
        TotalPedido = Total

        CalcularDiferencia()
        ' For conciliated invoices at a fiscal point of sale, totals above its limit trigger a
        ' warning, e.g. limit 10000 and total 12000; a limit of 0 disables the check.
        If Cls.Factura.conciliado AndAlso Cls.Factura.Pto_vta.vEsFiscal Then
            Dim lim As Decimal = Cls.Factura.Pto_vta.vLimiteFiscalAdic
            If lim <> 0 AndAlso Total > lim Then
                MessageBox.Show("Se superó el límite (" & lim.ToString & ") para la impresión en este punto de venta, utilice otro punto de venta o factura manual", "Excedió el límite", MessageBoxButtons.OK)

            End If
        End If

        Return Total
    End Function

    ''' <summary>
    ''' Sums each payment's total and its surcharge in pesos, which is shown as financing.
    ''' </summary>
    Private Function CalcularTotalPago() As Decimal
        Dim TotalPago As Decimal

        TotalIntereses = 0
        For Each p As pago In Cls.Factura.lst_Pago
            TotalPago += p.v_total
            TotalIntereses += p.vRecargoPesos
        Next

        ' This runs before Me.TotalPago is updated, so the difference it shows uses the old
        ' payment total; the call below redraws it with the new one.
        CalcularTotalFactura()

        lblFinanciacion.Text = String.Format("Financiación: {0:c}", TotalIntereses)
        lblTotalPago.Text = String.Format("Total Pesos: {0:c}", TotalPago)
        Me.TotalPago = TotalPago
        CalcularDiferencia()

        Return TotalPago
    End Function


    Protected Function CalcularDiferencia() As Decimal
        ' A positive result is still owed and a negative one is overpaid.
        Dim Diferencia As Decimal = TotalPedido - TotalPago
        lblDiferencia.Text = String.Format("Diferencia: {0:c}", Diferencia)

        ' The label shows the raw value, but the colour and the return use two decimals, e.g. 1000
        ' - 999.996 = 0.004 rounds to 0 and shows green.
        If Math.Round(Diferencia, 2) = 0 Then
            ClsEstilo.AplicarPropiedad(lblDiferencia, "ForeColor", "SEMAFORO_VERDE")
        Else
            ClsEstilo.AplicarPropiedad(lblDiferencia, "ForeColor", "SEMAFORO_ROJO")
        End If

        Return Math.Round(Diferencia, 2)
    End Function

#End Region

#Region "Promociones"
    Private Function ControlarPromociones() As Boolean
        Dim clsPromocion As New ClsPromocion

        ' Passes the total before promotions together with the promotion amount, e.g. total 900
        ' and promotion 100 give 1000 and 100, checked in "IMPORTE" mode.
        Return clsPromocion.ControlarPorcentaje((Total + TotalPromo), TotalPromo, "IMPORTE")
    End Function

#End Region


End Class
