' Covers three jobs of the customer invoice form: preparing the return of products to a warehouse,
' checking and completing payment details before saving, and handling events for product-property
' lines, the final-consumer option and the customer edit. TratarProductosDevueltos and
' FacturaSinStock share one test for product lines that have neither a stock item nor a warehouse.
' ControlarPagos opens FrmPago for each incomplete payment. If it changed anything, it runs
' btnGuardar_Click again. The final-consumer checkbox, its label and its error icon are linked
' through the VisibleChanged, CheckedChanged and Validating handlers. Option Compare Text makes
' every plain string "=" and "<>" here case-insensitive, so "venta" matches "VENTA".
Option Compare Text

Imports modTesoreria
Imports modServicios
Imports modStock
Imports modEntidad
Imports modReportes
Imports modWebServices
Imports modEntities
Imports modFunciones
Imports modPermisos
Imports modEstilos
Imports Telerik.Reporting
Imports Telerik.Reporting.EventsIntellisense
Imports System.ComponentModel

Partial Public Class FrmFacturaCliente
    Inherits System.Windows.Forms.Form

#Region "Métodos"


    ''' <summary>
    ''' Returns False only when a warehouse is needed and the user cancels the picker. Otherwise it
    ''' returns True, and any chosen warehouse id is left in the invoice's "deposito_devolucion_id"
    ''' extra field.
    ''' </summary>
    Private Function TratarProductosDevueltos() As Boolean
        ' The extra field is cleared first, so a warehouse picked on an earlier attempt is not
        ' kept when no line needs one now.
        Cls.Factura.setAdicional("deposito_devolucion_id", "")
        ' "orden_devuelta_id" is a pipe-separated id list. For example, "12| 15" becomes {12, 15}.
        ' Each piece goes through CInt, so a non-numeric piece throws. The list only changes the
        ' wording of the prompt.
        Dim ordenesDevueltas As String = Cls.Factura.getAdicional("orden_devuelta_id")
        Dim lstOrdenesDevueltas As New List(Of Integer)
        If Not String.IsNullOrWhiteSpace(ordenesDevueltas) Then
            lstOrdenesDevueltas = ordenesDevueltas.Split("|"c).Select(Function(x) CInt(x.Trim())).ToList
        End If

        ' A line needs a warehouse when it has a product and either the product is stock-tracked
        ' with no stock item (producto_stk_id = 0) or it is untracked with no deposit_id. Unlike
        ' FacturaSinStock, service lines are not excluded here.
        If Cls.Factura.lst_FacturaLinea.Exists(Function(x) (x.producto_id > 0 AndAlso x.Producto.es_producto_stk AndAlso x.producto_stk_id = 0) _
                                               OrElse (x.producto_id > 0 AndAlso Not x.Producto.es_producto_stk AndAlso x.deposito_id = 0)) Then
            ' Only warehouses whose sector belongs to the session's branch and has type "VENTA"
            ' are offered.
            Dim lstDepositos = ClsEnumerados.Instancia.lst_Deposito.FindAll(Function(x) x.Sector.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id And x.Sector.tipo = "VENTA")
            Dim mensaje As String = "Indique el depósito para los productos "
            If lstOrdenesDevueltas.Count > 0 Then mensaje &= "restantes "
            mensaje &= "que serán reingresados:"
            Dim frm = New FrmIngresar(mensaje, "Depósito", lstDepositos, "id", "nombre", "")
            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
            If frm.ShowDialog() = DialogResult.OK Then
                ' The picker returns the chosen deposito in its Tag, and only its id is stored.
                Cls.Factura.setAdicional("deposito_devolucion_id", CType(frm.Tag, deposito).id)
            Else
                MessageBox.Show("Debe indicar el depósito para los productos.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns True when at least one product line that is not a service (servicio_id = 0) lacks
    ''' its stock item or its warehouse. For example, an untracked product with deposito_id 0 gives
    ''' True, while a list of only service lines gives False.
    ''' </summary>
    Private Function FacturaSinStock() As Boolean

        If Cls.Factura.lst_FacturaLinea.Find(
                                                Function(x)
                                                    Return x.producto_id > 0 AndAlso x.servicio_id = 0 AndAlso
                                                        ((x.Producto.es_producto_stk AndAlso x.producto_stk_id = 0) _
                                                         OrElse (Not x.Producto.es_producto_stk AndAlso x.deposito_id = 0))
                                                End Function) Is Nothing Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs only when the invoice type is not "X". It makes four passes over the payments: card
    ''' payments without a batch or coupon, third-party cheques whose data is not loaded, cash in a
    ''' currency other than id 1 whose notes do not add up to the amount, and withholdings missing
    ''' their number, type or net amount. Each of these opens FrmPago. Cancelling any dialog returns
    ''' False at once, and the remaining payments are not checked. If any dialog was shown, the save
    ''' handler runs again and False is returned, so the caller does not continue its own save. The
    ''' method returns True only when nothing needed editing.
    ''' </summary>
    Private Function ControlarPagos(sender As Object, e As EventArgs) As Boolean
        Dim hayModif As Boolean = False

        With Cls.Factura
            If cbxTipo.Text <> "X" Then
                If Cls.Factura.v_isHavePagoTarjeta AndAlso Not Cls.Factura.v_isHaveCompleteDataPagoTarjeta Then
                    ' ToList materialises the filtered payments before the dialogs edit them.
                    ' "And" and "Or" evaluate both sides, so every payment whose method name
                    ' contains "tarjeta" must have a PagoTarjeta object.
                    For Each pago As pago In Cls.Factura.lst_Pago.Where(Function(Paux) Paux.Forma_pago.nombre.ToLower().Contains("tarjeta") _
                                                             And (Paux.PagoTarjeta.Lote_ Is Nothing Or Paux.PagoTarjeta.cupon = 0)).ToList
                        hayModif = True
                        Dim formPago = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, pago, False, 0, Nothing, False, False, Nothing, True, Cls.Factura.Cliente, False, Nothing), False)
                        With CType(formPago, FrmPago)
                            ' On a pre-invoice, the reconciled flag comes from the payment
                            ' methods. Any "SI" gives True, even if a "NO" is also present.
                            ' Otherwise any "NO" gives False. Otherwise it is Nothing. On a
                            ' regular invoice, the invoice's own conciliado value is copied.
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
                            ' A "VENTA" invoice is passed to the payment form as "FACTURA". Any
                            ' other invoice type is passed unchanged.
                            If Cls.Factura.tipo_factura = "VENTA" Then
                                .ComprobanteFormaPago = "FACTURA"
                            Else
                                .ComprobanteFormaPago = Cls.Factura.tipo_factura
                            End If
                        End With

                        ' ShowDialog needs a top-level form, so any MDI parent set when the form
                        ' was loaded is removed before it is shown modally.
                        formPago.MdiParent = Nothing
                        If formPago.ShowDialog = Windows.Forms.DialogResult.OK Then
                            ' Refreshes the payments grid so the values entered in the dialog are
                            ' displayed.
                            bgsPagos.ResetBindings(False)
                        Else
                            Return False
                        End If

                    Next
                End If

                'Pago con cheques terceros que no tienen los datos
                For Each pago As pago In Cls.Factura.lst_Pago.Where(Function(Paux) (Paux.Forma_pago.tipo.ToUpper = "CHEQUE TERCERO" OrElse
                                                                                    Paux.Forma_pago.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO") _
                                                                     And Not Paux.ChequeMovimiento.Cheque.vDatosCargados).ToList
                    hayModif = True
                    Dim formPago = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, pago, False, 0, Nothing, False, False, Nothing, True, Cls.Factura.Cliente, False, Nothing), False)

                    With CType(formPago, FrmPago)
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
                        If Cls.Factura.tipo_factura = "VENTA" Then
                            .ComprobanteFormaPago = "FACTURA"
                        Else
                            .ComprobanteFormaPago = Cls.Factura.tipo_factura
                        End If
                    End With

                    formPago.MdiParent = Nothing
                    If formPago.ShowDialog = Windows.Forms.DialogResult.OK Then
                        bgsPagos.ResetBindings(False)
                    Else
                        Return False
                    End If


                Next
                'Pago con efectivo
                For Each pagoEfectivo As pago In Cls.Factura.lst_Pago.Where(Function(pag) pag.Forma_pago.tipo.ToLower.Contains("efectivo") And pag.Forma_pago.moneda_id <> 1).ToList

                    ' For example, an amount of 150 recorded with notes of 100 and 20 sums to 120,
                    ' so the dialog opens to complete the breakdown. An empty note list sums to 0
                    ' and triggers the dialog for any non-zero amount.
                    If pagoEfectivo.v_lst_Billete.Sum(Function(x) x.denominacion) <> pagoEfectivo.importe Then
                        hayModif = True
                        Dim formPago = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, pagoEfectivo, False, 0, Nothing, False, False, Nothing, True, Cls.Factura.Cliente, False, Nothing), False)

                        With CType(formPago, FrmPago)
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
                            If Cls.Factura.tipo_factura = "VENTA" Then
                                .ComprobanteFormaPago = "FACTURA"
                            Else
                                .ComprobanteFormaPago = Cls.Factura.tipo_factura
                            End If
                        End With

                        formPago.MdiParent = Nothing
                        If formPago.ShowDialog = Windows.Forms.DialogResult.OK Then
                            bgsPagos.ResetBindings(False)
                        Else
                            Return False
                        End If
                    End If

                Next

                'Pago con retencion
                For Each pagoRetencion As pago In Cls.Factura.lst_Pago.Where(Function(pag) pag.Forma_pago.tipo.ToLower = "retencion").ToList
                    Dim pr As pago_retencion = pagoRetencion.PagoRetencion
                    ' "Or" evaluates all three tests, so nro_retencion must not be Nothing and the
                    ' Retencion object must exist before the check runs.
                    If pr.nro_retencion.Trim().Length = 0 Or pr.Retencion.id = 0 Or pr.importe_neto = 0 Then
                        hayModif = True
                        Dim formPago = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, pagoRetencion, False, 0, Nothing, False, False, Nothing, True, Cls.Factura.Cliente, False, Nothing), False)
                        With CType(formPago, FrmPago)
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
                            If Cls.Factura.tipo_factura = "VENTA" Then
                                .ComprobanteFormaPago = "FACTURA"
                            Else
                                .ComprobanteFormaPago = Cls.Factura.tipo_factura
                            End If
                        End With

                        formPago.MdiParent = Nothing
                        If formPago.ShowDialog = Windows.Forms.DialogResult.OK Then
                            bgsPagos.ResetBindings(False)
                        Else
                            Return False
                        End If
                    End If
                Next

                ' After any edit, the save is started again through the button handler. The False
                ' return stops the save that called this method from going on with the payments as
                ' they stood before the edit.
                If hayModif Then
                    btnGuardar_Click(sender, e)
                    Return False
                End If
            End If
        End With

        Return True
    End Function
#End Region

#Region "Eventos"

    ''' <summary>
    ''' Works only with exactly one selected row. The row's bound item is read late-bound through
    ''' lstLineas, which holds the invoice lines grouped in that row.
    ''' </summary>
    Private Sub BtnVerAgrupacion_Click(sender As Object, e As EventArgs) Handles btnVerAgrupacion.Click
        If dgvLineas.SelectedRows.Count = 1 Then
            Dim lst_ProductoStk As New List(Of producto_stk)
            lst_ProductoStk = CType(dgvLineas.CurrentRow.DataBoundItem.lstLineas, List(Of factura_linea)).Select(Function(fl) fl.Producto_stk).ToList
            If lst_ProductoStk Is Nothing OrElse lst_ProductoStk.Count = 0 Then
                Exit Sub
            End If

            ' After OK, the value of each property with an empty visibility is appended to the
            ' observations, one per line, in the order of the stock items.
            Dim dlg As New DlgProductoStkDetallePropiedades(lst_ProductoStk, True)
            dlg.CargarListaProductoStk(lst_ProductoStk, False)
            If dlg.ShowDialog = DialogResult.OK Then
                For Each producto_stk As producto_stk In lst_ProductoStk
                    For Each propiedad_producto_stk As propiedad_producto_stk In producto_stk.lst_PropiedadProducto_stk.Where(Function(pps) pps.Propiedad.visibilidad = "").Select(Function(pps) pps).ToList
                        Me.txtObservacion.Text += propiedad_producto_stk.valor & vbNewLine
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends "name: value" for every property of every stock item in every grid row. Each click
    ''' appends again and does not replace the existing text.
    ''' </summary>
    Private Sub BtnCopiarPropProductos_Click(sender As Object, e As EventArgs) Handles btnCopiarPropProductos.Click
        For Each row As DataGridViewRow In dgvLineas.Rows
            Dim lst_ProductoStk As New List(Of producto_stk)
            lst_ProductoStk = CType(row.DataBoundItem.lstLineas, List(Of factura_linea)).Select(Function(fl) fl.Producto_stk).ToList
            For Each producto_stk As producto_stk In lst_ProductoStk
                For Each prod_prop_stock As propiedad_producto_stk In producto_stk.lst_PropiedadProducto_stk
                    Me.txtObservacion.Text += prod_prop_stock.Propiedad.nombre & ": " & prod_prop_stock.valor & vbNewLine

                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' When cerrarPantalla has been set, the form closes as soon as it is first shown.
    ''' </summary>
    Private Sub FrmFacturaCliente_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If cerrarPantalla Then
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' A reconciled invoice of type "A" can never be final consumer. For other types, the "LIMITE
    ''' CONSUMIDOR FINAL" parameter sets a cap. For example, with a limit of 10000 a total of 12000
    ''' locks the box unchecked, while 8000 leaves it enabled. A limit of 0 or a non-numeric value
    ''' disables the cap. On an unreconciled invoice, the option is hidden and unchecked.
    ''' </summary>
    Private Sub adecuarConsumidorFinal()
        If Cls.Factura.conciliado Then
            If Me.cbxTipo.Text = "A" Then
                Me.chkConsumidorFinal.Checked = False
                Me.chkConsumidorFinal.Enabled = False
                ToolTip1.SetToolTip(lblConsumidorFinal, "Las facturas A no pueden ser a Consumidor Final")
            Else
                Dim val_limite = parametro.GetValor("LIMITE CONSUMIDOR FINAL", CStr(0), "Facturas de importe menor a este límite pueden ser a Consumidor Final, pero facturas mayores deben identificar al cliente.")
                If IsNumeric(val_limite) AndAlso Val(val_limite) > 0 AndAlso Cls.Factura.v_TotalFactura > Val(val_limite) Then
                    chkConsumidorFinal.Checked = False
                    chkConsumidorFinal.Enabled = False
                    ' The {0:c} format shows the limit in the current culture's currency.
                    ToolTip1.SetToolTip(lblConsumidorFinal, "Las facturas mayores a " & String.Format("{0:c}", Val(val_limite)) & " no pueden ser a Consumidor Final")
                Else
                    ' Sales start unchecked. Other invoice types take the final-consumer flag from
                    ' FacturaDeNota.
                    If Cls.Factura.tipo_factura = "VENTA" Then
                        chkConsumidorFinal.Checked = False
                    Else
                        chkConsumidorFinal.Checked = Cls.FacturaDeNota.vConsumidorFinal
                    End If

                    chkConsumidorFinal.Enabled = True
                    ToolTip1.SetToolTip(lblConsumidorFinal, "Si la factura se registra o no a Consumidor Final")
                End If
            End If

        Else
            chkConsumidorFinal.Checked = False
            chkConsumidorFinal.Visible = False
            ToolTip1.SetToolTip(lblConsumidorFinal, "")
        End If
    End Sub

    ''' <summary>
    ''' Keeps the label in step with the checkbox, so hiding the box in adecuarConsumidorFinal also
    ''' hides its label.
    ''' </summary>
    Private Sub chkConsumidorFinal_VisibleChanged(sender As Object, e As EventArgs) Handles chkConsumidorFinal.VisibleChanged
        lblConsumidorFinal.Visible = chkConsumidorFinal.Visible
    End Sub

    Private Sub chkConsumidorFinal_CheckedChanged(sender As Object, e As EventArgs) Handles chkConsumidorFinal.CheckedChanged
        ' Runs validation on each change, so the error icon updates at once. The Cancel result of
        ' this throwaway argument is ignored.
        chkConsumidorFinal_Validating(sender, New CancelEventArgs)

    End Sub

    ''' <summary>
    ''' When the box is visible and unchecked, the customer's VAT condition must be valid. Otherwise
    ''' an error is shown and focus is held. A hidden or checked box always clears the error.
    ''' </summary>
    Private Sub chkConsumidorFinal_Validating(sender As Object, e As CancelEventArgs) Handles chkConsumidorFinal.Validating
        If chkConsumidorFinal.Visible AndAlso Not chkConsumidorFinal.Checked Then
            If Not DirectCast(Cls.Factura.Cliente, entidad).CondicionIvaValida(False) Then
                erpError.SetError(sender, "Verifique que el cliente tenga cargado el CUIT o facture a Consumidor Final")
                e.Cancel = True
            Else
                erpError.SetError(sender, Nothing)
            End If
        Else
            erpError.SetError(sender, Nothing)

        End If
    End Sub

    Private Sub btnModificarCliente_Click(sender As Object, e As EventArgs) Handles btnModificarCliente.Click
        Dim frm As New Form
        Dim clienteModificado As New cliente
        ' The customer is loaded again from the database by the invoice's entity id. The edit
        ' therefore works on a fresh copy, not on the object already attached to the invoice.
        clienteModificado.FillBycliente(Cls.Factura.entidad_id, ClsVariablesSesion.Instancia.getConn)
        frm = ClsPermisos.loadForm(New FrmAsociado(clienteModificado, ClsVariablesSesion.Instancia), True)
        Dim dr = frm.ShowDialog()

        If dr = Windows.Forms.DialogResult.OK Then
            ' On OK, the shared ClsEnumerados instance is set to Nothing, and then the edited
            ' customer replaces the invoice's customer.
            ClsEnumerados.Instancia = Nothing
            Cls.Factura.Cliente = clienteModificado
            ' Passing Nothing as the event argument works because the validating handler never
            ' reads e.
            btnModificarCliente_Validating(btnModificarCliente, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Checks only customers with an id above 0. The error text is whatever message
    ''' TieneDatosObligatorios leaves in msg, so a customer with id 0 always ends up with no error.
    ''' </summary>
    Private Sub btnModificarCliente_Validating(sender As Object, e As CancelEventArgs) Handles btnModificarCliente.Validating
        Dim msg As String = ""
        erpError.SetError(sender, Nothing)

        If DirectCast(Cls.Factura.Cliente, entidad).id > 0 AndAlso Not cliente.TieneDatosObligatorios(Cls.Factura.Cliente, msg) Then
            erpError.SetError(sender, msg)
        Else
            erpError.SetError(sender, Nothing)
        End If
    End Sub

#End Region


End Class
