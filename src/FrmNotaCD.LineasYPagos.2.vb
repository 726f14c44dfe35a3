' Edits the lines and payments of an invoice-type form: changing a line's concept, amount or
' description, deleting lines, enabling the payments menu and adding payments. A grid row of
' dgvFacturaLineas groups several factura_linea objects, exposed as cant and lstLineas. An edit
' aimed at a row with more than one unit first asks how many units to touch, then walks lstLineas
' in order. The last line it touches is split with Clone, so the untouched units keep their old
' values as a separate line in Cls.Factura.lst_FacturaLinea. Line edits end by calling
' actualizarLineas to refresh the grid, and on credit notes new concept lines and price changes go
' through SetearImporteFinanciadoConcepto. Option Compare Text makes = and <> on strings
' case-insensitive here, but it does not affect String.Equals.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modEstilos
Imports modFunciones
Imports modTesoreria
Imports modPermisos

Partial Public Class FrmNotaCD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs in two modes. With a real sender it reassigns the concept of the selected line. With
    ''' sender Nothing it treats Cls.FacturaLinea as a new line and appends it to the invoice. Both
    ''' modes pick a concept, may replace the description, ask for an amount only when the line has
    ''' no concept yet, and finish with actualizarLineas.
    ''' </summary>
    Private Sub btnIndicarServicio_Click(sender As Object, e As EventArgs) _
        Handles btnModificarConcepto.Click
        Dim borraImporte As Boolean = False
        With Cls.FacturaLinea
            Dim descripcionLinea As String = .descripcion
            Dim servicioAnterior As servicio = .Servicio
            Dim servicioSelec As New servicio
            Dim descrStr As String = Cls.FacturaLinea.descripcion
            Dim precio As Decimal = .precio
            Dim servicio_id As Int32
            Dim iva As Decimal
            Dim mensaje As String = ""
            ' A Nothing sender marks add mode: borraImporte then makes a cancelled amount dialog
            ' abandon the whole addition instead of keeping the old price.
            If sender IsNot Nothing Then
                mensaje = "Indique el concepto para la línea: " & .vDescripcionCompleta & "."
            Else
                mensaje = "Indique el concepto a agregar: "
                borraImporte = True
            End If
            ' In add mode OrElse short-circuits, so the pending line's Servicio is never read. In
            ' edit mode, a line whose concept has an account also makes the flag passed to
            ' getServiciosNCND False.
            Dim SoloVtasProds As Boolean = borraImporte OrElse Cls.FacturaLinea.Servicio.cuenta_id > 0
            Dim lstServicios = Cls.getServiciosNCND(Not SoloVtasProds)
            ' The list is shown by descripcion, keyed by id, with the line's current servicio_id
            ' preselected; on OK the chosen servicio object comes back in Tag.
            Dim frmConcepto As New FrmIngresar(mensaje, "Concepto", lstServicios, "id", "descripcion", .servicio_id)
            ClsEstilo.AplicarEstilo(frmConcepto, ClsVariablesSesion.Instancia)
            If frmConcepto.ShowDialog() = Windows.Forms.DialogResult.OK Then
                servicioSelec = frmConcepto.Tag
                ' The user is asked only when the concept really changes and the description was
                ' customised, meaning it differs, ignoring case and blanks, from the old concept's
                ' name. For example, switching from "Cuota" with description "Cuota marzo"
                ' prompts, while a plain "Cuota" description is replaced silently by the Else
                ' branch.
                If servicioAnterior.id > 0 And servicioAnterior.id <> servicioSelec.id AndAlso
                        servicioAnterior.descripcion.ToUpper.Trim <> descripcionLinea.ToUpper.Trim Then
                    If MessageBox.Show("Ha cambiado el concepto de la línea. ¿Desea cambiar la descripción: """ & vbCrLf _
                                       & descripcionLinea & """ por: """ & servicioSelec.descripcion & """?",
                                       "Atención",
                                       MessageBoxButtons.YesNo,
                                       MessageBoxIcon.None,
                                       MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                        descrStr = servicioSelec.descripcion
                    End If
                Else
                    ' Re-selecting the same concept leaves descrStr as the line's current
                    ' description.
                    If servicioAnterior.id = 0 Or servicioAnterior.id <> servicioSelec.id Then
                        descrStr = servicioSelec.descripcion
                    End If
                End If

                ' An amount is asked only for a line without a concept yet; an existing line keeps
                ' its precio unless it is changed through CargarImporte.
                If .servicio_id = 0 Then
                    Dim maximoPosibleCredito As Decimal = 0
                    'Evitar amortizar de mas en una línea que tiene Factura ND
                    If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                        ' A concept without an account is capped at the referenced CredDeb line's
                        ' subtotal. A concept with an account is capped at the summed subtotals of
                        ' the original invoice's lines that were not returned. For any other
                        ' invoice type the cap stays 0.
                        If servicioSelec.cuenta_id = 0 Then
                            'multipicar por -1 para que sea negativo
                            maximoPosibleCredito = Cls.FacturaLinea.CredDeb.Factura_linea.v_Subtotal * -1
                        Else
                            For Each li As factura_linea In Cls.FacturaDeNota.lst_FacturaLinea
                                If Not li.vFueDevuelta Then maximoPosibleCredito += li.v_Subtotal
                            Next

                        End If
                    End If
                    Dim frmImporte As New FrmIngresar("Indique el importe para el concepto: " & .vServicio & ".", "Importe",
                                                      .precio, "D"c,
                                                      maximoPosibleCredito, True, True)
                    ClsEstilo.AplicarEstilo(frmImporte, ClsVariablesSesion.Instancia)
                    ' In edit mode a cancelled amount keeps the current precio and the concept
                    ' change still goes ahead.
                    If frmImporte.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        precio = CDec(frmImporte.Tag)
                    ElseIf borraImporte Then
                        Exit Sub
                    End If
                End If
                If servicioSelec IsNot Nothing Then
                    servicio_id = servicioSelec.id
                End If
                ' The new concept's iva is used only on conciliado invoices with an account
                ' concept; otherwise the line keeps the iva it already had.
                If Cls.Factura.conciliado AndAlso servicioSelec.cuenta_id > 0 Then
                    iva = servicioSelec.iva
                Else
                    iva = .iva
                End If
                ' A new line is adjusted and given its financed adicional before it is appended to
                ' lst_FacturaLinea.
                If borraImporte Then
                    With Cls.FacturaLinea
                        .servicio_id = servicio_id
                        .Servicio = servicioSelec
                        .iva = iva
                        .descripcion = descrStr
                        .precio = precio
                        Cls.AdecuarImporteLinea(Cls.FacturaLinea)
                    End With
                    Me.SetearImporteFinanciadoConcepto(Cls.FacturaLinea)
                    Cls.Factura.lst_FacturaLinea.Add(Cls.FacturaLinea)
                Else
                    ' Starts at 0, so cancelling the quantity dialog leaves every line unchanged,
                    ' though the grid is still refreshed.
                    Dim cantidadActualizar As Decimal = 0
                    If dgvFacturaLineas.CurrentRow.DataBoundItem.cant > 1 Then
                        Dim cantMax As Decimal = dgvFacturaLineas.CurrentRow.DataBoundItem.cant
                        Dim decimales As String = parametro.GetValor("USA DECIMALES CONCEPTO", "0", "1 = Permite indicar la cantidad en decimales de un concepto en la factura. 0 = No permite cantidad en decimales")
                        Dim tipoCtl As String = "I"
                        ' Decimal entry ("D") is allowed for a concept other than the seña when
                        ' USA DECIMALES CONCEPTO is above 0, or for a non-stock product when
                        ' PRODUCTO CANTIDAD CON DECIMALES is "SI"; otherwise only integers ("I").
                        ' Equals is case-sensitive, unlike = under Option Compare Text, so "si"
                        ' would not match.
                        If (Cls.FacturaLinea.servicio_id > 0 And Not Cls.FacturaLinea.servicio_id = Cls.ServicioSenia.id AndAlso CInt(decimales) > 0) _
                                OrElse (Not Cls.FacturaLinea.Producto.es_producto_stk AndAlso
                                        parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO",
                                                           "SI: si es sistema maneja cantidades de productos con decimales, NO: si solo maneja cantidades entera").Equals("SI")) Then
                            tipoCtl = "D"
                        End If

                        ' The row's cant is both the proposed value and the maximum.
                        Dim frmCantidad As New FrmIngresar("Indique a cuantas líneas desea aplicar el concepto: ", "Cantidad",
                                                           cantMax, tipoCtl, cantMax, True, True)
                        ClsEstilo.AplicarEstilo(frmCantidad, ClsVariablesSesion.Instancia)
                        If frmCantidad.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            cantidadActualizar = CDec(frmCantidad.Tag)
                        End If
                    Else
                        cantidadActualizar = 1
                    End If
                    Dim lst As List(Of factura_linea) = dgvFacturaLineas.CurrentRow.DataBoundItem.lstLineas
                    ' Example: row lines of quantity 3 and 2, applying to 4. The first line is
                    ' fully updated, leaving 1. The second is split into an updated line of
                    ' quantity 1 and a clone of quantity 1 that keeps the old values.
                    While cantidadActualizar > 0 AndAlso lst.Any
                        Dim fl As factura_linea = lst.First
                        With fl
                            Dim flr As factura_linea
                            If fl.cantidad > cantidadActualizar Then
                                ' The clone is taken before cantidad is cut, so it starts with the
                                ' full quantity and the old concept, price and description;
                                ' subtracting the applied quantity leaves only the untouched
                                ' units.
                                flr = fl.Clone
                                fl.cantidad = cantidadActualizar
                                .servicio_id = servicio_id
                                .Servicio = servicioSelec
                                .iva = iva
                                .descripcion = descrStr
                                .precio = precio
                                Cls.AdecuarImporteLinea(fl)
                                With flr
                                    .cantidad -= cantidadActualizar
                                End With
                                ' The remainder is appended to the invoice as its own line, still
                                ' carrying the previous concept.
                                Cls.Factura.lst_FacturaLinea.Add(flr)
                                cantidadActualizar = 0
                            Else
                                .servicio_id = servicio_id
                                .Servicio = servicioSelec
                                .iva = iva
                                .descripcion = descrStr
                                .precio = precio
                                Cls.AdecuarImporteLinea(fl)

                                cantidadActualizar -= fl.cantidad
                            End If
                        End With
                        ' Removing the line from the row's lstLineas advances First; the loop
                        ' stops when the quantity is used up or the row has no lines left.
                        lst.Remove(fl)
                    End While
                End If

                actualizarLineas()
            End If
        End With
    End Sub

    ''' <summary>
    ''' The grid is refreshed only when CargarImporte reports that something changed.
    ''' </summary>
    Private Sub btnModificarImporte_Click(sender As Object, e As EventArgs) _
        Handles btnModificarImporte.Click
        If Me.CargarImporte Then
            actualizarLineas()
        End If
    End Sub

    ''' <summary>
    ''' Asks for a new price for the current line and applies it either to Cls.FacturaLinea or, for
    ''' grouped rows, to as many units as the user chooses, splitting lines the same way as the
    ''' concept editor. Returns True only after a change; cancelling either dialog returns False.
    ''' </summary>
    Private Function CargarImporte() As Boolean
        With Cls.FacturaLinea
            'Evitar amortizar de mas en una línea que tiene Factura ND
            Dim maximoPosibleCredito As Decimal = 0
            If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                ' Unlike the concept editor, the cap here depends on the account of the line's
                ' current concept, not on a newly selected one.
                If Cls.FacturaLinea.Servicio.cuenta_id = 0 Then
                    'multipicar por -1 para que sea negativo
                    maximoPosibleCredito = Cls.FacturaLinea.CredDeb.Factura_linea.v_Subtotal * -1
                Else
                    For Each li As factura_linea In Cls.FacturaDeNota.lst_FacturaLinea
                        If Not li.vFueDevuelta Then maximoPosibleCredito += li.v_Subtotal
                    Next

                End If
            End If
            Dim frmImporte As New FrmIngresar("Indique el importe para el concepto: " & .vServicio & ".", "Importe",
                                              .precio, "D"c,
                                              maximoPosibleCredito, True, True)
            ClsEstilo.AplicarEstilo(frmImporte, ClsVariablesSesion.Instancia)
            If frmImporte.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If dgvFacturaLineas.CurrentRow.DataBoundItem.cant > 1 Then
                    Dim cantMax As Decimal = dgvFacturaLineas.CurrentRow.DataBoundItem.cant
                    Dim decimales As String = parametro.GetValor("USA DECIMALES CONCEPTO", "0", "1 = Permite indicar la cantidad en decimales de un concepto en la factura. 0 = No permite cantidad en decimales")
                    Dim tipoCtl As String = "I"
                    If (Cls.FacturaLinea.servicio_id > 0 And Not Cls.FacturaLinea.servicio_id = Cls.ServicioSenia.id AndAlso CInt(decimales) > 0) _
                            OrElse (Not Cls.FacturaLinea.Producto.es_producto_stk AndAlso
                                    parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO", "SI: si es sistema maneja cantidades de productos con decimales, NO: si solo maneja cantidades entera").Equals("SI")) Then
                        tipoCtl = "D"
                    End If

                    Dim frmCantidad As New FrmIngresar("Indique a cuantas líneas desea aplicar el nuevo importe: ", "Cantidad",
                                                       cantMax, tipoCtl, cantMax, True, True)
                    ClsEstilo.AplicarEstilo(frmCantidad, ClsVariablesSesion.Instancia)
                    If frmCantidad.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Dim cantidadActualizar As Decimal = CDec(frmCantidad.Tag)
                        Dim importe As Decimal = CDec(frmImporte.Tag)
                        Dim lst As List(Of factura_linea) = dgvFacturaLineas.CurrentRow.DataBoundItem.lstLineas
                        While cantidadActualizar > 0 AndAlso lst.Any
                            Dim fl As factura_linea = lst.First
                            With fl
                                Dim flr As factura_linea
                                ' The split follows the same order as the concept editor: clone,
                                ' cut, reprice, then append the remainder with the old price.
                                If fl.cantidad > cantidadActualizar Then
                                    flr = fl.Clone
                                    fl.cantidad = cantidadActualizar
                                    .precio = importe
                                    Cls.AdecuarImporteLinea(fl)
                                    With flr
                                        .cantidad -= cantidadActualizar
                                    End With
                                    Cls.Factura.lst_FacturaLinea.Add(flr)
                                    ' Both halves get a financed adicional computed from their own
                                    ' subtotal, since each now has its own quantity.
                                    SetearImporteFinanciadoConcepto(fl)
                                    SetearImporteFinanciadoConcepto(flr)
                                    cantidadActualizar = 0
                                Else
                                    .precio = importe
                                    Cls.AdecuarImporteLinea(fl)
                                    SetearImporteFinanciadoConcepto(fl)
                                    cantidadActualizar -= fl.cantidad
                                End If
                            End With
                            lst.Remove(fl)
                        End While
                        Return True
                    End If
                Else
                    ' A single-unit row is repriced directly on Cls.FacturaLinea.
                    .precio = CDec(frmImporte.Tag)
                    Cls.AdecuarImporteLinea(Cls.FacturaLinea)
                    SetearImporteFinanciadoConcepto(Cls.FacturaLinea)

                    Return True
                End If


            End If
        End With
        Return False
    End Function

    ''' <summary>
    ''' On credit-note lines that have a concept, sets the financed-amount adicional to a negative
    ''' share of the line's subtotal. For an account concept the ratio is the financed adicional
    ''' summed over the original invoice's lines, divided by that invoice's total. Otherwise the
    ''' ratio is the referenced line's financed adicional over its subtotal. A zero divisor or a
    ''' missing reference gives ratio 0, which writes 0 rather than leaving an earlier value.
    ''' </summary>
    Private Sub SetearImporteFinanciadoConcepto(fl As factura_linea)
        If fl IsNot Nothing AndAlso fl.servicio_id <> 0 AndAlso Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
            Dim porcentajeImporteFinanc As Decimal = 0
            Dim totalImporteFinanc As Decimal

            If fl.Servicio.cuenta_id > 0 Then
                Dim vTF As Decimal = Cls.FacturaDeNota.v_TotalFactura
                If vTF <> 0 Then
                    porcentajeImporteFinanc = Cls.FacturaDeNota.lst_FacturaLinea.Sum(
                        Function(x) x.vAdicImporteFinanciado) / vTF
                End If
            Else
                If fl.CredDeb IsNot Nothing AndAlso fl.CredDeb.Factura_linea IsNot Nothing Then
                    If fl.CredDeb.Factura_linea.v_Subtotal <> 0 Then
                        porcentajeImporteFinanc = fl.CredDeb.Factura_linea.vAdicImporteFinanciado /
                                                  fl.CredDeb.Factura_linea.v_Subtotal
                    End If
                End If
            End If

            ' Both factors are taken as absolute values, so signs do not matter. Example: subtotal
            ' -500 and ratio 100/1000 give 500 × 0.1 = 50.
            totalImporteFinanc = Math.Abs(fl.v_Subtotal) * Math.Abs(porcentajeImporteFinanc)

            ' The result is stored negative (or zero), e.g. 50 becomes -50.
            Dim ImporteFinanciado As Decimal = totalImporteFinanc * Decimal.MinusOne

            fl.setAdicional(factura_linea.vNombreAdicImporteFinanciado, ImporteFinanciado)
        End If
    End Sub

    ''' <summary>
    ''' Works only with exactly one selected row. Through OrElse, FrmAutorizar is shown only when
    ''' the user does not already hold CAMBIAR DESCRIPCION FACTURA.
    ''' </summary>
    Private Sub btnModificarDescripcion_Click(sender As Object, e As EventArgs) _
        Handles btnModificarDescripcion.Click
        If dgvFacturaLineas.SelectedRows.Count = 1 Then
            Dim Fp As New FrmAutorizar(ClsVariablesSesion.Instancia, "CAMBIAR DESCRIPCION FACTURA", "")
            If usuario_autorizado.EstaAutorizado("CAMBIAR DESCRIPCION FACTURA", "Permite cambiar la descripción de una línea de factura.", 0) OrElse Fp.ShowDialog() = DialogResult.OK Then
                Dim frmDescripcion As Form = New FrmIngresar("Ingrese la nueva descripción: ", "Descripción", Cls.FacturaLinea.descripcion, "V"c, 0D, True, True)
                ClsEstilo.AplicarEstilo(frmDescripcion, ClsVariablesSesion.Instancia)
                If frmDescripcion.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    If dgvFacturaLineas.CurrentRow.DataBoundItem.cant > 1 Then
                        Dim cantMax As Decimal = dgvFacturaLineas.CurrentRow.DataBoundItem.cant
                        Dim decimales As String = parametro.GetValor("USA DECIMALES CONCEPTO", "0", "1 = Permite indicar la cantidad en decimales de un concepto en la factura. 0 = No permite cantidad en decimales")
                        Dim tipoCtl As String = "I"
                        If (Cls.FacturaLinea.servicio_id > 0 And Not Cls.FacturaLinea.servicio_id = Cls.ServicioSenia.id AndAlso CInt(decimales) > 0) _
                                OrElse (Not Cls.FacturaLinea.Producto.es_producto_stk AndAlso
                                        parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO", "SI: si es sistema maneja cantidades de productos con decimales, NO: si solo maneja cantidades entera").Equals("SI")) Then
                            tipoCtl = "D"
                        End If

                        Dim frmCantidad As New FrmIngresar("Indique a cuantas líneas desea aplicar la nueva descripción: ", "Cantidad",
                                                           cantMax, tipoCtl, cantMax, True, True)
                        ClsEstilo.AplicarEstilo(frmCantidad, ClsVariablesSesion.Instancia)
                        If frmCantidad.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            Dim cantidadActualizar As Decimal = CDec(frmCantidad.Tag)
                            Dim lst As List(Of factura_linea) = dgvFacturaLineas.CurrentRow.DataBoundItem.lstLineas
                            While cantidadActualizar > 0 AndAlso lst.Any
                                Dim fl As factura_linea = lst.First
                                With fl
                                    Dim flr As factura_linea
                                    ' As in the other editors, the clone keeps the old description
                                    ' and carries the untouched units.
                                    If fl.cantidad > cantidadActualizar Then
                                        flr = fl.Clone
                                        fl.cantidad = cantidadActualizar
                                        .descripcion = CStr(frmDescripcion.Tag)
                                        With flr
                                            .cantidad -= cantidadActualizar
                                        End With
                                        Cls.Factura.lst_FacturaLinea.Add(flr)
                                        cantidadActualizar = 0
                                    Else
                                        .descripcion = CStr(frmDescripcion.Tag)
                                        cantidadActualizar -= fl.cantidad
                                    End If
                                End With
                                lst.Remove(fl)
                            End While
                        End If
                    Else
                        ' A single-unit row gets the new text directly on Cls.FacturaLinea.
                        Cls.FacturaLinea.descripcion = CStr(frmDescripcion.Tag)
                    End If
                    actualizarLineas()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gathers the underlying lines of every selected row. With one row selected, a chosen quantity
    ''' is removed from those lines in order. With several rows selected, a confirmation removes all
    ''' of their lines, and the count shown is of lines, not rows.
    ''' </summary>
    Private Sub btnEliminarLinea_Click(sender As Object, e As EventArgs) _
        Handles btnEliminarLinea.Click
        Dim lstLineas As New List(Of factura_linea)
        For Each l As DataGridViewRow In dgvFacturaLineas.SelectedRows
            lstLineas.AddRange(l.DataBoundItem.lstLineas)
        Next
        If dgvFacturaLineas.SelectedRows.Count = 1 Then
            Dim cantMax As Decimal = dgvFacturaLineas.CurrentRow.DataBoundItem.cant
            Dim decimales As String = parametro.GetValor("USA DECIMALES CONCEPTO", "0", "1 = Permite indicar la cantidad en decimales de un concepto en la factura. 0 = No permite cantidad en decimales")
            Dim tipoCtl As String = "I"
            If (lstLineas.First.servicio_id > 0 And Not lstLineas.First.servicio_id = Cls.ServicioSenia.id AndAlso CInt(decimales) > 0) _
                    OrElse (Not lstLineas.First.Producto.es_producto_stk AndAlso
                            parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO", "SI: si es sistema maneja cantidades de productos con decimales, NO: si solo maneja cantidades entera").Equals("SI")) Then
                tipoCtl = "D"
            End If
            Dim frmCantidad As New FrmIngresar("Indique la cantidad a eliminar: ", "Cantidad", cantMax, tipoCtl, cantMax, True, True)
            ClsEstilo.AplicarEstilo(frmCantidad, ClsVariablesSesion.Instancia)
            If frmCantidad.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim cantidadaquitar As Decimal = CDec(frmCantidad.Tag)
                ' Example: lines of quantity 2 and 3, removing 3. The first line is removed from
                ' the invoice, leaving 1 to remove; the second is reduced to 2 and stays.
                While cantidadaquitar > 0 AndAlso lstLineas.Any
                    Dim fl As factura_linea = lstLineas.First
                    With fl
                        ' A line larger than what remains is only reduced in place; only lines
                        ' that are fully used up leave lst_FacturaLinea.
                        If fl.cantidad > cantidadaquitar Then
                            With fl
                                .cantidad -= cantidadaquitar
                            End With
                            cantidadaquitar = 0
                        Else
                            cantidadaquitar -= fl.cantidad
                            Cls.Factura.lst_FacturaLinea.Remove(fl)
                        End If
                    End With
                    lstLineas.Remove(fl)
                End While
            End If
        Else
            If MessageBox.Show("¿Esta seguro que desea quitar las " & lstLineas.Count.ToString & " líneas seleccionadas?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ' Removes every invoice line found in lstLineas.
                Cls.Factura.lst_FacturaLinea.RemoveAll(Function(x) lstLineas.Contains(x))
            End If
        End If
        actualizarLineas()
    End Sub

    ''' <summary>
    ''' Recomputes the menu state each time it opens. Adding a payment is always enabled. Vuelto is
    ''' enabled only when a payment row is current and CalcularDiferencia is negative. Modifying is
    ''' disabled only for a CTA CTE payment on a credit note.
    ''' </summary>
    Private Sub cmsPagos_Opening(sender As Object, e As CancelEventArgs) Handles cmsPagos.Opening
        btnAgregarPago.Enabled = True
        btnVuelto.Enabled = False
        If dgvPago.CurrentRow IsNot Nothing Then
            btnEliminarPago.Enabled = True
            btnModificarPago.Enabled = ((Cls.Factura.tipo_factura.Trim.ToUpper = "NOTA DE CREDITO") AndAlso (CType(dgvPago.CurrentRow.DataBoundItem, pago).Forma_pago.tipo.Trim.ToUpper = "CTA CTE")) = False
            If CalcularDiferencia() < 0 Then
                btnVuelto.Enabled = True
            End If
        Else
            btnEliminarPago.Enabled = False
            btnModificarPago.Enabled = False
        End If
    End Sub

    Private Sub btnAgregarPago_Click(sender As Object, e As EventArgs) _
        Handles btnAgregarPago.Click


        ' A final invoice created from a prefactura needs the MODIFICAR PAGO DE PREFACTURA
        ' permission. The user must hold it or have it granted in FrmAutorizar; the empty Then
        ' branch means carry on, and Else aborts.
        If Cls.Factura.Prefactura.id > 0 And Not Cls.Factura.v_isPreFactura Then
            Dim Fp As New FrmAutorizar(ClsVariablesSesion.Instancia, "MODIFICAR PAGO DE PREFACTURA", "")
            If usuario_autorizado.EstaAutorizado("MODIFICAR PAGO DE PREFACTURA", 0) OrElse Fp.ShowDialog() = DialogResult.OK Then
            Else
                Exit Sub
            End If
        End If

        ' CalcularDiferencia is evaluated once here and passed as a value to the payment form.
        Dim Frm As Form = New FrmPago(Cls.Factura, Nothing, CalcularDiferencia, True, 1)
        Frm.MdiParent = Nothing
        With CType(Frm, FrmPago)
            ' For a prefactura, Conciliado is taken from the existing payments: any "SI" wins over
            ' "NO", and if neither appears, including when there are no payments, it is set to
            ' Nothing.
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
            ' When PermiteCheques is set, " CHEQUE" is appended to the voucher type given to the
            ' payment form.
            .ComprobanteFormaPago = Cls.Factura.tipo_factura & IIf(PermiteCheques, " CHEQUE", "")
        End With
        If Frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The payment is linked to the invoice and adjusted by AdecuarImportePago before it is
            ' added. Bindings are then reset, card interest is applied, and the lines are
            ' refreshed.
            Cls.Pago = CType(Frm.Tag, pago)
            Cls.Pago.Factura = Cls.Factura
            Cls.AdecuarImportePago()
            Cls.Factura.lst_Pago.Add(Cls.Pago)
            bgsPagos.ResetBindings(False)
            Cls.AplicarInteresesTarjeta()
            ' recalcularPagosCredito is False only while this actualizarLineas call runs; Finally
            ' sets it to True even if the call throws, whatever it was before.
            recalcularPagosCredito = False
            Try
                actualizarLineas()
            Finally
                recalcularPagosCredito = True
            End Try

        End If
    End Sub

End Class
