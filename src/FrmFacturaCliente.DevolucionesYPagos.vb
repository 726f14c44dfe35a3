' Checks on returns and payments for a customer invoice, with the user's answers stored as extra
' values on Cls.Factura. TratarOrdenesDevueltas stores under orden_devuelta_id the ids of fully
' returned work orders the user agrees to send back to SUPERVISADA. TratarProductosDevueltos reads
' that value, so it should run afterwards, and asks for a deposit for the other lines under
' deposito_devolucion_id. ValidarDevolucionLineasConEntrega and FacturaSinStock are yes/no checks
' on the lines. ControlarPagos reopens the payment form for each incomplete payment and, if
' anything was edited, restarts the save.
Option Compare Text
Imports modFunciones
Imports modEntities
Imports MySql.Data.MySqlClient
Imports modEstilos
Imports System.Drawing.Printing
Imports Telerik.Reporting
Imports modReportes
Imports Telerik.Reporting.Processing
Imports Telerik.ReportViewer.WinForms
Imports modPermisos
Imports modFiscal
Imports modStock
Imports System.Transactions
Imports modTesoreria
Imports modProduccion
Imports Telerik.WinControls.UI
Imports modReporte
Imports modImagenes
Imports modServicios

Partial Public Class FrmFacturaCliente
    Inherits Form

