' Handles the lines, fiscal and point-of-sale parts of the debit and credit note form, and the
' checks run before saving. Each line lives in Cls.Factura.lst_FacturaLinea, and actualizarLineas
' groups them into LineaNota rows bound to dgvFacturaLineas. Every rebind raises
' DataBindingComplete, which recalculates payments and totals. Concept, amount, cheque and lot
' actions change the lines or the session object Cls and then call actualizarLineas.
' ValidarLineas, ControlarPagos and CrearComunicacion return False to stop a save. Option Compare
' Text makes "=" and "<>" between strings ignore case, but not GroupBy keys or Contains.
Option Compare Text

Imports System.ComponentModel
Imports modEntities
Imports modEstilos
Imports modFunciones
Imports modTesoreria
Imports modPermisos
Imports modFiscal
Imports modComunicacion

Partial Public Class FrmNotaCD
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works on Cls.FacturaLinea, which SeleccionarLinea sets when editing and
    ''' btnServicioFactura_Click sets when adding. A Nothing sender means add mode: the line is
    ''' completed and appended. Otherwise the new concept goes to a chosen quantity of the current
    ''' grid row's lines.
    ''' </summary>
    Private Sub btnIndicarServicio_Click(sender As Object, e As EventArgs) _
        Handles btnModificarConcepto.Click
        Dim borraImporte As Boolean = False
        With Cls.FacturaLinea
            ' The previous description, concept and price are captured before any dialog, so later
            ' comparisons and defaults use the line's values as they were.
            Dim descripcionLinea As String = .descripcion
            Dim servicioAnterior As servicio = .Servicio
            Dim servicioSelec As New servicio
            Dim descrStr As String = Cls.FacturaLinea.descripcion
            Dim precio As Decimal = .precio
            Dim servicio_id As Int32
            Dim iva As Decimal
            Dim mensaje As String = ""
            If sender IsNot Nothing Then
                mensaje = "Indique el concepto para la línea: " & .vDescripcionCompleta & "."
            Else
                mensaje = "Indique el concepto a agregar: "
                borraImporte = True
            End If
            ' In add mode, or when the current concept has an account, the flag handed to
            ' getServiciosNCND is False.
            Dim SoloVtasProds As Boolean = borraImporte OrElse Cls.FacturaLinea.Servicio.cuenta_id > 0
            Dim lstServicios = Cls.getServiciosNCND(Not SoloVtasProds)
            Dim frmConcepto As New FrmIngresar(mensaje, "Concepto", lstServicios, "id", "descripcion", .servicio_id)
            ClsEstilo.AplicarEstilo(frmConcepto, ClsVariablesSesion.Instancia)
            If frmConcepto.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' The chosen concept comes back in the dialog's Tag.
                servicioSelec = frmConcepto.Tag
                ' Asks only when a previous concept existed, the concept changed and the line's
                ' text was edited. Example: concept "FLETE" with description "Flete especial"
                ' differs after trimming and upper-casing, so the user decides; with description "
                ' flete " it matches and falls to the Else branch.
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
                    ' In the Else branch a new or changed concept replaces the description.
                    ' Keeping the same concept keeps the text.
                    If servicioAnterior.id = 0 Or servicioAnterior.id <> servicioSelec.id Then
                        descrStr = servicioSelec.descripcion
                    End If
                End If

                ' .servicio_id is still the line's old value here. The amount is therefore asked
                ' for every new line, but only for edited lines that had no concept.
                If .servicio_id = 0 Then
                    ' Stays 0 for debit notes. It is passed to the amount dialog alongside the
                    ' current price.
                    Dim maximoPosibleCredito As Decimal = 0
                    'Evitar amortizar de mas en una línea que tiene Factura ND
                    If Cls.Factura.tipo_factura = "NOTA DE CREDITO" Then
                        ' A concept without an account takes the credited line's subtotal,
                        ' negated. Otherwise the subtotals of the original invoice's lines not yet
                        ' returned are added up. Example: lines of 100 and 50 with the 50 returned
                        ' give 100.
                        If servicioSelec.cuenta_id = 0 Then
                            'multipicar por -1 para que sea negativo
                            maximoPosibleCredito = Cls.FacturaLinea.CredDeb.Factura_linea.v_Subtotal * -1
                        Else
                            For Each li As factura_linea In Cls.FacturaDeNota.lst_FacturaLinea
                                If Not li.vFueDevuelta Then maximoPosibleCredito += li.v_Subtotal
                            Next

                        End If
                    End If
                    Dim frmImporte As New FrmIngresar("Indique el importe para el concepto: " & servicioSelec.descripcion & ".", "Importe",
                                                      .precio, "D"c,
                                                      maximoPosibleCredito, True, True)
                    ClsEstilo.AplicarEstilo(frmImporte, ClsVariablesSesion.Instancia)
                    ' Cancelling keeps the old price when editing. When adding, it leaves without
                    ' appending the line.
                    If frmImporte.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        precio = CDec(frmImporte.Tag)
                    ElseIf borraImporte Then
                        Exit Sub
                    End If
                End If
                If servicioSelec IsNot Nothing Then
                    servicio_id = servicioSelec.id
                End If
                ' The new concept's VAT applies only to reconciled invoices whose concept has an
                ' account. Otherwise the line keeps its VAT.
                If Cls.Factura.conciliado AndAlso servicioSelec.cuenta_id > 0 Then
                    iva = servicioSelec.iva
                Else
                    iva = .iva
                End If
                ' Add mode: the line is filled and its amounts adjusted before the financed amount
                ' is set, and only then joins the invoice list.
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
                    ' Number of units in the selected row that take the new concept. Cancelling
                    ' the quantity dialog leaves 0, so the loop below changes nothing.
                    Dim cantidadActualizar As Decimal = 0
                    If dgvFacturaLineas.CurrentRow.DataBoundItem.cant > 1 Then
                        Dim cantMax As Decimal = dgvFacturaLineas.CurrentRow.DataBoundItem.cant
                        ' The parameter defaults to "0", which keeps quantities whole.
                        Dim decimales As String = parametro.GetValor("USA DECIMALES CONCEPTO", "0", "1 = Permite indicar la cantidad en decimales de un concepto en la factura. 0 = No permite cantidad en decimales")
                        Dim tipoCtl As String = "I"
                        ' Decimal quantities are allowed for a concept other than ServicioSenia
                        ' when the parameter is above 0, or for a non-stock product when the
                        ' product parameter is "SI". tipoCtl then becomes "D", the same mode the
                        ' amount dialog uses.
                        If (Cls.FacturaLinea.servicio_id > 0 And Not Cls.FacturaLinea.servicio_id = Cls.ServicioSenia.id AndAlso CInt(decimales) > 0) _
                                OrElse (Not Cls.FacturaLinea.Producto.es_producto_stk AndAlso
                                        parametro.GetValor("PRODUCTO CANTIDAD CON DECIMALES", "NO",
                                                           "SI: si es sistema maneja cantidades de productos con decimales, NO: si solo maneja cantidades entera").Equals("SI")) Then
                            tipoCtl = "D"
                        End If

                        ' The group's total quantity is both the default and the fifth argument.
                        Dim frmCantidad As New FrmIngresar("Indique a cuantas líneas desea aplicar el concepto: ", "Cantidad",
                                                           cantMax, tipoCtl, cantMax, True, True)
                        ClsEstilo.AplicarEstilo(frmCantidad, ClsVariablesSesion.Instancia)
                        If frmCantidad.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            cantidadActualizar = CDec(frmCantidad.Tag)
                        End If
                    Else
                        cantidadActualizar = 1
                    End If
                    ' The row's own list of lines, shared with the invoice list. Removing from it
                    ' does not remove lines from the invoice.
                    Dim lst As List(Of factura_linea) = dgvFacturaLineas.CurrentRow.DataBoundItem.lstLineas
                    ' Lines are consumed from the front. Example: lines of 3 and 2 with 4 to
                    ' update. The first line is changed whole, leaving 1. The second is split: it
                    ' becomes 1 unit with the new concept, and a clone of 1 unit keeps the old
                    ' data.
                    While cantidadActualizar > 0 AndAlso lst.Any
                        Dim fl As factura_linea = lst.First
                        With fl
                            Dim flr As factura_linea
                            If fl.cantidad > cantidadActualizar Then
                                ' The clone is taken before any change, so the remainder keeps the
                                ' old concept, price and VAT.
                                flr = fl.Clone
                                ' The quantity is reduced before AdecuarImporteLinea, so the
                                ' amounts are computed for the split quantity.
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
                                ' The remainder becomes a separate invoice line, and the loop
                                ' stops.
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
                        lst.Remove(fl)
                    End While
                End If

                ' Regroups the grid so split or changed lines fall into their new rows.
                actualizarLineas()
            End If
        End With
    End Sub

    Private Sub btnModificarImporte_Click(sender As Object, e As EventArgs) _
        Handles btnModificarImporte.Click
        ' The grid is rebuilt only when CargarImporte reports True.
        If Me.CargarImporte Then
            actualizarLineas()
        End If
    End Sub

    Private Sub btnNuevoLoteFiscal_Click(sender As Object, e As EventArgs) Handles btnNuevoLoteFiscal.Click
        ' A fiscal controller may have only one open lot at a time.
        If Cls.Fiscal.LotesAbiertos.Count > 0 Then
            MessageBox.Show("Ya existe un lote abierto para esta controladora fiscal.")
            Exit Sub
        End If
        Dim FAbrirLotesFiscal As New FrmLoteFiscal(ClsVariablesSesion.Instancia, Nothing)
        If FAbrirLotesFiscal.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Cls.Fiscal.LotesAbiertos.Add(FAbrirLotesFiscal.Tag)
            lblNroLoteFiscal.Text = CType(FAbrirLotesFiscal.Tag, fiscal_lote).nro_lote
            With cbxLoteFiscal
                ' Clearing DataSource first makes the combo re-read LotesAbiertos. Assigning the
                ' same list instance again would not refresh the items.
                .DataSource = Nothing
                .ValueMember = "id"
                .DisplayMember = "nro_lote"
                .DataSource = Cls.Fiscal.LotesAbiertos
                .SelectedItem = FAbrirLotesFiscal.Tag
            End With
        End If
    End Sub

    Private Sub cbxLoteFiscal_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxLoteFiscal.SelectedIndexChanged
        If cbxLoteFiscal.SelectedItem IsNot Nothing Then
            ' Keeps Cls.FiscalLote equal to the combo's selection, or Nothing with no selection.
            Cls.FiscalLote = cbxLoteFiscal.SelectedItem
            lblNroLoteFiscal.Text = Cls.FiscalLote.nro_lote
        Else
            Cls.FiscalLote = Nothing
            lblNroLoteFiscal.Text = ""
        End If
    End Sub

    Private Sub cbxLoteFiscal_Validating(sender As Object, e As CancelEventArgs) Handles cbxLoteFiscal.Validating
        ' Required only while the fiscal panel is shown and the combo is enabled. Cancelling keeps
        ' focus on the combo.
        If Not spcFiscalPagos.Panel1Collapsed AndAlso cbxLoteFiscal.Enabled AndAlso cbxLoteFiscal.SelectedItem Is Nothing Then
            erpError.SetError(lblNroLoteFiscal, "Abra un nuevo lote")
            e.Cancel = True
        Else
            erpError.SetError(lblNroLoteFiscal, Nothing)
        End If
    End Sub

    Private Sub cbxFiscal_Validating(sender As Object, e As CancelEventArgs) Handles cbxFiscal.Validating
        ' Same rule as the lot combo: checked only when the fiscal panel is visible and the combo
        ' is enabled.
        If Not spcFiscalPagos.Panel1Collapsed AndAlso cbxFiscal.Enabled AndAlso cbxFiscal.SelectedItem Is Nothing Then
            erpError.SetError(cbxFiscal, "Indique la controladora fiscal")
            e.Cancel = True
        Else
            erpError.SetError(cbxFiscal, Nothing)
        End If
    End Sub
    Private Sub btnServicioFactura_Click(sender As Object, e As EventArgs) Handles btnServicioFactura.Click
        ' A new line for the concept: btnIndicarServicio_Click adds it to the note when called
        ' without a sender.
        Cls.FacturaLinea = New factura_linea With {.cantidad = 1, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos, .Factura = Cls.Factura}
        btnIndicarServicio_Click(Nothing, e)
    End Sub

    ''' <summary>
    ''' One grid row per group of equal lines (same concept, product, description, price, VAT and
    ''' credited line). cant is their total quantity and lstLineas the lines themselves.
    ''' </summary>
    Public Class LineaNota
        Public Property lstLineas As New List(Of factura_linea)
        ''' <summary>
        ''' Total quantity of the grouped lines, shown as the row's quantity and used as the maximum
        ''' when editing a concept.
        ''' </summary>
        Public ReadOnly Property cant As Decimal
            Get
                Return lstLineas.Sum(Function(l) l.cantidad)
            End Get
        End Property
        Public ReadOnly Property vServicio As String
            Get
                ' First needs a non-empty list. Groups built by actualizarLineas always hold at
                ' least one line.
                Return lstLineas.First.vServicio
            End Get
        End Property
        Public ReadOnly Property vGastoTipo As String
            Get
                Return lstLineas.First.vGastoTipo
            End Get
        End Property
        Public ReadOnly Property vDescripcionCompleta As String
            Get
                Return lstLineas.First.vDescripcionCompleta
            End Get
        End Property
        Public ReadOnly Property precio As Decimal
            Get
                ' Price and VAT are part of the grouping key, so the first line's value holds for
                ' the whole group.
                Return lstLineas.First.precio
            End Get
        End Property
        Public ReadOnly Property iva As Decimal
            Get
                Return lstLineas.First.iva
            End Get
        End Property
        ''' <summary>
        ''' Interest, sumptuary tax and subtotal are summed over the group rather than taken from
        ''' the first line.
        ''' </summary>
        Public ReadOnly Property interes As Decimal
            Get
                Return lstLineas.Sum(Function(l) l.interes)
            End Get
        End Property
        Public ReadOnly Property suntuario As Decimal
            Get
                Return lstLineas.Sum(Function(l) l.suntuario)
            End Get
        End Property
        Public ReadOnly Property v_Subtotal As Decimal
            Get
                Return lstLineas.Sum(Function(l) l.v_Subtotal)
            End Get
        End Property
    End Class

    Protected Sub actualizarLineas()
        ' Lines whose EstadoFila is "D" are left out. The key is compared by ordinary string
        ' equality, so case matters here. Example: two lines with key "5|0|Flete|100|21|0|0" form
        ' one row with their quantities added; "flete" would form another row.
        Dim filas = Cls.Factura.lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D").
            GroupBy(Function(l) String.Join("|", l.servicio_id, l.producto_id, l.descripcion, l.precio, l.iva, l.CredDeb.factura_linea_id, l.Cheque_Movimiento.Cheque.id)).
            Select(Function(g) New LineaNota With {.lstLineas = g.ToList}).ToList
        dgvFacturaLineas.DataSource = filas
        ' Saving is enabled only when at least one row remains.
        btnGuardar.Enabled = filas.Count > 0
    End Sub

    Private Sub SeleccionarLinea()
        ' CurrentRow may be Nothing. In that case Cls.FacturaLinea keeps its value.
        Dim fila = TryCast(dgvFacturaLineas.CurrentRow?.DataBoundItem, LineaNota)
        If fila IsNot Nothing Then Cls.FacturaLinea = fila.lstLineas.First
    End Sub

    Private Sub dgvFacturaLineas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvFacturaLineas.DataBindingComplete
        ' A credit note made from an invoice rebuilds its payments from the lines, except while a
        ' payment is being edited or only the payments change.
        If Cls.Factura.tipo_factura = "NOTA DE CREDITO" AndAlso Not soloPagos AndAlso recalcularPagosCredito _
            AndAlso Cls.FacturaDeNota.id > 0 AndAlso Cls.Factura.prefactura_id = 0 Then
            Cls.ActualizarPagosCredito(True, False)
            bgsPagos.ResetBindings(False)
        End If
        ' Totals are recalculated after every rebind, whether or not the credit payments were
        ' rebuilt.
        CalcularTotalPago()
        CalcularTotalFactura()
        ' The interest column appears only when some line not marked "D" has non-zero interest.
        colInteres.Visible = Cls.Factura.lst_FacturaLinea.Exists(Function(x) x.EstadoFila <> "D" AndAlso x.interes <> 0)
    End Sub

    Private Sub cbxTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxTipo.SelectedIndexChanged, cbxPtoVta.SelectedIndexChanged
        ' Load binds both combos before it sets refrescarPV, and then calls this once itself.
        If Not refrescarPV OrElse cbxPtoVta.SelectedItem Is Nothing OrElse soloPagos Then Exit Sub
        ' Handles both combos. The point of sale drives the note's number, fiscal panel and
        ' observations.
        Dim pto = CType(cbxPtoVta.SelectedItem, pto_vta)
        With Cls.Factura
            .tipo = cbxTipo.Text
            .Pto_vta = pto
            .pto_vta_id = pto.id
            ' The fiscal panel is for type "T" and for fiscal printers that do not use the web
            ' service.
            spcFiscalPagos.Panel1Collapsed = Not (cbxTipo.Text = "T" OrElse (pto.vEsFiscal AndAlso Not pto.v_FEWebService))
            ' A fiscal point of sale linked to a fiscal record takes the controller's last number
            ' plus one, padded to 8 digits: 41 becomes "00000042". Type "X" keeps the typed
            ' number.
            If pto.vEsFiscal AndAlso pto.PtoVtaFiscal.pto_vta_id > 0 Then
                txtNroFact.Text = modFunciones.FuncUtiles.CerosAIzq(Cls.iFiscal.getUltimoNroFactura(Cls.Factura) + 1, 8, "0", True)
            ElseIf cbxTipo.Text <> "X" Then
                txtNroFact.Text = modFunciones.FuncUtiles.CerosAIzq(.ReturnLastNro(.sucursal_id, cbxTipo.Text, .conciliado, pto.id), 8, "0", True)
            End If
        End With
        If Not spcFiscalPagos.Panel1Collapsed Then
            ' The controller list holds active controllers of this point of sale. The first one
            ' bound becomes Cls.Fiscal, and its open lots fill the lot combo.
            cbxFiscal.DataSource = ClsEnumerados.Instancia.lst_Fiscal.Where(Function(f) Not f.baja AndAlso f.pto_vta_id = pto.id).ToList
            cbxFiscal.DisplayMember = "nombre"
            Cls.Fiscal = TryCast(cbxFiscal.SelectedItem, fiscal)
            If Cls.Fiscal IsNot Nothing Then
                cbxLoteFiscal.DataSource = Nothing
                cbxLoteFiscal.ValueMember = "id"
                cbxLoteFiscal.DisplayMember = "nro_lote"
                cbxLoteFiscal.DataSource = Cls.Fiscal.LotesAbiertos
            End If
        End If
        chkObservaciones.Checked = pto.VObservaciones
        ' Type A notes never go to a final consumer.
        If cbxTipo.Text = "A" Then chkConsumidorFinal.Checked = False
        chkConsumidorFinal.Enabled = cbxTipo.Text <> "A"
        ' Called with True after every point-of-sale or type change.
        BloquearNroFactura(True)
    End Sub

    Private Sub cbxPtoVta_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxPtoVta.Validating
        ' A point of sale is always required. Cancelling keeps focus until one is chosen.
        If cbxPtoVta.SelectedItem Is Nothing Then
            erpError.SetError(cbxPtoVta, "Indique el punto de venta")
            e.Cancel = True
        Else
            erpError.SetError(cbxPtoVta, Nothing)
        End If
    End Sub

    Private Sub chkObservaciones_CheckedChanged(sender As Object, e As EventArgs) Handles chkObservaciones.CheckedChanged
        lblObservPie.Visible = chkObservaciones.Checked
    End Sub

    Private Sub chkConsumidorFinal_VisibleChanged(sender As Object, e As EventArgs) Handles chkConsumidorFinal.VisibleChanged
        lblConsumidorFinal.Visible = chkConsumidorFinal.Visible
    End Sub

    Private Sub cmsLinea_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsLinea.Opening
        ' The choices use Cls.FacturaLinea, the line SeleccionarLinea set, to detect a cheque
        ' line.
        Dim filas = dgvFacturaLineas.SelectedRows.Count
        ' Concept, amount and description change one row at a time; several rows can be removed
        ' at once. Lines of returned cheques keep the cheque's amount.
        Dim esCheque = filas = 1 AndAlso Cls.FacturaLinea.Cheque_Movimiento.Cheque.id > 0
        btnModificarConcepto.Enabled = filas = 1 AndAlso Not esCheque
        btnModificarImporte.Enabled = filas = 1 AndAlso Not esCheque
        btnModificarDescripcion.Enabled = filas = 1
        btnEliminarLinea.Enabled = filas > 0
        ' With no row selected the menu does not open.
        e.Cancel = filas = 0
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        If MessageBox.Show("¿Esta seguro que desea salir?", "Atencion, ¿Salir?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Me.Close()
        End If
    End Sub

    Private Sub FrmNotaCD_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Focus goes to the payments grid when only payments are being edited, otherwise to the
        ' lines grid.
        If soloPagos Then dgvPago.Focus() Else dgvFacturaLineas.Focus()
    End Sub

    ''' <summary>
    ''' Cheque returned to the customer: the menu item's Tag ("RECHAZO CHEQUE" or "CAMBIO CHEQUE")
    ''' names the concept type. The line carries the cheque, whose movement is saved with the note.
    ''' </summary>
    Private Sub btnCambiarCheque_Click(sender As Object, e As EventArgs) Handles btnCambiarCheque.Click, btnRechazarCheque.Click
        ' The ToolStripItem's Tag holds the concept type to look for.
        Dim tipo As String = CType(sender, ToolStripItem).Tag
        ' A concept's tipo may list several types separated by commas. After upper-casing, one
        ' entry must equal the Tag exactly, because Contains on an array ignores Option Compare.
        Dim serv = ClsEnumerados.Instancia.lstServicio.Find(Function(s) s.tipo.ToUpper.Split(","c).Contains(tipo))
        If serv Is Nothing Then
            MessageBox.Show($"No existe un concepto de tipo {tipo}.", "Atención")
            Exit Sub
        End If
        ' Offers the customer's cheques in portfolio that are not already on a line of this note.
        Dim lstCheques = cheque.FillListByEntidad(Cls.Factura.entidad_id, Cls.getConn).
            FindAll(Function(c) c.vEnCartera AndAlso Not Cls.Factura.lst_FacturaLinea.Exists(Function(l) l.Cheque_Movimiento.Cheque.id = c.id))
        If lstCheques.Count = 0 Then
            MessageBox.Show("El cliente no tiene cheques para devolver.", "Atención")
            Exit Sub
        End If
        Dim frm As New FrmIngresar("Indique el cheque a devolver:", "Cheque", lstCheques, "id", "nro_cheque", 0)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If frm.ShowDialog = DialogResult.OK Then
            Dim c As cheque = frm.Tag
            ' One unit priced at the cheque's amount. The description joins the concept, cheque
            ' number and bank.
            Dim fl As New factura_linea With {.cantidad = 1, .moneda_id = ClsEnumerados.tipoMonedaEnum.Pesos, .Factura = Cls.Factura, .servicio_id = serv.id, .Servicio = serv,
                                              .descripcion = $"{serv.descripcion} Nro. {c.nro_cheque} {c.banco}", .precio = c.importe}
            fl.Cheque_Movimiento.Cheque = c
            Cls.AdecuarImporteLinea(fl)
            Cls.Factura.lst_FacturaLinea.Add(fl)
            actualizarLineas()
        End If
    End Sub

    Protected Function ValidarLineas() As Boolean
        ' The first invalid line stops the check with a message. Lines marked "D" are not checked.
        For Each fl In Cls.Factura.lst_FacturaLinea.FindAll(Function(l) l.EstadoFila <> "D")
            ' A line needs a concept, a product or a stock product.
            If fl.servicio_id = 0 AndAlso fl.producto_id = 0 AndAlso fl.producto_stk_id = 0 Then
                MessageBox.Show($"Indique el concepto de la línea {fl.descripcion}.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            If fl.precio = 0 Then
                MessageBox.Show($"La línea {fl.descripcion} no tiene importe.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Card, cheque and account payments with missing data reopen FrmPago. When one did, the save
    ''' starts again from the button so that every check runs on the completed payments.
    ''' </summary>
    Private Function ControlarPagos(sender As Object, e As EventArgs) As Boolean
        ' Incomplete means a card payment without lot or coupon, a third-party cheque or e-cheque
        ' without its data, or an account payment with 0 instalments.
        Dim incompletos = Cls.Factura.lst_Pago.FindAll(Function(p)
                                                           Dim tipo = p.Forma_pago.tipo.ToUpper
                                                           Return (p.Forma_pago.nombre.ToLower.Contains("tarjeta") AndAlso (p.PagoTarjeta.Lote_ Is Nothing OrElse p.PagoTarjeta.cupon = 0)) _
                                                               OrElse ((tipo = "CHEQUE TERCERO" OrElse tipo = "E-CHEQ CHEQUE TERCERO") AndAlso Not p.ChequeMovimiento.Cheque.vDatosCargados) _
                                                               OrElse (tipo = "CTA CTE" AndAlso p.PagoCtaCte.cuotas = 0)
                                                       End Function)
        If incompletos.Count = 0 Then Return True
        For Each p In incompletos
            Dim frm As Form = modPermisos.ClsPermisos.loadForm(New FrmPago(ClsVariablesSesion.Instancia, p, False, Decimal.Zero, Nothing, False, False, Date.MinValue, True, Cls.Factura.Cliente, False, Nothing), False)
            ' loadForm may return a different form, so the FrmPago settings are applied only when
            ' it really is one.
            If TypeOf frm Is FrmPago Then
                With CType(frm, FrmPago)
                    .Conciliado = Cls.Factura.conciliado
                    .ComprobanteFormaPago = Cls.Factura.tipo_factura
                End With
            End If
            ' ShowDialog needs a top-level form, so any MDI parent is cleared.
            frm.MdiParent = Nothing
            ' Cancelling any payment stops the save.
            If frm.ShowDialog() <> DialogResult.OK Then Return False
            bgsPagos.ResetBindings(False)
        Next
        ' The save starts again from its button handler. That run finds no incomplete payments and
        ' continues, while this call returns False so the current run stops.
        If soloPagos Then btnGuardarSoloPagos_Click(sender, e) Else btnGuardar_Click(sender, e)
        Return False
    End Function

    ''' <summary>
    ''' With communications in use, the note's communication is filled in and shown to the user.
    ''' Cancelling it stops the save.
    ''' </summary>
    Private Function CrearComunicacion(sender As Object) As Boolean
        ' Communications are used only with at least one category and the parameter "USA
        ' COMUNICACIONES" set to "1".
        If ClsEnumerados.Instancia.lst_ComunicacionCat.Count = 0 OrElse parametro.GetValor("USA COMUNICACIONES", "0", "") <> "1" Then Return True
        With Cls.Factura
            ' Example: "NOTA DE CREDITO" number 123 gives "Nota De Credito Nro.: 123".
            .Comunicacion_linea.observaciones = $"{System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(.tipo_factura.ToLower)} Nro.: {.nro_factura}"
            .Comunicacion_linea.motivo_id = motivo.getMotivoId(.tipo_factura, 0, "CLIENTE")
            .Comunicacion_linea.entidad_id = .entidad_id
            ' Only a communication that is not yet saved gets its entity and category.
            If .Comunicacion_linea.Comunicacion.id = 0 Then
                .Comunicacion_linea.Comunicacion.Entidad = .Entidad
                .Comunicacion_linea.Comunicacion.entidad_id = .entidad_id
                .Comunicacion_linea.Comunicacion.comunicacion_cat_id = comunicacion_cat.getComunicacionCatId("FACTURACION", "CLIENTE")
            End If
            Dim comF As New FrmComunicacion(.Comunicacion_linea, "CLIENTE", False, False)
            If comF.ShowDialog <> DialogResult.OK Then Return False
            ' The edited communication line from the dialog's Tag replaces the note's line.
            .Comunicacion_linea = comF.Tag
        End With
        Return True
    End Function

End Class
