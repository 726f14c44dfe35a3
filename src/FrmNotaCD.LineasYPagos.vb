' Option Compare Text makes string comparisons with = case-insensitive, such as tipo_factura =
' "NOTA DE CREDITO". The code edits the line grid and the payment grid of a credit or debit note.
' Each line-grid row groups several factura_linea objects (its lstLineas, totalling cant units).
' Price, description and deletion edits ask how many units to affect and walk that list from the
' front, cloning a line when the requested quantity ends inside it. Payment handlers add, edit or
' remove pago objects in Cls.Factura.lst_Pago, then refresh the binding, reapply card interest and
' call actualizarLineas with recalcularPagosCredito switched off until it returns.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modEstilos
Imports modFunciones
Imports modPermisos
Imports modTesoreria

Partial Public Class FrmNotaCD
    Inherits System.Windows.Forms.Form

#Region "LINEAS DE FACTURA"


    ''' <summary>
    ''' Returns True when a new price was applied and False when the price dialog is cancelled.
    ''' Callers decide what to refresh based on this result.
    ''' </summary>
    Private Function CargarImporte() As Boolean
        Dim boolCambio As Boolean
        Dim factLinea As factura_linea
        factLinea = Cls.FacturaLinea

        ' importeSaldo is passed to the price dialog and stays 0 unless this is a credit note. For
        ' a concept with no account, it is the negated subtotal of the referenced line. Otherwise
        ' it is the sum of the subtotals of source-invoice lines not yet returned. Example: source
        ' lines of 100 and 50, with the 50 one already returned, give 100.
        Dim importeSaldo As Decimal
        importeSaldo = 0
        If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
            If Cls.FacturaLinea.Servicio.cuenta_id = 0 Then
                importeSaldo = Cls.FacturaLinea.CredDeb.Factura_linea.v_Subtotal * -1
            Else
                For Each fl In Cls.FacturaDeNota.lst_FacturaLinea
                    If fl.vFueDevuelta = False Then
                        importeSaldo = importeSaldo + fl.v_Subtotal
                    End If
                Next
            End If
        End If

        Dim frm As New FrmIngresar("Indique el importe para el concepto: " + factLinea.vServicio + ".", "Importe", factLinea.precio, "D", importeSaldo, True, True)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' A row grouping more than one unit asks how many of those units take the new price. A
            ' single-unit row changes Cls.FacturaLinea directly.
            If Me.dgvFacturaLineas.CurrentRow.DataBoundItem.cant > 1 Then
                Dim cantLineas As Decimal

                cantLineas = dgvFacturaLineas.CurrentRow.DataBoundItem.cant
                Dim usaDecimales As String
                usaDecimales = parametro.GetValor("USA DECIMALES CONCEPTO", "0", "1 = Permite indicar la cantidad en decimales de un concepto en la factura. 0 = No permite cantidad en decimales")


                Dim tipoCant As String
                tipoCant = "I"
                ' The quantity dialog accepts decimals ("D") in two cases. The first is a service
                ' other than the seña service when USA DECIMALES CONCEPTO is above 0. The second
                ' is a non-stock product when PRODUCTO CANTIDAD CON DECIMALES is "SI". Otherwise
                ' only integers ("I") are accepted. The plain And evaluates both of its sides.
                If (Cls.FacturaLinea.servicio_id > 0 And Cls.FacturaLinea.servicio_id <> Cls.ServicioSenia.id AndAlso CInt(usaDecimales) > 0) OrElse (Not Cls.FacturaLinea.Producto.es_producto_stk AndAlso parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO", "SI: si es sistema maneja cantidades de productos con decimales, NO: si solo maneja cantidades entera").Equals("SI")) Then
                    tipoCant = "D"
                End If

                Dim frmCant As New FrmIngresar("Indique a cuantas líneas desea aplicar el nuevo importe: ", _
                                              "Cantidad", _
                                              cantLineas, tipoCant, cantLineas, _
                                              True, True)

                ClsEstilo.AplicarEstilo(frmCant, ClsVariablesSesion.Instancia)
                If frmCant.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Dim cantIngresada As Decimal
                    Dim nuevoImporte As Decimal

                    cantIngresada = frmCant.Tag
                    nuevoImporte = CDec(frm.Tag)

                    Dim lst As List(Of factura_linea)
                    lst = dgvFacturaLineas.CurrentRow.DataBoundItem.lstLineas

                    ' Consumes the requested quantity across the row's lines in order. Example:
                    ' lines of quantity 3 and 2 with 4 requested. The first line takes the new
                    ' price, leaving 1 to apply. The second line (2 > 1) is split: it keeps
                    ' quantity 1 with the new price. Its clone gets quantity 1 with the old price
                    ' and is added to the invoice.
                    While cantIngresada > 0 AndAlso lst.Any
                        Dim fLinea As factura_linea
                        fLinea = lst.First

                        If fLinea.cantidad > cantIngresada Then
                            Dim llNueva As factura_linea
                            ' The clone is taken before quantity and price change, so it keeps the
                            ' original price for the units left untouched.
                            llNueva = fLinea.Clone

                            fLinea.cantidad = cantIngresada
                            fLinea.precio = nuevoImporte
                            Cls.AdecuarImporteLinea(fLinea)

                            llNueva.cantidad -= cantIngresada
                            Cls.Factura.lst_FacturaLinea.Add(llNueva)
                            ' Both halves of a split get their financed-amount additional
                            ' recomputed, because each now has its own subtotal.
                            SetearImporteFinanciadoConcepto(fLinea)
                            SetearImporteFinanciadoConcepto(llNueva)
                            cantIngresada = 0
                        Else
                            fLinea.precio = nuevoImporte
                            Cls.AdecuarImporteLinea(fLinea)
                            SetearImporteFinanciadoConcepto(fLinea)
                            cantIngresada -= fLinea.cantidad
                        End If
                        ' Dropping the processed line from the row's list moves First to the next
                        ' line. The line itself stays in Cls.Factura.lst_FacturaLinea.
                        lst.Remove(fLinea)
                    End While
                    boolCambio = True
                End If
            Else
                factLinea.precio = frm.Tag

                Cls.AdecuarImporteLinea(Cls.FacturaLinea)
                SetearImporteFinanciadoConcepto(Cls.FacturaLinea)
                boolCambio = True
            End If
        Else
            factLinea = Nothing
            boolCambio = False
        End If

        Return boolCambio
    End Function


    ''' <summary>
    ''' Acts only on service lines of a credit note and stores the financed amount as a negative
    ''' additional. For a concept with an account, the ratio is the source invoice's total financed
    ''' additionals over its total. Otherwise, the ratio is the referenced line's financed
    ''' additional over its subtotal. Example: a 10% ratio and a line subtotal of -200 give -20. Abs
    ''' makes the result negative whatever the input signs.
    ''' </summary>
    Private Sub SetearImporteFinanciadoConcepto(fl As factura_linea)
        If fl IsNot Nothing AndAlso fl.servicio_id <> 0 AndAlso Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
            Dim porceImporteFinanciado As Decimal = 0

            If fl.Servicio.cuenta_id > 0 Then
                Dim totalFact = Cls.FacturaDeNota.v_TotalFactura
                ' A zero total leaves the ratio at 0, so the additional becomes 0 instead of
                ' dividing by zero.
                If totalFact <> 0 Then
                    porceImporteFinanciado = Cls.FacturaDeNota.lst_FacturaLinea.Sum(Function(x) x.vAdicImporteFinanciado) / totalFact
                End If
            ElseIf fl.CredDeb IsNot Nothing AndAlso fl.CredDeb.Factura_linea IsNot Nothing AndAlso fl.CredDeb.Factura_linea.v_Subtotal <> 0 Then
                porceImporteFinanciado = fl.CredDeb.Factura_linea.vAdicImporteFinanciado / fl.CredDeb.Factura_linea.v_Subtotal
            End If

            Dim importeFinanciado = Math.Abs(fl.v_Subtotal) * Math.Abs(porceImporteFinanciado)
            fl.setAdicional(factura_linea.vNombreAdicImporteFinanciado, importeFinanciado * -1)
        End If
    End Sub

    ''' <summary>
    ''' Works only with exactly one selected row. Because of OrElse, the authorization dialog
    ''' appears only when the user lacks the CAMBIAR DESCRIPCION FACTURA permission.
    ''' </summary>
    Private Sub btnModificarDescripcion_Click(sender As Object, e As EventArgs) Handles btnModificarDescripcion.Click
        If dgvFacturaLineas.SelectedRows.Count = 1 Then
            Dim frmPass As New FrmAutorizar(ClsVariablesSesion.Instancia, "CAMBIAR DESCRIPCION FACTURA", "")

            If usuario_autorizado.EstaAutorizado("CAMBIAR DESCRIPCION FACTURA",
                                                    "Permite cambiar la descripción de una línea de factura.", 0) OrElse frmPass.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim frm As New FrmIngresar("Ingrese la nueva descripción: ", "Descripción", Cls.FacturaLinea.descripcion, "V"c, 0, True, True)
                ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
                If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                    If Me.dgvFacturaLineas.CurrentRow.DataBoundItem.cant > 1 Then
                        Dim cantLineas As Decimal

                        cantLineas = dgvFacturaLineas.CurrentRow.DataBoundItem.cant
                        Dim usaDecimales As String
                        usaDecimales = parametro.GetValor("USA DECIMALES CONCEPTO", "0", "1 = Permite indicar la cantidad en decimales de un concepto en la factura. 0 = No permite cantidad en decimales")


                        Dim tipoCant As String
                        tipoCant = "I"
                        If (Cls.FacturaLinea.servicio_id > 0 And Cls.FacturaLinea.servicio_id <> Cls.ServicioSenia.id AndAlso CInt(usaDecimales) > 0) OrElse (Not Cls.FacturaLinea.Producto.es_producto_stk AndAlso parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO", "SI: si es sistema maneja cantidades de productos con decimales, NO: si solo maneja cantidades entera").Equals("SI")) Then
                            tipoCant = "D"
                        End If

                        Dim frmCant As New FrmIngresar("Indique a cuantas líneas desea aplicar la nueva descripción: ", _
                                                      "Cantidad", _
                                                      cantLineas, tipoCant, cantLineas, _
                                                      True, True)

                        ClsEstilo.AplicarEstilo(frmCant, ClsVariablesSesion.Instancia)
                        If frmCant.ShowDialog = Windows.Forms.DialogResult.OK Then
                            Dim cantIngresada As Decimal

                            cantIngresada = frmCant.Tag

                            Dim lst As List(Of factura_linea)
                            lst = dgvFacturaLineas.CurrentRow.DataBoundItem.lstLineas

                            ' Same front-to-back split as the price change. Lines fully covered
                            ' take the new description. The line where the quantity ends is
                            ' cloned, and the clone keeps the old description for the remaining
                            ' units.
                            While cantIngresada > 0 AndAlso lst.Any
                                Dim fLinea As factura_linea
                                fLinea = lst.First

                                If fLinea.cantidad > cantIngresada Then
                                    Dim llNueva As factura_linea
                                    llNueva = fLinea.Clone

                                    fLinea.cantidad = cantIngresada
                                    fLinea.descripcion = frm.Tag

                                    llNueva.cantidad -= cantIngresada
                                    Cls.Factura.lst_FacturaLinea.Add(llNueva)
                                    cantIngresada = 0
                                Else
                                    fLinea.descripcion = frm.Tag
                                    cantIngresada -= fLinea.cantidad
                                End If
                                lst.Remove(fLinea)
                            End While
                        End If
                    Else
                        Cls.FacturaLinea.descripcion = frm.Tag
                    End If
                    ' The grid is rebuilt only when the description dialog was accepted, including
                    ' when the quantity dialog was then cancelled.
                    Me.actualizarLineas()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gathers every line behind every selected row, so a multi-row delete removes whole groups.
    ''' </summary>
    Private Sub btnEliminarLinea_Click(sender As Object, e As EventArgs) Handles btnEliminarLinea.Click
        Dim lst As New List(Of factura_linea)
        For Each item As DataGridViewRow In Me.dgvFacturaLineas.SelectedRows
            lst.AddRange(item.DataBoundItem.lstLineas)
        Next

        ' With a single row, the user chooses how many units to remove. The quantity type is
        ' decided from the first line of that row.
        If dgvFacturaLineas.SelectedRows.Count = 1 Then
            Dim cantLineas As Decimal

            cantLineas = dgvFacturaLineas.CurrentRow.DataBoundItem.cant
            Dim usaDecimales As String
            usaDecimales = parametro.GetValor("USA DECIMALES CONCEPTO", "0", "1 = Permite indicar la cantidad en decimales de un concepto en la factura. 0 = No permite cantidad en decimales")


            Dim tipoCant As String
            tipoCant = "I"
            If (lst.First.servicio_id > 0 And lst.First.servicio_id <> Cls.ServicioSenia.id AndAlso CInt(usaDecimales) > 0) OrElse (Not lst.First.Producto.es_producto_stk AndAlso parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO", "SI: si es sistema maneja cantidades de productos con decimales, NO: si solo maneja cantidades entera").Equals("SI")) Then
                tipoCant = "D"
            End If

            Dim frm As New FrmIngresar("Indique la cantidad a eliminar: ", _
                                       "Cantidad", _
                                       cantLineas, tipoCant, cantLineas, _
                                       True, True)

            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim cantIngresada As Decimal

                cantIngresada = frm.Tag

                ' Lines fully covered are removed from the invoice, and the line where the
                ' quantity ends is only reduced. Example: lines of 2 and 3 with 4 removed. The
                ' first line is deleted, leaving 2 to remove, and the second drops to 1.
                While cantIngresada > 0 AndAlso lst.Any
                    Dim fLinea As factura_linea
                    fLinea = lst.First

                    If fLinea.cantidad > cantIngresada Then
                        fLinea.cantidad -= cantIngresada
                        cantIngresada = 0
                    Else
                        cantIngresada -= fLinea.cantidad
                        Cls.Factura.lst_FacturaLinea.Remove(fLinea)
                    End If
                    lst.Remove(fLinea)
                End While
            End If
        Else

            If MessageBox.Show(String.Format("¿Esta seguro que desea quitar las {0} líneas seleccionadas?", lst.Count), "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                ' Removes every invoice line that belongs to any selected row, once the user
                ' confirms.
                Cls.Factura.lst_FacturaLinea.RemoveAll(Function(item As factura_linea) lst.Contains(item))
            End If
        End If
        ' Runs even when a dialog was cancelled, so the grid always reflects the current line
        ' list.
        Me.actualizarLineas()
    End Sub

#End Region


#Region "PAGOS"

    ''' <summary>
    ''' Adding is always allowed. Deleting and modifying need a current row. Modifying is blocked
    ''' for a CTA CTE payment on a credit note. Vuelto is enabled only when CalcularDiferencia
    ''' returns a negative value.
    ''' </summary>
    Private Sub cmsPagos_Opening(sender As Object, e As CancelEventArgs) Handles cmsPagos.Opening
        btnAgregarPago.Enabled = True
        btnVuelto.Enabled = False

        If dgvPago.CurrentRow IsNot Nothing Then

            btnEliminarPago.Enabled = True

            btnModificarPago.Enabled = Cls.Factura.tipo_factura.Trim.ToUpper <> "NOTA DE CREDITO" OrElse DirectCast(dgvPago.CurrentRow.DataBoundItem, pago).Forma_pago.tipo.Trim.ToUpper <> "CTA CTE"

            If CalcularDiferencia() < 0 Then
                btnVuelto.Enabled = True
            End If
        Else
            btnEliminarPago.Enabled = False
            btnModificarPago.Enabled = False
        End If

    End Sub

    Private Sub btnAgregarPago_Click(sender As Object, e As EventArgs) Handles btnAgregarPago.Click

        ' An invoice created from a prefactura, but not a prefactura itself, needs the MODIFICAR
        ' PAGO DE PREFACTURA permission or an authorization dialog before a payment can be added.
        If Cls.Factura.Prefactura.id > 0 And (Not Cls.Factura.v_isPreFactura) Then
            Dim frmPass = New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PAGO DE PREFACTURA", "")
            If usuario_autorizado.EstaAutorizado("MODIFICAR PAGO DE PREFACTURA", 0) OrElse frmPass.ShowDialog = Windows.Forms.DialogResult.OK Then
            Else
                Exit Sub
            End If
        End If
        Dim frmP As Form = New FrmPago(Cls.Factura, Nothing, CalcularDiferencia, True, 1)

        frmP.MdiParent = Nothing
        Dim frm As FrmPago = DirectCast(frmP, FrmPago)
        ' For a prefactura, the conciliation flag comes from the existing payments. Any payment
        ' form with operacion_conciliada "SI" gives True. Otherwise, any "NO" gives False.
        ' Otherwise it is Nothing. Other invoices use their own conciliado value.
        If Cls.Factura.v_isPreFactura Then
            'ACA NO ES NECESARIO EL MODO CLONA PERMISOS
            If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                frm.Conciliado = True
            Else
                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                    frm.Conciliado = False
                Else
                    frm.Conciliado = Nothing
                End If
            End If
        Else
            frm.Conciliado = Cls.Factura.conciliado
        End If
        ' " CHEQUE" is appended only when PermiteCheques is true.
        frm.ComprobanteFormaPago = Cls.Factura.tipo_factura & IIf(PermiteCheques, " CHEQUE", "")
        ' Clears only the typed alias; frmP still refers to the same dialog.
        frm = Nothing

        ' The accepted dialog hands back the new payment in Tag. It is linked to the invoice and
        ' its amount is adjusted before it is added to lst_Pago. Card interest is reapplied once
        ' the binding shows the new list.
        If frmP.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Cls.Pago = frmP.Tag
            Cls.Pago.Factura = Cls.Factura
            Cls.AdecuarImportePago()
            Cls.Factura.lst_Pago.Add(Cls.Pago)
            bgsPagos.ResetBindings(False)
            Cls.AplicarInteresesTarjeta()
            ' actualizarLineas runs with recalcularPagosCredito off. The Finally block turns it
            ' back on even if the refresh throws.
            Me.recalcularPagosCredito = False
            Try
                Me.actualizarLineas()
            Finally
                Me.recalcularPagosCredito = True
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Edits the payment bound to the current row. Nothing is added to lst_Pago, so after OK only
    ''' amounts, bindings, interest and lines are refreshed.
    ''' </summary>
    Private Sub btnModificarPago_Click(sender As Object, e As EventArgs) Handles btnModificarPago.Click
        If Me.dgvPago.CurrentRow IsNot Nothing Then
            Cls.Pago = dgvPago.CurrentRow.DataBoundItem
            Dim frmP As Form
            ' Invoices created from a prefactura use FrmPagoFactura with the payment's current
            ' amount. Other invoices use FrmPago with the outstanding difference from
            ' CalcularDiferencia.
            If Cls.Factura.Prefactura.id > 0 And (Not Cls.Factura.v_isPreFactura) Then
                frmP = New FrmPagoFactura(ClsVariablesSesion.Instancia, Cls.Pago, Cls.Pago.importe, True)
                Dim frmFact As FrmPagoFactura = DirectCast(frmP, FrmPagoFactura)
                If Cls.Factura.v_isPreFactura Then
                    'ACA NO ES NECESARIO EL MODO CLONA PERMISOS
                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                        frmFact.Conciliado = True
                    Else
                        If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                            frmFact.Conciliado = False
                        Else
                            frmFact.Conciliado = Nothing
                        End If
                    End If
                Else
                    frmFact.Conciliado = Cls.Factura.conciliado
                End If

                frmFact.ComprobanteFormaPago = Cls.Factura.tipo_factura

                frmFact = Nothing
            Else
                frmP = New FrmPago(Cls.Factura, Cls.Pago, CalcularDiferencia, True, 1)
                Dim frmPag As FrmPago = DirectCast(frmP, FrmPago)
                If Cls.Factura.v_isPreFactura Then
                    'ACA NO ES NECESARIO EL MODO CLONA PERMISOS
                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                        frmPag.Conciliado = True
                    Else
                        If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                            frmPag.Conciliado = False
                        Else
                            frmPag.Conciliado = Nothing
                        End If
                    End If
                Else
                    frmPag.Conciliado = Cls.Factura.conciliado
                End If

                frmPag.ComprobanteFormaPago = Cls.Factura.tipo_factura

                frmPag = Nothing
            End If
            frmP.MdiParent = Nothing
            Dim frm As FrmPago = DirectCast(frmP, FrmPago)
            If Cls.Factura.v_isPreFactura Then
                'ACA NO ES NECESARIO EL MODO CLONA PERMISOS
                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                    frm.Conciliado = True
                Else
                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                        frm.Conciliado = False
                    Else
                        frm.Conciliado = Nothing
                    End If
                End If
            Else
                frm.Conciliado = Cls.Factura.conciliado
            End If

            frm.ComprobanteFormaPago = Cls.Factura.tipo_factura

            frm = Nothing
            ' Only the accepted dialog triggers the refresh. The refresh uses the same
            ' recalcularPagosCredito guard as adding a payment.
            If frmP.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Cls.AdecuarImportePago()

                bgsPagos.ResetBindings(False)
                Cls.AplicarInteresesTarjeta()
                Me.recalcularPagosCredito = False
                Try
                    Me.actualizarLineas()
                Finally
                    Me.recalcularPagosCredito = True
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletion uses the same prefactura permission gate as adding a payment.
    ''' </summary>
    Private Sub btnEliminarPago_Click(sender As Object, e As EventArgs) Handles btnEliminarPago.Click
        If Me.dgvPago.SelectedRows.Count > 0 Then
            If Cls.Factura.Prefactura.id > 0 And (Not Cls.Factura.v_isPreFactura) Then
                Dim frmPass = New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PAGO DE PREFACTURA", "")
                If usuario_autorizado.EstaAutorizado("MODIFICAR PAGO DE PREFACTURA", 0) OrElse frmPass.ShowDialog = Windows.Forms.DialogResult.OK Then
                Else
                    Exit Sub
                End If
            End If
            ' The bound items are copied first, so lst_Pago is not changed while SelectedRows is
            ' being enumerated.
            Dim lstEliminar As New List(Of Object)
            For Each row As DataGridViewRow In Me.dgvPago.SelectedRows
                If row.DataBoundItem IsNot Nothing Then
                    lstEliminar.Add(row.DataBoundItem)
                End If
            Next
            For Each item As Object In lstEliminar
                ' Every selected payment is removed before a single binding refresh and interest
                ' recalculation.
                Cls.Factura.lst_Pago.Remove(item)
            Next
            bgsPagos.ResetBindings(False)
            Cls.AplicarInteresesTarjeta()
            Me.recalcularPagosCredito = False
            Try
                Me.actualizarLineas()
            Finally
                Me.recalcularPagosCredito = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The payment total is recomputed after every rebind, including each ResetBindings call made
    ''' by the payment handlers.
    ''' </summary>
    Private Sub dgvPago_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvPago.DataBindingComplete
        CalcularTotalPago()
    End Sub

#End Region

End Class