#Region "Funcionalidad de DevolverEntidad"
    Private Sub TratarOrdenesDevueltas()
        ' Cleared first so an id list left from an earlier attempt never survives when no order
        ' qualifies or the user answers No.
        Cls.Factura.setAdicional("orden_devuelta_id", "")
        ' Only lines tied to an order of the session's branch count; lines from other branches or
        ' with no order never trigger the prompt.
        If Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.orden_id > 0 AndAlso x.Orden.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) Then
            Dim lst_ordenes_completamente_devueltas As New List(Of orden), total_producto As Decimal
            ' Grouping by orden_id gives one orden per distinct order, taken from the first line
            ' of each group.
            Dim lstOrden As List(Of orden) = (From x In Cls.Factura.lst_FacturaLinea
                                              Where x.orden_id > 0 AndAlso x.Orden.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                                              Group By x.orden_id Into Group
                                              Select Group.First.Orden).ToList
            For Each orden As orden In lstOrden
                ' An order is fully returned when its non-annulled services (one unit each) plus
                ' its non-annulled product quantities equal the summed quantities of the lines for
                ' that order; e.g. 2 services and products of 3 and 1.5 give 6.5, so lines
                ' totalling 6.5 match and 6 does not.
                Dim cant_servicios As Decimal = orden.lst_OrdenTrabajo.FindAll(Function(x) x.vAnulado = False).Count
                Dim cant_producs As Decimal = orden.lst_OrdenProducto_stk.FindAll(Function(x) x.vAnulado = False).Sum(Function(x) x.cantidad)
                total_producto = cant_producs + cant_servicios
                Dim cant_facturar As Decimal = Cls.Factura.lst_FacturaLinea.FindAll(Function(x) x.orden_id = orden.id).Sum(Function(x) x.cantidad)
                If total_producto = cant_facturar Then
                    lst_ordenes_completamente_devueltas.Add(orden)
                End If
            Next
            If lst_ordenes_completamente_devueltas.Count > 0 Then
                Dim msg As String = "Las órdenes de trabajo Nro: " & String.Join(", ", (From x In lst_ordenes_completamente_devueltas
                                                                                        Select x.nro_orden)) +
                                                                         " serán devueltas en su totalidad. ¿Desea volverlas al estado SUPERVISADA? Sus productos volverán al depósito de la orden."
                ' No is the default button, so pressing Enter leaves orden_devuelta_id empty.
                If MessageBox.Show(msg, "", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    ' Str puts a leading space before positive numbers, hence Trim;
                    ' TratarProductosDevueltos reads these ids back by splitting on '|'.
                    Cls.Factura.setAdicional("orden_devuelta_id", (From pp In lst_ordenes_completamente_devueltas
                                                                   Select Str(pp.id).Trim).ToArray)
                End If
            End If
        End If
    End Sub


    Private Function TratarProductosDevueltos() As Boolean
        ' Reset so a deposit chosen in an earlier attempt is not reused.
        Cls.Factura.setAdicional("deposito_devolucion_id", "")
        Dim Adicional As String = Cls.Factura.getAdicional("orden_devuelta_id")
        Dim lst_ove As New List(Of Integer)
        If Not String.IsNullOrWhiteSpace(Adicional) Then
            ' CInt throws on any piece that is not numeric, so the value must hold only ids
            ' separated by '|'.
            lst_ove = Adicional.Split("|"c).Select(Function(x) CInt(x.Trim)).ToList
        End If


        ' Any line whose order was not marked as returned, including lines with orden_id 0, needs
        ' a deposit; when every line belongs to a returned order no prompt appears.
        If Cls.Factura.lst_FacturaLinea.Exists(Function(x) lst_ove.Contains(x.orden_id) = False) Then
            ' Offers only deposits of the session's branch whose sector type is VENTA; Option
            ' Compare Text makes that comparison ignore case.
            Dim depositos As List(Of deposito) = ClsEnumerados.Instancia.lst_Deposito.
                                            FindAll(Function(x) x.Sector.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id And
                                                                x.Sector.tipo = "VENTA")
            Dim msg As String = "Indique el depósito para los productos "
            If lst_ove.Count > 0 Then
                msg += "restantes "
            End If
            msg += "que serán reingresados:"
            Dim iu As New FrmIngresar(msg, "Depósito", depositos, "id", "nombre", "")
            ClsEstilo.AplicarEstilo(iu, ClsVariablesSesion.Instancia)
            If iu.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The dialog hands back the chosen deposito in its Tag; only its id is stored.
                Cls.Factura.setAdicional("deposito_devolucion_id", CType(iu.Tag, deposito).id)
            Else
                MessageBox.Show("Debe indicar el depósito para los productos.",
                                "Atención",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Without a deposit the caller's save is stopped.
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' En una nota de crédito, las líneas cuya orden de entrega todavía no se entregó (sin remito) no vuelven al stock:
    ''' su entrega se anula al guardar (AnularOrdenesEntregaLineas). Se pide confirmarlo.
    ''' </summary>
    Private Function ValidarDevolucionLineasConEntrega() As Boolean
        ' Lines marked 'D' are skipped; a line is pending when one of its delivery lines is not
        ' annulled and has no remito line yet (remito_linea_id = 0).
        Dim pendientes As List(Of factura_linea) = Cls.Factura.lst_FacturaLinea.FindAll(
            Function(fl) fl.EstadoFila <> "D" AndAlso fl.lst_OrdenEntregaLinea IsNot Nothing AndAlso
                         fl.lst_OrdenEntregaLinea.Exists(Function(oel) Not oel.vEstaAnulada AndAlso oel.remito_linea_id = 0))
        If pendientes.Count = 0 Then Return True
        Dim msg As String = "Las líneas " & String.Join(", ", pendientes.Select(Function(fl) fl.descripcion).Distinct) &
                            " tienen entregas pendientes, que se anularán. ¿Desea continuar?"
        ' No is the default button, so only an explicit Yes lets the save continue.
        Return MessageBox.Show(msg, "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function
#End Region


    Private Function FacturaSinStock() As Boolean
        Dim factura = Cls.Factura
        ' True when a product line (not a service) lacks its stock source: a stock-tracked product
        ' with producto_stk_id 0, or a non-stock product with deposito_id 0.
        If factura.lst_FacturaLinea.Find(Function(x) x.producto_id > 0 AndAlso
                                                     x.servicio_id = 0 AndAlso
                                                     (
                                                     (x.Producto.es_producto_stk AndAlso x.producto_stk_id = 0) OrElse
                                                     (x.Producto.es_producto_stk = False AndAlso x.deposito_id = 0)
                                                     )) IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True when the save may go on; False when a payment form was cancelled or the save
    ''' was restarted here. sender and e are only passed on to btnGuardar_Click.
    ''' </summary>
    Private Function ControlarPagos(sender As System.Object, e As System.EventArgs) As Boolean
        Dim haveChange As Boolean = False

        Dim factura = Cls.Factura
        ' Option Compare Text makes this match 'x' as well.
        If cbxTipo.Text = "X" Then ' Presupuesto no tiene pagos
            Return True
        End If

        ' Card payments are reopened only when the invoice reports incomplete card data; each card
        ' payment with no lote or with cupon 0 gets its own FrmPago.
        If Cls.Factura.v_isHavePagoTarjeta AndAlso Cls.Factura.v_isHaveCompleteDataPagoTarjeta = False Then
            For Each pagoAux As pago In Cls.Factura.lst_Pago.Where(Function(Paux) Paux.Forma_pago.nombre.ToLower.Contains("tarjeta") And
                                                                                    (Paux.PagoTarjeta.Lote_ Is Nothing Or Paux.PagoTarjeta.cupon = 0)).ToList
                haveChange = True
                Dim fpago = New FrmPago(ClsVariablesSesion.Instancia, pagoAux, False, 0D, Nothing, False, False, Date.MinValue, True, Cls.Factura.Cliente, False, Nothing)
                Dim f As Form = ClsPermisos.loadForm(fpago, False)
                Dim fp = CType(f, FrmPago)

                ' For a pre-invoice, any payment form marked conciliated 'SI' wins over one marked
                ' 'NO'; with neither, Conciliado is Nothing. Otherwise the invoice's own flag is
                ' used. Every loop below repeats this rule.
                If Cls.Factura.v_isPreFactura Then
                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                        fp.Conciliado = True
                    ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                        fp.Conciliado = False
                    Else
                        fp.Conciliado = Nothing
                    End If
                Else
                    fp.Conciliado = Cls.Factura.conciliado
                End If
                ' VENTA invoices reach FrmPago as FACTURA; other types pass their own
                ' tipo_factura.
                If Cls.Factura.tipo_factura = "VENTA" Then
                    fp.ComprobanteFormaPago = "FACTURA"
                Else
                    fp.ComprobanteFormaPago = Cls.Factura.tipo_factura
                End If
                ' Cleared because a form that is an MDI child cannot be shown as a modal dialog.
                f.MdiParent = Nothing
                If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                    bgsPagos.ResetBindings(False)
                Else
                    ' Cancelling any payment form aborts the whole check.
                    Return False
                End If
            Next
        End If
        'Controlar cheque de tercero
        For Each pagoAux As pago In Cls.Factura.lst_Pago.Where(Function(Paux) (Paux.Forma_pago.tipo.ToUpper = "CHEQUE TERCERO" OrElse
                                                                                                    Paux.Forma_pago.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO") And
                                                                                    Paux.ChequeMovimiento.Cheque.vDatosCargados = False).ToList
            ' Third-party cheques, paper or e-cheq, whose cheque data is not loaded are reopened
            ' one by one with the same rules.
            haveChange = True
            Dim fpago = New FrmPago(ClsVariablesSesion.Instancia, pagoAux, False, 0D, Nothing, False, False, Date.MinValue, True, Cls.Factura.Cliente, False, Nothing)
            Dim f As Form = ClsPermisos.loadForm(fpago, False)
            Dim fp = CType(f, FrmPago)
            If Cls.Factura.v_isPreFactura Then
                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                    fp.Conciliado = True
                ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                    fp.Conciliado = False
                Else
                    fp.Conciliado = Nothing
                End If
            Else
                fp.Conciliado = Cls.Factura.conciliado
            End If
            If Cls.Factura.tipo_factura = "VENTA" Then
                fp.ComprobanteFormaPago = "FACTURA"
            Else
                fp.ComprobanteFormaPago = Cls.Factura.tipo_factura
            End If
            f.MdiParent = Nothing
            If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                bgsPagos.ResetBindings(False)
            Else
                Return False
            End If
        Next
        'Controlamos que el importe total de monedas extranjeras coincida con paguemos
        For Each pag As pago In Cls.Factura.lst_Pago.Where(Function(pagX) pagX.Forma_pago.tipo.ToLower.Contains("efectivo") And
                                                              pagX.Forma_pago.moneda_id <> ClsEnumerados.tipoMonedaEnum.Pesos)
            ' Foreign-currency cash must have banknote denominations adding up to the amount; e.g.
            ' importe 150 with bills of 100 and 20 sums 120, so the form reopens.
            If pag.v_lst_Billete.Sum(Function(x) x.denominacion) <> pag.importe Then
                haveChange = True
                Dim fpago = New FrmPago(ClsVariablesSesion.Instancia, pag, False, 0D, Nothing, False, False, Date.MinValue, True, Cls.Factura.Cliente, False, Nothing)
                Dim f As Form = ClsPermisos.loadForm(fpago, False)
                Dim fp = CType(f, FrmPago)
                If Cls.Factura.v_isPreFactura Then
                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                        fp.Conciliado = True
                    ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                        fp.Conciliado = False
                    Else
                        fp.Conciliado = Nothing
                    End If
                Else
                    fp.Conciliado = Cls.Factura.conciliado
                End If
                If Cls.Factura.tipo_factura = "VENTA" Then
                    fp.ComprobanteFormaPago = "FACTURA"
                Else
                    fp.ComprobanteFormaPago = Cls.Factura.tipo_factura
                End If
                f.MdiParent = Nothing
                If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                    bgsPagos.ResetBindings(False)
                Else
                    Return False
                End If
            End If
        Next
        For Each pag As pago In Cls.Factura.lst_Pago.Where(Function(pagX) pagX.Forma_pago.tipo.ToLower = "retencion")
            Dim pagR As pago_retencion = pag.PagoRetencion
            ' A retention is incomplete when its number is blank, its Retencion id is 0 or its net
            ' amount is 0; Or evaluates all three.
            If pagR.nro_retencion.Trim.Length = 0 Or pagR.Retencion.id = 0 Or pagR.importe_neto = 0 Then
                haveChange = True
                Dim fret = New FrmPago(ClsVariablesSesion.Instancia, pag, False, 0D, Nothing, False, False, Date.MinValue, True, Cls.Factura.Cliente, False, Nothing)
                Dim f As Form = ClsPermisos.loadForm(fret, False)
                Dim fp = CType(f, FrmPago)
                If Cls.Factura.v_isPreFactura Then
                    If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                        fp.Conciliado = True
                    ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                        fp.Conciliado = False
                    Else
                        fp.Conciliado = Nothing
                    End If
                Else
                    fp.Conciliado = Cls.Factura.conciliado
                End If
                If Cls.Factura.tipo_factura = "VENTA" Then
                    fp.ComprobanteFormaPago = "FACTURA"
                Else
                    fp.ComprobanteFormaPago = Cls.Factura.tipo_factura
                End If
                f.MdiParent = Nothing
                If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                    bgsPagos.ResetBindings(False)
                Else
                    Return False
                End If
            End If
        Next
        ' After any correction the save handler runs again from the start with the updated
        ' payments, and False stops the current save from going on.
        If haveChange = True Then
            btnGuardar_Click(sender, e)
            Return False
        End If
        Return True
    End Function
End Class
