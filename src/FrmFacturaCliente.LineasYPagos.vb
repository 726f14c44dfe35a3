' Handles the line and payment sections of the customer invoice form: the line handlers add, edit,
' discount or remove entries in Cls.Factura.lst_FacturaLinea through Cls.FacturaLinea, and the
' payment handlers add, edit or remove entries in Cls.Factura.lst_Pago through Cls.Pago and
' bgsPagos. After any change the handlers call ActualizarLineas, which rebuilds the grid and runs
' CalcularTotalPago; that runs CalcularTotalFactura and then CalcularDiferencia. The form fields
' Total, TotalPromo, TotalPedido, TotalPago and TotalIntereses carry the totals between these
' calculations. Under Option Compare Text, string comparisons with = and <>, such as EstadoFila <>
' "D", ignore case, while Equals and Contains calls do not.
Option Compare Text
Imports modEntities
Imports modTesoreria
Imports modFunciones
Imports modPermisos
Imports modEstilos

Partial Public Class FrmFacturaCliente
    Inherits System.Windows.Forms.Form


#Region "Lineas"

    ''' <summary>
    ''' Changes the quantity of the selected line and rescales its unit-based amounts. After the
    ''' change the edit dialog is disposed.
    ''' </summary>
    Private Sub btnModificarCantidad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificarCantidad.Click
        ' And binds tighter than Or, so this reads (service line that is not Cls.ServicioSenia) Or
        ' (product line with no stock item). Lines for the ServicioSenia service and lines tied to
        ' a stock item never reach the dialog. And and Or evaluate every operand.
        If Cls.FacturaLinea.servicio_id > 0 And Cls.FacturaLinea.servicio_id <> Cls.ServicioSenia.id Or (Cls.FacturaLinea.producto_id > 0 And Cls.FacturaLinea.producto_stk_id = 0) Then
            'se hace así por el problema de contabilidad. al dar de baja una linea el cls la pasa a estado borrado hasta que se impacta
            'en ese caso se vuelve a ingresar la misma cantidad que la gestión de line y se recalculan el resto de las variables

            Dim Cantidad As Decimal = 1
            ' Input mode for FrmIngresar: "D" where decimal quantities are allowed, "I" otherwise.
            Dim Letra As String

            ' The dialog shows the current quantity when it is positive and 1 otherwise.
            If Cls.FacturaLinea.cantidad > 0 Then
                Cantidad = Cls.FacturaLinea.cantidad
            End If

            ' The parameter's default is "0", and it is later converted with CInt, so the stored
            ' value has to be numeric.
            Dim usa_dec_cantidad_concepto As String = parametro.GetValor("USA DECIMALES CONCEPTO", "0", _
                         "1 = Permite indicar la cantidad en decimales de un concepto en la factura. 0 = No permite cantidad en decimales")


            ' Decimals are allowed for a service line (other than ServicioSenia) when "USA
            ' DECIMALES CONCEPTO" is above zero, or for a product that is not stock-managed when
            ' "PRODUCTO CANTIDAD CON DECIMALES" is exactly "SI". Equals is case-sensitive even
            ' under Option Compare Text.
            If (Cls.FacturaLinea.servicio_id > 0 And Cls.FacturaLinea.servicio_id <> Cls.ServicioSenia.id AndAlso CInt(usa_dec_cantidad_concepto) > 0) _
                OrElse (Cls.FacturaLinea.Producto.es_producto_stk = False AndAlso parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO", "SI: si es sistema maneja cantidades de productos con decimales, NO: si solo maneja cantidades entera").Equals("SI")) Then
                Letra = "D"
            Else
                Letra = "I"

            End If

            Dim FrmCantidad As New FrmIngresar("Indique la cantidad para la línea.", "Cantidad", Cantidad, Letra, Nothing, False, True)
            ClsEstilo.AplicarEstilo(FrmCantidad, ClsVariablesSesion.Instancia)

            ' The dialog returns the entered value in Tag. A cancelled dialog or a non-numeric Tag
            ' leaves the line untouched.
            If FrmCantidad.ShowDialog = Windows.Forms.DialogResult.OK AndAlso IsNumeric(FrmCantidad.Tag) Then
                'por el caso de la senia se adic
                Cls.FacturaLinea.bonificacion = Cls.FacturaLinea.vBonificacionUnitaria * FrmCantidad.Tag

                'Recalculo importe. el importe financiado
                Dim vTotalImporteFinanciadoNueva As Decimal = Cls.FacturaLinea.vAdicImporteFinanciado
                ' The financed surcharge is prorated per unit before the quantity is overwritten.
                ' For example, with a surcharge of 30, an old quantity of 3 and a new quantity of
                ' 5, the result is 30 / 3 * 5 = 50. When the old quantity is 0 the total is kept
                ' unchanged, which avoids a division by zero.
                If Cls.FacturaLinea.cantidad <> 0 Then
                    vTotalImporteFinanciadoNueva = Cls.FacturaLinea.vAdicImporteFinanciado / Cls.FacturaLinea.cantidad * FrmCantidad.Tag
                End If

                ' Stores the rescaled financed amount under the line's financed-surcharge
                ' additional key.
                Cls.FacturaLinea.setAdicional(factura_linea.vNombreAdicImporteFinanciado, vTotalImporteFinanciadoNueva)

                ' The quantity is assigned only after the bonus and the surcharge have been
                ' computed, because both use the old quantity.
                Cls.FacturaLinea.cantidad = FrmCantidad.Tag

                ' A quantity of zero takes the line out of the invoice list entirely, whatever its
                ' EstadoFila.
                If Cls.FacturaLinea.cantidad = 0 Then
                    Cls.Factura.lst_FacturaLinea.Remove(Cls.FacturaLinea)
                End If

                ' Rebuilding the grid and totals here depends on having a sender. A call with a
                ' Nothing sender skips the refresh.
                If sender IsNot Nothing Then
                    ActualizarLineas()
                End If
            End If
            FrmCantidad.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Lets the user choose how much of the customer's advance to use on the current advance line.
    ''' The amount is limited to the rounded credit balance in the line's journal entry.
    ''' </summary>
    Private Sub ModificarAnticipo()
        With Cls.FacturaLinea
            ' The credit balance is rounded to 2 decimals and made positive. For example, -500.004
            ' becomes 500.
            Dim vTotal As Decimal = Math.Round(.v_LibroDiario.v_ImporteAcreedor, 2)
            If vTotal < 0 Then vTotal *= -1
            ' Advance lines carry a negative price. The default shown is that price made positive,
            ' with 2 decimals like the available total.
            Dim FrmModificar As New FrmIngresar("Utilizar anticipos del cliente por un total de $" & vTotal, "Importe", Math.Round(.precio * -1, 2), "D", Nothing, True, True)
            ' The user's amount has its sign dropped. Any amount above the available total is sent
            ' to btnModificarImporte_Click instead of being stored.
            If FrmModificar.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim vTotalUtilizar As Decimal
                vTotalUtilizar = IIf(FrmModificar.Tag < 0, FrmModificar.Tag * -1, FrmModificar.Tag)
                If vTotalUtilizar > vTotal Then
                    btnModificarImporte_Click(Nothing, Nothing)
                Else
                    ' The price is stored as a negative amount. For example, entering 200 against
                    ' 500 available gives a price of -200.
                    .precio = vTotalUtilizar * -1
                    ActualizarLineas()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Edits the amount of a payment made with an advance credit note, capped at that note's first
    ''' line including VAT. If no matching note is found in Cls.lstNCAnticipos, nothing happens.
    ''' </summary>
    Private Sub ModificarAnticipoPago()
        Dim vNC As factura = Cls.lstNCAnticipos.Find(Function(x) x.id = Cls.Pago.Factura.id)
        If vNC IsNot Nothing Then
            Dim vFacLin As factura_linea = vNC.lst_FacturaLinea.First
            ' Cap example: with a price of 1000 and VAT of 21, the cap is Round(1000 * 121 / 100,
            ' 2) = 1210.
            Dim vToalL As Decimal = Math.Round((vFacLin.precio * (100 + vFacLin.iva)) / 100, 2)
            Dim FrmModificar As New FrmIngresar("Utilizar anticipos del cliente por un total de $" & vToalL, "Importe", Cls.Pago.importe, "D", Nothing, True, True)
            If FrmModificar.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim vMontoNew As Decimal = FrmModificar.Tag
                ' An amount above the cap reopens the whole dialog recursively. This repeats until
                ' the user enters an amount within the cap or cancels.
                If vMontoNew > vToalL Then
                    ModificarAnticipoPago()
                Else
                    ' Refreshes the payment binding and recalculates the invoice totals directly,
                    ' rather than going through ActualizarLineas.
                    Cls.Pago.importe = vMontoNew
                    bgsPagos.ResetBindings(False)
                    CalcularTotalFactura()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps Cls.FacturaLinea in step with the grid. The line is set only when exactly one row is
    ''' selected, and it is cleared for zero or several selected rows.
    ''' </summary>
    Private Sub dgvLineas_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvLineas.SelectionChanged
        If dgvLineas.SelectedRows.Count = 1 Then
            ' DataBoundItem is read as Object, so the promocion_linea_id access below is
            ' late-bound.
            Dim factLinea As Object = dgvLineas.CurrentRow.DataBoundItem
            ' The row's line object is read from the hidden colFacturaLinea cell rather than from
            ' the bound item.
            Cls.FacturaLinea = dgvLineas.CurrentRow.Cells(colFacturaLinea.Index).Value
            ' Selecting a row with a promotion removes that promotion line from
            ' Cls.lst_PromocionesSeleccionada.
            If factLinea.promocion_linea_id > 0 Then
                Cls.lst_PromocionesSeleccionada.Remove(Cls.FacturaLinea.Promocion_linea)
            End If
        Else
            Cls.FacturaLinea = Nothing
        End If
        ' The promotion button follows any selection, even a selection of several rows.
        btnPromocion.Enabled = dgvLineas.SelectedRows.Count <> 0
    End Sub
    ''' <summary>Vuelve a armar la grilla de líneas desde la factura y recalcula los totales.</summary>
    Private Sub ActualizarLineas()
        Cls.ActualizarGrilla(dgvLineas)
        ' CalcularTotalPago also runs CalcularTotalFactura and CalcularDiferencia, so this one
        ' call refreshes every total label.
        CalcularTotalPago()
    End Sub

    Private Sub btnAgregarDesc_Click(sender As Object, e As EventArgs) Handles btnAgregarDesc.Click
        ' Needs a single selected row and the "MODIFICAR DESCRIPCION DE LINEA" permission.
        ' Otherwise the click does nothing.
        If dgvLineas.SelectedRows.Count = 1 AndAlso ClsPermisos.EstaAutorizadoPara(ClsVariablesSesion.Instancia.Usuario, "MODIFICAR DESCRIPCION DE LINEA", True) Then
            ' The dialog is prefilled with the current line's description.
            Dim frm As New FrmIngresar("Ingrese la nueva descripción:", "Descripción", Cls.FacturaLinea.descripcion, "S"c, 0, True, False)
            ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
            If frm.ShowDialog = DialogResult.OK Then
                ' La descripción va a todas las unidades que agrupa la fila.
                For Each fl As factura_linea In dgvLineas.CurrentRow.Cells(colLstLineas.Index).Value
                    fl.descripcion = frm.Tag
                Next
                ActualizarLineas()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pressing Enter in the product code box runs the stock search. Setting Handled stops the
    ''' Enter key from being processed further by the text box.
    ''' </summary>
    Private Sub txtCodigoProducto_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtCodigoProducto.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            btnBuscarProductoStk_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Opens the stock dialog filtered by the typed code and appends one new line for each item the
    ''' user returns.
    ''' </summary>
    Private Sub btnBuscarProductoStk_Click(sender As Object, e As EventArgs) Handles btnBuscarProductoStk.Click
        ' The price list is the customer's list for the branch. An id of 0 falls back to the
        ' configured default price list.
        Dim listaPrecioId As Integer = Cls.Factura.Cliente.IdListaPrecioEnSucursal()
        If listaPrecioId = 0 Then listaPrecioId = cfg_Configuracion.Param_LISTA_PRECIO_DEFECTO.id
        ' The blacklist from GetBlackList is built from the current invoice. Sales without stock
        ' depend on cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK.
        Dim frm As Form = New modStock.DlgProductoExistencias(npProductoExistencia.GetBlackList(Cls.Factura), True, txtCodigoProducto.Text.Trim, True, Nothing,
                                                              True, True, False, cfg_Configuracion.Param_PERMITE_VENTA_SIN_STOCK, True,
                                                              1D, Nothing, False, False, Nothing, listaPrecioId, False, False, "", False)
        If frm.ShowDialog = DialogResult.OK Then
            For Each pe As npProductoExistencia In CType(frm.Tag, List(Of npProductoExistencia))
                ' New lines start with EstadoFila "N" in pesos. The quantity comes from the
                ' selected item, or is 1 when that quantity is not positive.
                Dim fl As New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos,
                                                  .Producto = pe.Producto, .producto_id = pe.Producto.id,
                                                  .descripcion = pe.Producto.descripcion, .cod_bar = pe.Producto.cod_bar,
                                                  .deposito_id = pe.deposito_id, .cantidad = If(pe.cantidad > 0, pe.cantidad, 1)}
                ' A line tied to a specific stock item always gets quantity 1, whatever quantity
                ' was picked.
                If pe.ProductoStk IsNot Nothing AndAlso pe.ProductoStk.id > 0 Then
                    fl.Producto_stk = pe.ProductoStk
                    fl.producto_stk_id = pe.ProductoStk.id
                    fl.cantidad = 1
                End If
                ' The price is computed for this customer from the product's calculation list.
                fl.precio = pe.Producto.ObtenerPrecioVtaCliente(pe.Producto.lstProductoCalculo, Cls.Factura.Cliente)
                ' Sólo la factura conciliada lleva IVA.
                If Cls.Factura.conciliado Then fl.iva = pe.Producto.ObtenerIVA(pe.Producto.lstProductoCalculo, True, 0, Date.MinValue, 0, 0)
                Cls.Factura.lst_FacturaLinea.Add(fl)
            Next
            ' The code box is cleared only after the lines have been added.
            txtCodigoProducto.Text = ""
            ActualizarLineas()
        End If
    End Sub

    ''' <summary>
    ''' Pressing Enter in the concept box runs the concept search instead of being handled by the
    ''' text box.
    ''' </summary>
    Private Sub txtServicio_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtServicio.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            btnBuscarServicio_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Builds a one-unit concept line in three steps: search by text, pick a concept, then confirm
    ''' its amount. Cancelling at any step adds nothing.
    ''' </summary>
    Private Sub btnBuscarServicio_Click(sender As Object, e As EventArgs) Handles btnBuscarServicio.Click
        Dim texto As String = txtServicio.Text.Trim
        ' Contains is case-sensitive. An empty search text matches every concept returned by
        ' getServiciosNCND.
        Dim lstServ As List(Of servicio) = Cls.getServiciosNCND(True).FindAll(Function(s) s.descripcion.Contains(texto))
        If lstServ.Count = 0 Then
            MessageBox.Show("No se encontraron conceptos para """ & texto & """.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' The list dialog shows descripcion, keys on id, and returns the chosen servicio in Tag.
        Dim frm As New FrmIngresar("Indique el concepto:", "Concepto", lstServ, "id", "descripcion")
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog <> DialogResult.OK Then Exit Sub
        Dim serv As servicio = frm.Tag
        ' The amount is prefilled with the concept's own importe and can be changed by the user.
        Dim frmImporte As New FrmIngresar("Importe de: " & serv.descripcion, "Importe", serv.importe, "D"c, 0, True, False)
        ClsEstilo.AplicarEstilo(frmImporte, ClsVariablesSesion.Instancia)
        If frmImporte.ShowDialog <> DialogResult.OK Then Exit Sub
        ' VAT is taken from the concept only on a conciliated invoice and is 0 otherwise, matching
        ' the rule for product lines.
        Dim fl As New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos, .cantidad = 1,
                                          .Servicio = serv, .servicio_id = serv.id, .descripcion = serv.descripcion,
                                          .precio = CDec(frmImporte.Tag), .iva = If(Cls.Factura.conciliado, serv.iva, 0)}
        Cls.Factura.lst_FacturaLinea.Add(fl)
        txtServicio.Text = ""
        ActualizarLineas()
    End Sub

    Private Sub btnPromocion_Click(sender As Object, e As EventArgs) Handles btnPromocion.Click
        ' Una sola promoción general por factura.
        If Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.vEsLineaPromocion) Then
            ' Only lines not marked "D" count, so a deleted general promotion does not block
            ' adding a new one.
            MessageBox.Show("La factura ya posee una promoción general.", "Atención")
            Exit Sub
        End If
        Dim frm As Form = ClsPermisos.loadForm(New modStock.DlgPromocion("FACTURA CLIENTE", 0, Cls.Factura.v_TotalFactura, Nothing, True, True, Nothing, Nothing, Cls.Factura.Entidad, Nothing, True, Nothing, Nothing, False), False)
        frm.MdiParent = Nothing
        If frm.ShowDialog = DialogResult.OK Then
            Dim pl As promocion_linea = frm.Tag
            ' A percentage promotion is applied to the invoice total. For example, 10% of 2500
            ' gives 250.00. Any other type uses the promotion's descuento as a fixed amount.
            Dim importe As Decimal = If(pl.tipo.ToUpper = "PORCENTAJE", Math.Round(pl.descuento * Cls.Factura.v_TotalFactura / 100, 2), pl.descuento)
            ' The general promotion is added as its own line, with the amount in bonificacion and
            ' VAT from IvaPromocionGeneral. The line is added before DistribuirPromocionEnLineas
            ' runs over the list.
            Cls.Factura.lst_FacturaLinea.Add(New factura_linea With {.EstadoFila = "N", .Factura = Cls.Factura, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos, .cantidad = 1,
                                                                    .Promocion_linea = pl, .promocion_linea_id = pl.id,
                                                                    .iva = Cls.IvaPromocionGeneral(),
                                                                    .descripcion = pl.descripcion, .bonificacion = importe})
            Cls.DistribuirPromocionEnLineas(Cls.Factura.lst_FacturaLinea)
            ActualizarLineas()
        End If
    End Sub

    ''' <summary>
    ''' Descuento and recargo both go through AgregarPromocionLinea, and only the sign passed in
    ''' differs.
    ''' </summary>
    Private Sub btnDescuento_Click(sender As Object, e As EventArgs) Handles btnDescuento.Click
        AgregarPromocionLinea(True)
    End Sub

    Private Sub btnRecargo_Click(sender As Object, e As EventArgs) Handles btnRecargo.Click
        AgregarPromocionLinea(False)
    End Sub

    ''' <summary>
    ''' Descuento (bonificación positiva) o recargo (negativa) sobre unidades de la fila elegida. En una línea con
    ''' promoción el mismo botón la quita (cmsLinea_Opening cambia su texto).
    ''' </summary>
    Private Sub AgregarPromocionLinea(descuento As Boolean)
        ' Needs exactly one selected row and a current line. Otherwise nothing changes.
        If dgvLineas.SelectedRows.Count <> 1 OrElse Cls.FacturaLinea Is Nothing Then Exit Sub
        ' A grid row groups several factura_linea objects, and this cell holds that list.
        Dim lineas As List(Of factura_linea) = dgvLineas.CurrentRow.Cells(colLstLineas.Index).Value
        ' Toggle: when the current line already has a promotion, the bonus and promotion are
        ' cleared on every line in the row instead of asking for a new one.
        If Cls.FacturaLinea.promocion_linea_id > 0 Then
            For Each fl In lineas
                fl.bonificacion = 0
                fl.promocion_linea_id = 0
                fl.Promocion_linea = Nothing
            Next
        Else
            ' The dialog receives the line's unit bonus, price and current promotion. Its two
            ' flags select discount or surcharge.
            Dim frm As Form = ClsPermisos.loadForm(New modStock.DlgPromocion("FACTURA CLIENTE", Cls.FacturaLinea.vBonificacionUnitaria, Cls.FacturaLinea.precio, Cls.FacturaLinea.Promocion_linea,
                                                                             descuento, Not descuento, Cls.FacturaLinea.Producto, Cls.FacturaLinea.Servicio, Cls.Factura.Entidad, Nothing, True, Nothing, Nothing, False), False)
            frm.MdiParent = Nothing
            If frm.ShowDialog <> DialogResult.OK Then Exit Sub
            Dim pl As promocion_linea = frm.Tag
            ' The user chooses how many units receive the promotion. The loop fills the row's list
            ' from its first element onward.
            Dim cant As Integer = ClsFacturaVta.getCantidad(lineas, "Indicar Promoción", "Indique a cuántas unidades de la línea desea indicar " & IIf(descuento, "el descuento", "el recargo"))
            ' A count of 0 skips the loop, but the grid and totals are still refreshed.
            For i As Integer = 1 To cant
                With lineas(i - 1)
                    .Promocion_linea = pl
                    .promocion_linea_id = pl.id
                    ' Un porcentaje va sobre el importe de la línea; un importe fijo, por unidad.
                    .bonificacion = If(pl.tipo.ToUpper = "PORCENTAJE", Math.Round(pl.descuento * .precio * .cantidad / 100, 2), pl.descuento * .cantidad) * If(descuento, 1, -1)
                End With
            Next
        End If
        ActualizarLineas()
    End Sub

    ''' <summary>
    ''' Removes every selected row after confirmation. No is the default button.
    ''' </summary>
    Private Sub btnEliminarLinea_Click(sender As Object, e As EventArgs) Handles btnEliminarLinea.Click
        If dgvLineas.SelectedRows.Count = 0 Then Exit Sub
        If MessageBox.Show("¿Quita las líneas seleccionadas de la factura?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
        For Each row As DataGridViewRow In dgvLineas.SelectedRows
            For Each fl As factura_linea In CType(row.Cells(colLstLineas.Index).Value, List(Of factura_linea))
                ' Una línea ya guardada queda marcada para borrar; una nueva sale de la lista.
                If fl.EstadoFila = "N" Then Cls.Factura.lst_FacturaLinea.Remove(fl) Else fl.EstadoFila = "D"
            Next
        Next
        ' The current line is cleared because it may no longer be in the list.
        Cls.FacturaLinea = Nothing
        ActualizarLineas()
    End Sub
#End Region

#Region "Pagos"
    ''' <summary>
    ''' Adds one payment through FrmPago and appends it to the invoice's payments.
    ''' </summary>
    Private Sub btnAgregarPago_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAgregarPago.Click

        ' An invoice created from a prefactura, that is not itself a prefactura, needs "MODIFICAR
        ' PAGO DE PREFACTURA". A user without that permission must get an OK from FrmAutorizar.
        If Cls.Factura.Prefactura.id > 0 And Cls.Factura.v_isPreFactura = False Then
            Dim FrmAutor As New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PAGO DE PREFACTURA", "")
            If usuario_autorizado.EstaAutorizado("MODIFICAR PAGO DE PREFACTURA", 0) = False Then
                If FrmAutor.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
            End If
        End If

        ' FrmPago receives the outstanding difference, the existing payments, the invoice date and
        ' the customer.
        Dim FrmF As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Cls.Factura.v_isPreFactura, CalcularDiferencia, Cls.Factura.lst_Pago, dtpFecha.Value, True, Cls.Factura.Cliente, 1), False)
        Dim FrmPagoF As FrmPago = FrmF
        'FrmPago completando los chequeos tenie que estar en el form pqr sabe que tarjeta se cargo. porque en la tarjeta grupal se pueden cargar muchas
        If Cls.Factura.v_isPreFactura Then
            ' For a prefactura the conciliation mode follows the payments already loaded: True if
            ' any is "SI", else False if any is "NO", else Nothing. The same block appears in the
            ' modify, change and cheque handlers.
            If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                FrmPagoF.Conciliado = True
            ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                FrmPagoF.Conciliado = False
            Else
                FrmPagoF.Conciliado = Nothing
            End If
        Else
            FrmPagoF.Conciliado = Cls.Factura.conciliado
        End If
        ' A sale is labelled "FACTURA" for the payment form. Any other invoice type passes its own
        ' name.
        If Cls.Factura.tipo_factura = "VENTA" Then 'por si es una nota de crédito
            FrmPagoF.ComprobanteFormaPago = "FACTURA"
        Else
            FrmPagoF.ComprobanteFormaPago = Cls.Factura.tipo_factura
        End If

        FrmF.MdiParent = Nothing
        If FrmF.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Dim vPago As pago = FrmF.Tag
            With vPago
                ' Links the returned payment to the current invoice.
                .Factura = Cls.Factura
            End With

            ' The payment becomes Cls.Pago before AdecuarImportePago runs, and is added to the
            ' list only after that.
            Cls.Pago = vPago
            Cls.AdecuarImportePago()

            Cls.Factura.lst_Pago.Add(vPago)

            bgsPagos.ResetBindings(False)
            ActualizarLineas()
        End If
    End Sub


    ''' <summary>
    ''' Edits the payment in the current row. Advance payments and annulled card coupons take other
    ''' paths or are blocked.
    ''' </summary>
    Private Sub btnModificarPago_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModificarPago.Click
        If dgvPago.CurrentRow Is Nothing Then Exit Sub

        ' On a conciliated invoice, a payment whose source invoice is not conciliated is an
        ' advance credit note. Only its amount can be edited, through ModificarAnticipoPago.
        If Cls.Factura.conciliado And Cls.Pago.Factura.conciliado = False Then
            ModificarAnticipoPago()
            Exit Sub
        End If

        If Cls.Pago.Forma_pago.tipo.ToUpper = "TARJETA" Then
            ' A payment whose Pago_Tarjeta has the same non-zero coupon is the annulment created
            ' by btnAnularCupon. The original cannot be edited while that annulment exists.
            Dim vPago As pago = Cls.Factura.lst_Pago.Find(Function(x) x.PagoTarjeta.Pago_Tarjeta.cupon = Cls.Pago.PagoTarjeta.cupon And x.PagoTarjeta.Pago_Tarjeta.cupon <> 0)
            If vPago IsNot Nothing Then
                MessageBox.Show("Se ha cargado el cupón número " & vPago.PagoTarjeta.cupon & " que anula a este cupón. Debe eliminarlo para poder modificar el cupón original.")
                Exit Sub
            End If
        End If

        ' FrmPagoFactura receives the bound payment and its current amount.
        Dim FrmF As Form = ClsPermisos.loadForm(New FrmPagoFactura(ClsVariablesSesion.Instancia, dgvPago.CurrentRow.DataBoundItem, CType(dgvPago.CurrentRow.DataBoundItem, pago).importe, True), False)
        Dim FrmPagoF As FrmPagoFactura = FrmF
        If Cls.Factura.v_isPreFactura Then
            If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                FrmPagoF.Conciliado = True
            ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                FrmPagoF.Conciliado = False
            Else
                FrmPagoF.Conciliado = Nothing
            End If
        Else
            FrmPagoF.Conciliado = Cls.Factura.conciliado
        End If

        If Cls.Factura.tipo_factura = "VENTA" Then 'por si es una nota de crédito
            FrmPagoF.ComprobanteFormaPago = "FACTURA"
        Else
            FrmPagoF.ComprobanteFormaPago = Cls.Factura.tipo_factura
        End If

        FrmF.MdiParent = Nothing

        If FrmF.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            ' Once the dialog is accepted, the amount is readjusted and the payment grid and
            ' totals are refreshed.
            Cls.AdecuarImportePago()
            bgsPagos.ResetBindings(False)
            ActualizarLineas()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current payment, subject to the same prefactura authorization as adding one.
    ''' </summary>
    Private Sub btnEliminarPago_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminarPago.Click
        If dgvPago.SelectedRows.Count > 0 Then

            If Cls.Factura.Prefactura.id > 0 And Cls.Factura.v_isPreFactura = False Then
                Dim FrmAutor As New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PAGO DE PREFACTURA", "")
                If usuario_autorizado.EstaAutorizado("MODIFICAR PAGO DE PREFACTURA", 0) = False Then
                    If FrmAutor.ShowDialog <> Windows.Forms.DialogResult.OK Then
                        Exit Sub
                    End If
                End If
            End If

            ' Deleting an advance payment also removes its credit note from Cls.lstNCAnticipos.
            If Cls.Factura.conciliado And Cls.Pago.Factura.conciliado = False Then
                Cls.lstNCAnticipos.Remove(Cls.lstNCAnticipos.Find(Function(x) x.id = Cls.Pago.Factura.id))
            ElseIf Cls.Pago.Forma_pago.tipo.ToUpper = "TARJETA" Then
                ' The original card coupon cannot be deleted while its annulment coupon is still
                ' listed.
                Dim vPago As pago = Cls.Factura.lst_Pago.Find(Function(x) x.PagoTarjeta.Pago_Tarjeta.cupon = Cls.Pago.PagoTarjeta.cupon And x.PagoTarjeta.Pago_Tarjeta.cupon <> 0)
                If vPago IsNot Nothing Then
                    MessageBox.Show("Se ha cargado el cupón número " & vPago.PagoTarjeta.cupon & " que anula a este cupón. Debe eliminarlo para poder eliminar el cupón original.")
                    Exit Sub
                End If
            End If

            ' Only the binding source's current item is removed, even when several rows are
            ' selected.
            Cls.Factura.lst_Pago.Remove(bgsPagos(bgsPagos.Position))

            bgsPagos.ResetBindings(False)
            ActualizarLineas()
        End If
    End Sub

    ''' <summary>
    ''' Any row added to or removed from the payment grid recalculates the totals.
    ''' </summary>
    Private Sub dgvPago_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles dgvPago.RowsAdded
        CalcularTotalPago()
    End Sub

    Private Sub dgvPago_RowsRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles dgvPago.RowsRemoved
        CalcularTotalPago()
    End Sub

    ''' <summary>
    ''' Adds a change-given payment, which reduces the amount counted as paid.
    ''' </summary>
    Private Sub VueltoToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles btnVuelto.Click

        Dim FrmAutor As New FrmAutorizar(ClsVariablesSesion.Instancia, "AREGAR VUELTO", "")
        ' The permission key is "AREGAR VUELTO" exactly as written. A user without it needs an OK
        ' from FrmAutorizar.
        If usuario_autorizado.EstaAutorizado("AREGAR VUELTO", "Autoriza al usuario a agregar vuelto en la factura o recibo.", 0) = False Then
            If FrmAutor.ShowDialog <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        End If

        ' The dialog receives the absolute difference. For example, a total of 950 against 1000
        ' paid gives a difference of -50, so 50 is offered.
        Dim FrmF As Form = ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, Math.Abs(CalcularDiferencia), True), False)
        Dim FrmPagoF As FrmPago = FrmF
        'FrmPago completando los chequeos tenie que estar en el form pqr sabe que tarjeta se cargo. porque en la tarjeta grupal se pueden cargar muchas
        If Cls.Factura.v_isPreFactura Then
            If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                FrmPagoF.Conciliado = True
            ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                FrmPagoF.Conciliado = False
            Else
                FrmPagoF.Conciliado = Nothing
            End If
        Else
            FrmPagoF.Conciliado = Cls.Factura.conciliado
        End If
        If Cls.Factura.tipo_factura = "VENTA" Then 'por si es una nota de crédito
            FrmPagoF.ComprobanteFormaPago = "FACTURA"
        Else
            FrmPagoF.ComprobanteFormaPago = Cls.Factura.tipo_factura
        End If


        FrmF.MdiParent = Nothing
        If FrmF.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            Cls.Pago = FrmF.Tag
            With Cls.Pago
                Cls.AdecuarImportePago()
                ' A payment flagged as vuelto is stored with a negative amount, for example 50
                ' becomes -50, so it lowers TotalPago.
                If .vuelto = True Then
                    .importe = Math.Abs(.importe) * -1
                End If
            End With

            ' The object added here is the same one just assigned to Cls.Pago.
            Cls.Factura.lst_Pago.Add(FrmF.Tag)

            bgsPagos.ResetBindings(False)
            ActualizarLineas()
        End If
    End Sub

    ''' <summary>
    ''' Creates the reversing card payment for the current card payment. The dialog suggests the
    ''' next coupon number.
    ''' </summary>
    Private Sub btnAnularCupon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnularCupon.Click
        With Cls.Pago
            Dim FrmNumeroCupon As New FrmIngresar("Cupón de anulación por " & .importe * -1, "Número de Cupón:", .PagoTarjeta.cupon + 1, "N", Nothing, True, True)
            If FrmNumeroCupon.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Coupon numbers must be unique among the invoice's payments. A duplicate shows a
                ' message and the dialog reopens recursively.
                If Cls.Factura.lst_Pago.Exists(Function(x) x.PagoTarjeta.cupon = FrmNumeroCupon.Tag) Then 'lo delimito x solo a las tarjetas, porque el cupon es específico de tarjeta
                    MessageBox.Show("El número de cupón indicado ya existe. Intente nuevamente.")
                    btnAnularCupon_Click(sender, e)
                Else
                    ' The annulment copies the payment and its card data with Clone and negates
                    ' the amount, for example 1200 becomes -1200. It then points Pago_Tarjeta at
                    ' the original card record, which is the link the modify and delete handlers
                    ' check.
                    Dim vPago As pago = Cls.Pago.Clone
                    vPago.PagoTarjeta = Cls.Pago.PagoTarjeta.Clone
                    vPago.importe = .importe * -1 'paso a negativo
                    vPago.PagoTarjeta.cupon = FrmNumeroCupon.Tag
                    vPago.PagoTarjeta.Pago_Tarjeta = Cls.Pago.PagoTarjeta
                    vPago.PagoTarjeta.Lote_ = Cls.Pago.PagoTarjeta.Lote_
                    Cls.Factura.lst_Pago.Add(vPago)

                    bgsPagos.ResetBindings(False)
                    ActualizarLineas()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Manages third-party cheques and e-cheques in FrmPagos. The same prefactura authorization
    ''' used for other payment changes applies.
    ''' </summary>
    Private Sub btnCheques_Click(sender As Object, e As EventArgs) Handles btnCheques.Click
        If Cls.Factura.Prefactura.id > 0 And Cls.Factura.v_isPreFactura = False Then
            Dim FrmAutor As New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PAGO DE PREFACTURA", "")
            If usuario_autorizado.EstaAutorizado("MODIFICAR PAGO DE PREFACTURA", 0) = False Then
                If FrmAutor.ShowDialog <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
            End If
        End If

        Dim FrmPagos As Form = Nothing

        ' Collects the ids of the "CHEQUE TERCERO" and "E-CHEQ CHEQUE TERCERO" payment forms, with
        ' duplicates removed before the form is built.
        Dim vIdsFP = From fp In ClsEnumerados.Instancia.Formas_Pago
                     Where fp.tipo.ToUpper = "CHEQUE TERCERO" OrElse fp.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO"
                     Select fp.id

        FrmPagos = ClsPermisos.loadForm(New FrmPagos(vIdsFP.Distinct.ToList, Cls.Factura, False), False)

        ' loadForm's result is checked for type, and conciliation and voucher settings are applied
        ' only when it is a FrmPagos.
        If FrmPagos.GetType Is GetType(FrmPagos) Then
            Dim FrmPaF As FrmPagos = FrmPagos
            If Cls.Factura.v_isPreFactura Then
                If Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "SI") Then
                    FrmPaF.Conciliado = True
                ElseIf Cls.Factura.lst_Pago.Exists(Function(x) x.Forma_pago.operacion_conciliada.ToUpper = "NO") Then
                    FrmPaF.Conciliado = False
                Else
                    FrmPaF.Conciliado = Nothing
                End If
            Else
                FrmPaF.Conciliado = Cls.Factura.conciliado
            End If
            If Cls.Factura.tipo_factura = "VENTA" Then 'por si es una nota de crédito
                FrmPaF.ComprobanteFormaPago = "FACTURA"
            Else
                FrmPaF.ComprobanteFormaPago = Cls.Factura.tipo_factura
            End If
        End If
        FrmPagos.MdiParent = Nothing
        If FrmPagos.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Once the dialog is accepted, the whole payment list is replaced by the list it
            ' returns, not merged with it.
            Cls.Factura.lst_Pago.Clear()
            Cls.Factura.lst_Pago.AddRange(FrmPagos.Tag)
            bgsPagos.ResetBindings(False)
            ActualizarLineas()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Recomputes the promotion total and the invoice total, enables saving, and warns when a
    ''' fiscal point of sale's limit is exceeded.
    ''' </summary>
    Private Function CalcularTotalFactura() As Decimal
        ' TotalPromo sums bonificacion over lines that are not deleted and carry a promotion. This
        ' includes negative surcharges.
        TotalPromo = Cls.Factura.lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D" And l.promocion_linea_id <> 0).ToList.Sum(Function(x) x.bonificacion)
        lblPromocion.Text = String.Format("Promoción: {0:c}", TotalPromo)

        Total = Cls.Factura.v_TotalFactura

        lblTotalFactura.Text = String.Format("Total: {0:c}", Total)
        ' Guardar sigue a las líneas de la factura, no sólo a los eventos de filas de la grilla.
        btnGuardar.Enabled = Cls.Factura.lst_FacturaLinea.Exists(Function(l) l.EstadoFila <> "D")

        ' TotalPedido is the figure that CalcularDiferencia compares with TotalPago.
        TotalPedido = Total

        CalcularDiferencia()

        ' The limit is checked only on conciliated invoices at a fiscal point of sale. A limit of
        ' 0 means no check. For example, a limit of 10000 and a total of 12000 shows a warning,
        ' but nothing is blocked.
        If Cls.Factura.conciliado AndAlso Cls.Factura.Pto_vta.vEsFiscal Then
            Dim vfiscalmax As Decimal = Cls.Factura.Pto_vta.vLimiteFiscalAdic
            If Not vfiscalmax = 0 Then
                If Total > vfiscalmax Then
                    MessageBox.Show("Se superó el límite (" & vfiscalmax & ") para la impresión en este punto de venta, utilice otro punto de venta o factura manual", "Excedió el límite", MessageBoxButtons.OK)
                End If
            End If
        End If

        Return Total
    End Function

    ''' <summary>
    ''' Sums the payments into TotalPago and TotalIntereses, then refreshes the invoice total and
    ''' the difference.
    ''' </summary>
    Private Function CalcularTotalPago() As Decimal
        Dim TotalCalculoPesos As Decimal
        ' The interest total is reset on every call so that it can be rebuilt from the list.
        TotalIntereses = 0

        'calcula los pesos y los intereses
        For Each vPago As pago In Cls.Factura.lst_Pago
            TotalCalculoPesos += vPago.v_total
            TotalIntereses += vPago.vRecargoPesos
        Next
        ' CalcularTotalFactura runs while TotalPago still holds the previous sum, so the
        ' difference is computed a second time after TotalPago is updated.
        CalcularTotalFactura()
        lblFinanciacion.Text = String.Format("Financiación: {0:c}", TotalIntereses)

        lblTotalPago.Text = String.Format("Total Pesos: {0:c}", TotalCalculoPesos)

        TotalPago = TotalCalculoPesos

        CalcularDiferencia()


        Return TotalCalculoPesos
    End Function

    ''' <summary>
    ''' Shows the invoice total minus the payment total and colours the label.
    ''' </summary>
    Protected Function CalcularDiferencia() As Decimal
        Dim Diferencia As Decimal = TotalPedido - TotalPago
        lblDiferencia.Text = String.Format("Diferencia: {0:c}", Diferencia)
        ' The colour and the return value use the difference rounded to 2 decimals, while the
        ' label shows the unrounded value. For example, 1000 - 999.996 rounds to 0 and shows
        ' green.
        If Math.Round(Diferencia, 2) = 0 Then
            ClsEstilo.AplicarPropiedad(lblDiferencia, "ForeColor", "SEMAFORO_VERDE")
        Else
            ClsEstilo.AplicarPropiedad(lblDiferencia, "ForeColor", "SEMAFORO_ROJO")
        End If
        Return Math.Round(Diferencia, 2)
    End Function

    ''' <summary>
    ''' Uses TotalPromo and Total from the last CalcularTotalFactura run, passing their sum as the
    ''' base amount to ClsPromocion.ControlarPorcentaje with the "IMPORTE" mode.
    ''' </summary>
    Private Function ControlarPromociones() As Boolean
        Dim vPromoCls As New ClsPromocion
        Return vPromoCls.ControlarPorcentaje(Total + TotalPromo, TotalPromo, "IMPORTE")

    End Function

End Class
