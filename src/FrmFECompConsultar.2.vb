' Queries AFIP's electronic-invoice web service for a range of issued vouchers of one point of
' sale and voucher type, and lists them in a grid. Rows with no linked local invoice are
' highlighted in red. From a selected row the user can insert a new local invoice or overwrite an
' existing one. Load fills both combos; Consultar validates, expands the number range and runs the
' query on a background task. Results are read back from the shared Cls.lstFe and bound to the
' grid, which triggers the row colouring. Insert and update each run inside a transaction held by
' Cls, then re-run the query.
Option Compare Text

Imports modEntities
Imports modEstilos
Imports modFiscal.wsfev1
Imports modFunciones

Public Class FrmFECompConsultar

    ''' <summary>
    ''' Shared by every handler: it holds the last query result in lstFe and the transaction opened
    ''' by IniciarTrn for insert/update.
    ''' </summary>
    Private Cls As New ClsFacturaElectronica


    Private Sub FrmFECompConsultar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        With cbxPuntoVenta
            .DisplayMember = "vDescripcionNro"
            .ValueMember = "id"
            ' Only points of sale that are marked conciliado and whose TIPO_FACTURA additional
            ' value is "E" are offered.
            .DataSource = ClsEnumerados.Instancia.lstPtoVtaSucursal.FindAll(Function(x) x.conciliado And x.getAdicional("TIPO_FACTURA") = "E").ToList()
        End With

        cargarComboTipo()
        lblCantNoBD.Text = ""
    End Sub
    Private Sub cargarComboTipo()
        Dim lst As List(Of afip_tablas) = afip_tablas.GetListaTiposComprobanteVenta()

        With cbxTipoComprobante
            .DisplayMember = "descripcion"
            .ValueMember = "id"
            .DataSource = lst
        End With
    End Sub

    Private Sub txtNro_Leave(sender As Object, e As EventArgs) Handles txtNroDesde.Leave, txtNroHasta.Leave
        ' Pads the typed number with leading zeros to 8 characters, e.g. 202 becomes 00000202.
        sender.Text = CerosAIzq(sender.Text, 8, "0", True)
    End Sub

    Private Sub txtNro_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNroDesde.KeyPress, txtNroHasta.KeyPress
        ' Enter is swallowed and turned into a Tab so focus moves on; any other key is passed
        ' through contDecimal, which returns the character to use.
        If e.KeyChar = ChrW(Keys.Return) Then
            e.Handled = True
            SendKeys.Send("{TAB}")
        Else
            e.KeyChar = contDecimal(sender, e.KeyChar, True, 2)
        End If
    End Sub

    Private Sub btnConsultar_Click(sender As Object, e As EventArgs) Handles btnConsultar.Click
        ' Runs the Validating handlers (number range and voucher type); if any of them cancels, no
        ' query is made.
        If Me.ValidateChildren() Then

            Dim frm As New Form
            Try
                frm = CargarBarraDeProgreso("Consultando Web Service AFIP")

                ' If either number box is not numeric, CInt throws inside
                ' ArmarListaNrosComprobantes and the Catch below reports it.
                CargarFacturas(cbxPuntoVenta.SelectedItem, cbxTipoComprobante.SelectedItem, ArmarListaNrosComprobantes())

                CerrarBarraDeProgreso(frm)

                If Cls.lstFe.Count = 0 Then
                    MessageBox.Show("No se encontraron facturas con esos filtros.", "No encontramos nada.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    dgvFacturas.DataSource = Nothing
                    lblCantNoBD.Text = ""
                Else
                    ' Binding raises DataBindingComplete, which colours the unmatched rows and
                    ' sets lblCantNoBD.
                    dgvFacturas.DataSource = New SortList(Of FECompConsResponse)(Cls.lstFe)
                End If

                dgvFacturas.Refresh()

            Catch ex As Exception
                CerrarBarraDeProgreso(frm)
                dgvFacturas.DataSource = Nothing
                lblCantNoBD.Text = ""
                ' GetBaseException unwraps the AggregateException rethrown by CargarFacturas, so
                ' the user sees the innermost error message.
                MessageBox.Show(ex.GetBaseException().Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

        End If

    End Sub

    Private Sub CargarFacturas(ptoVta As pto_vta, ComprobanteAfip As afip_tablas, listaNros As List(Of Integer))

        ' The web service call runs off the UI thread. The loop below pumps messages with DoEvents
        ' so the progress form keeps repainting, and it exits only when the task completes
        ' normally. A faulted task rethrows its AggregateException to btnConsultar_Click.
        Dim t As New Task(Sub() Cls.ConsultarComprobantesEmitidosWSAfip(ptoVta, ComprobanteAfip.codigo, listaNros))
        t.Start()
        While (Not t.Status = TaskStatus.RanToCompletion)
            Application.DoEvents()
            If t.IsFaulted Then Throw t.Exception
        End While

    End Sub

    Private Function ArmarListaNrosComprobantes() As List(Of Integer)
        ' The range is inclusive, e.g. 00000010 to 00000012 gives [10, 11, 12]. If desde is
        ' greater than hasta, the loop adds nothing and the list is empty.
        Dim desde As Integer = CInt(txtNroDesde.Text)
        Dim hasta As Integer = CInt(txtNroHasta.Text)

        Dim nros As New List(Of Integer)

        For i As Integer = desde To hasta
            nros.Add(i)
        Next

        Return nros
    End Function

    Private Sub txtNroHasta_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtNroHasta.Validating
        If txtNroHasta.TextLength = 0 Or txtNroDesde.TextLength = 0 Then
            ErrorProvider1.SetError(sender, "Debe ingresar un Nro. Desde y Hasta")
            e.Cancel = True
        Else
            ' This is a string comparison, not a numeric one. Both boxes are padded to 8 digits on
            ' Leave, so equal-length digit strings order the same way as their numbers.
            If txtNroHasta.Text < txtNroDesde.Text Then
                ErrorProvider1.SetError(sender, "Hasta debe ser mayor que Desde")
                e.Cancel = True
            Else
                ErrorProvider1.SetError(sender, Nothing)
            End If
        End If
    End Sub

    Private Sub btnExportarExcel_Click(sender As Object, e As EventArgs) Handles btnExportarExcel.Click
        ' Export is skipped when the grid has no rows.
        If dgvFacturas.RowCount > 0 Then
            DataGridView2Excel(dgvFacturas)
        End If
    End Sub

    ''' <summary>
    ''' Every time the menu opens, insert and update start disabled and are re-enabled from the
    ''' current selection. Insert becomes visible and enabled only when exactly one row is selected
    ''' and it has no local invoice (Factura missing or id 0). Update is enabled for any single
    ''' selected row.
    ''' </summary>
    Private Sub cmsFacturasAfip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsFacturasAfip.Opening
        btnInsertarFE.Enabled = False
        btnActualizarFE.Enabled = False
        btnExportarExcel.Enabled = (dgvFacturas.Rows.Count <> 0)

        If dgvFacturas.SelectedRows.Count = 1 Then
            Dim fila = CType(dgvFacturas.CurrentRow.DataBoundItem, FECompConsResponse)
            If fila.Factura Is Nothing OrElse fila.Factura.id = 0 Then
                btnInsertarFE.Visible = True
                btnInsertarFE.Enabled = True
            End If
            btnActualizarFE.Enabled = True
        End If
    End Sub

    Private Sub dgvFacturas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvFacturas.DataBindingComplete
        Dim i As Integer = 0
        ' Counts and paints red each row whose Factura is missing or has id 0. For example, three
        ' such rows set the label to "# No Registradas en la BD: 3"; none clears it.
        For Each fila As DataGridViewRow In dgvFacturas.Rows
            Dim fe = CType(fila.DataBoundItem, FECompConsResponse)
            If fe.Factura Is Nothing OrElse fe.Factura.id = 0 Then
                fila.DefaultCellStyle.BackColor = Color.Red
                i += 1
            End If
        Next
        If i <> 0 Then
            lblCantNoBD.Text = "# No Registradas en la BD: " & i
        Else
            lblCantNoBD.Text = ""
        End If
    End Sub

    Private Sub cbxTipoComprobante_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxTipoComprobante.Validating
        ' An empty combo text cancels validation, which blocks the query in btnConsultar_Click.
        If cbxTipoComprobante.Text.Length = 0 Then
            ErrorProvider1.SetError(sender, "Debe seleccionar un valor")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(cbxTipoComprobante, Nothing)
        End If
    End Sub

    Private Sub btnInsertarFE_Click(sender As Object, e As EventArgs) Handles btnInsertarFE.Click
        Dim sePudo As Boolean = False
        ' The insert runs inside Cls's transaction: it is committed on success and rolled back on
        ' any exception. Only after a commit is the query re-run by calling the click handler
        ' directly, so the grid shows the updated link state.
        Cls.IniciarTrn()
        Try
            Cls.InsertarFacturaDeElectronica(CType(dgvFacturas.CurrentRow.DataBoundItem, FECompConsResponse), CType(cbxPuntoVenta.SelectedItem, pto_vta))
            Cls.gettrn.Commit()
            sePudo = True
        Catch ex As Exception
            Cls.gettrn.Rollback()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        If sePudo Then
            MessageBox.Show("Se ha guardado correctamente la Factura Electrónica en la BD", "Éxito!", MessageBoxButtons.OK, MessageBoxIcon.Information)
            btnConsultar_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub btnActualizarFE_Click(sender As Object, e As EventArgs) Handles btnActualizarFE.Click
        Dim fe = CType(dgvFacturas.CurrentRow.DataBoundItem, FECompConsResponse)

        Dim textoBusqueda = InputBox("Ingrese el número de factura a buscar en la BD:" & vbNewLine & "  • Completo:   0001-00000202" & vbNewLine & "  • Abreviado:  1-202  (se completan los ceros)" & vbNewLine & "  • Solo nro.:  202    (busca en todos los pto. de venta)", "Buscar Factura Existente", "")
        ' InputBox returns an empty string on Cancel, so cancelling stops here.
        If String.IsNullOrWhiteSpace(textoBusqueda) Then Return
        Dim nroFactura As String = textoBusqueda.Trim()
        Dim guionPos As Integer = nroFactura.IndexOf("-")
        ' With a hyphen, each side is padded separately, e.g. "1-202" becomes "0001-00000202".
        If guionPos > -1 Then
            nroFactura = CerosAIzq(nroFactura.Substring(0, guionPos), 4, "0", True) & "-" & CerosAIzq(nroFactura.Substring(guionPos + 1), 8, "0", True)
        Else
            ' Sin guión: solo número → completar con ceros a 8 dígitos (sin pto. de venta)
            nroFactura = CerosAIzq(nroFactura, 8, "0", True)
        End If
        Dim nroDocs = New List(Of String) From {nroFactura}
        Dim facturas = factura.FillListByComprobantes(nroDocs, ClsVariablesSesion.Instancia.getConn, 0, "")
        If facturas.Count = 0 Then
            MessageBox.Show("No se encontraron facturas de tipo VENTA con el número ingresado.", "Sin resultados", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Each match is wrapped with its number, date, customer, voucher type and total for
        ' display in the picker. The chosen factura comes back in frmShow.Tag.
        Dim lstFacturas As List(Of ci(Of String, String, String, String, String, factura)) = facturas.Select(Function(f) New ci(Of String, String, String, String, String, factura)(f.nro_factura, f.fecha.ToString("dd/MM/yyyy"), f.getAdicional("vApeyNomC"), f.v_TipoComprobante, f.getAdicional("vTotalFactura"), f)).ToList
        Dim frmShow As New FrmGrillaConBuscador(lstFacturas, "Seleccione la Factura a Actualizar con datos de FE", True, False)
        ClsEstilo.AplicarEstilo(frmShow, ClsVariablesSesion.Instancia)
        If frmShow.ShowDialog = Windows.Forms.DialogResult.OK Then
            If Not frmShow.Tag Is Nothing Then
                Dim fac As factura = frmShow.Tag

                ' The AFIP voucher number is rebuilt from the response as 4-digit point of sale
                ' plus 8-digit number. CbteFch must be in yyyyMMdd form, or ParseExact throws
                ' here, outside any Try.
                Dim nroComprobante = CerosAIzq(fe.PtoVta, 4, "0", True) & "-" & CerosAIzq(fe.CbteDesde, 8, "0", True)
                Dim fechaComp = DateTime.ParseExact(fe.CbteFch, "yyyyMMdd", Nothing).ToString("dd/MM/yyyy")
                Dim msgConfirm = String.Format("¿Confirma actualizar la Factura Nro.: {0}?{1}", fac.nro_factura, vbNewLine)
                msgConfirm = msgConfirm & String.Format("Se actualizarán los siguientes datos con los del comprobante AFIP:{0}", vbNewLine)
                msgConfirm = msgConfirm & String.Format("  - Nro. Factura: {0}{1}", nroComprobante, vbNewLine)
                msgConfirm = msgConfirm & String.Format("  - Fecha: {0}{1}", fechaComp, vbNewLine)
                msgConfirm = msgConfirm & String.Format("  - FE Response (CAE: {0})", fe.CodAutorizacion)

                ' The default button is No, so pressing Enter does not overwrite the invoice.
                If MessageBox.Show(msgConfirm, "Confirmar Actualización", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                    Dim sePudo As Boolean = False
                    ' Same commit/rollback-then-requery pattern as the insert path, applied to the
                    ' invoice the user picked.
                    Cls.IniciarTrn()
                    Try
                        Cls.ActualizarDatosFEEnFactura(fac, fe, CType(cbxPuntoVenta.SelectedItem, pto_vta))
                        Cls.gettrn.Commit()
                        sePudo = True
                    Catch ex As Exception
                        Cls.gettrn.Rollback()
                        MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Try

                    If sePudo Then
                        MessageBox.Show("Se ha actualizado correctamente la Factura Electrónica en la BD.", "Éxito!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        btnConsultar_Click(Nothing, Nothing)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub btnCopiar_Click(sender As Object, e As EventArgs) Handles btnCopiar.Click
        If dgvFacturas.SelectedRows.Count = 0 Then Return
        ' Copies the current cell's text to the clipboard. Nothing is copied when no row is
        ' selected or the cell value is empty or null.
        If dgvFacturas.CurrentCell Is Nothing OrElse String.IsNullOrEmpty(Convert.ToString(dgvFacturas.CurrentCell.Value)) Then Return
        My.Computer.Clipboard.SetText(dgvFacturas.CurrentCell.Value.ToString)

    End Sub

    Private Sub FrmFECompConsultar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form.
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

End Class
