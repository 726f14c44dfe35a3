' Queries the electronic invoices already issued for a point of sale, voucher type and inclusive
' number range through a web-service call, shows them in a grid and lets the user link each result
' to the local database. The Consultar button validates the inputs, builds the number list, runs
' the query on a background task while pumping UI messages, then binds the responses held in the
' shared Cls instance to dgvFacturas. When binding completes, every row whose response has no
' stored factura is marked in red, and the context menu enables insert or update to match. Insert
' and update each wrap their database call in a transaction on Cls and rerun the query afterwards
' so the colors and count refresh. Option Compare Text makes every string "=" and "<" here a
' case-insensitive text comparison.
Option Compare Text
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modFunciones
Imports modFunciones.FuncUtiles
Imports modEstilos.ClsEstilo
Public Class FrmFECompConsultar
    ''' <summary>
    ''' One ClsFacturaElectronica is shared by all handlers: the query fills its lstFe, and insert
    ''' and update open, commit or roll back its transaction through IniciarTrn and gettrn.
    ''' </summary>
    Private Cls As New ClsFacturaElectronica



    Private Sub FrmFECompConsultar_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AplicarEstilo(Me, modEntities.ClsVariablesSesion.Instancia)
        With cbxPuntoVenta
            .DisplayMember = "vDescripcionNro"
            .ValueMember = "id"
            ' Only points of sale flagged conciliado whose TIPO_FACTURA extra value equals "E" are
            ' offered; under Option Compare Text a lowercase "e" also matches.
            .DataSource = ClsEnumerados.Instancia.lstPtoVtaSucursal.FindAll(Function(x) x.conciliado And x.getAdicional("TIPO_FACTURA") = "E").ToList
        End With
        cargarComboTipo()

        ' The label starts empty and is filled only by DataBindingComplete, when some bound row
        ' lacks a stored invoice.
        lblCantNoBD.Text = ""
    End Sub

    Private Sub cargarComboTipo()
        Dim lstTipos As List(Of modEntities.afip_tablas) = modEntities.afip_tablas.GetListaTiposComprobanteVenta
        With cbxTipoComprobante
            .DisplayMember = "descripcion"
            .ValueMember = "id"
            .DataSource = lstTipos
        End With
    End Sub

    Private Sub txtNro_Leave(sender As Object, e As EventArgs) Handles txtNroDesde.Leave, txtNroHasta.Leave
        ' Both number boxes share this handler through the late-bound sender. Normalising to width
        ' 8 on Leave matters because Leave runs before Validating, so txtNroHasta_Validating
        ' compares texts of equal length.
        sender.Text = FuncUtiles.CerosAIzq(sender.Text, 8, "0", True)
    End Sub

    Private Sub txtNro_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNroDesde.KeyPress, txtNroHasta.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            ' Enter is swallowed and turned into Tab so focus moves on, which fires Leave and
            ' Validating just as a normal Tab would; any other key is passed through contDecimal.
            SendKeys.Send("{TAB}")
        Else
            e.KeyChar = FuncUtiles.contDecimal(sender, e.KeyChar, True, 2)
        End If
    End Sub

    Private Sub btnConsultar_Click(sender As Object, e As EventArgs) Handles btnConsultar.Click
        ' ValidateChildren runs every Validating handler, and if any of them cancels, no query is
        ' made.
        If Me.ValidateChildren Then
            Dim f As New Form
            Try
                f = FuncUtiles.CargarBarraDeProgreso("Consultando Web Service AFIP")
                ' ArmarListaNrosComprobantes is evaluated here on the UI thread before the task
                ' starts, so a non-numeric number box raises its conversion error into the Catch
                ' below.
                Me.CargarFacturas(cbxPuntoVenta.SelectedItem, cbxTipoComprobante.SelectedItem, ArmarListaNrosComprobantes)
                FuncUtiles.CerrarBarraDeProgreso(f)
                ' lstFe is read only after CargarFacturas returns, that is, after the task has
                ' completed.
                If Cls.lstFe.Count = 0 Then
                    MessageBox.Show("No se encontraron facturas con esos filtros.", "No encontramos nada.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    dgvFacturas.DataSource = Nothing
                    lblCantNoBD.Text = ""
                Else
                    ' Wrapping the list in SortList gives the grid a new data source on each
                    ' query, which raises DataBindingComplete and recomputes the red rows.
                    dgvFacturas.DataSource = New SortList(Of FECompConsResponse)(Cls.lstFe)
                End If

                dgvFacturas.Refresh()
            Catch ex As Exception
                FuncUtiles.CerrarBarraDeProgreso(f)
                dgvFacturas.DataSource = Nothing
                lblCantNoBD.Text = ""
                ' GetBaseException unwraps the AggregateException thrown by CargarFacturas, so the
                ' innermost error message is shown.
                MessageBox.Show(ex.GetBaseException.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If
    End Sub

    Private Sub CargarFacturas(ByVal ptoVta As pto_vta, ComprobanteAfip As afip_tablas, listaNros As List(Of Integer))
        ' The web-service call runs on a task so the form stays responsive; it receives the
        ' voucher type's codigo, not its id.
        Dim task As New System.Threading.Tasks.Task(Sub() Cls.ConsultarComprobantesEmitidosWSAfip(ptoVta, ComprobanteAfip.codigo, listaNros))
        task.Start()
        ' The DoEvents loop keeps the progress form painting. It exits on success, or on a fault
        ' by rethrowing the task's AggregateException to btnConsultar_Click.
        While task.Status <> TaskStatus.RanToCompletion
            Application.DoEvents()
            If task.IsFaulted Then
                Throw task.Exception
            End If
        End While
    End Sub

    Private Function ArmarListaNrosComprobantes() As List(Of Integer)
        Dim nroDesde As Integer = CInt(txtNroDesde.Text)
        Dim nroHasta As Integer = CInt(txtNroHasta.Text)
        Dim listaNros As List(Of Integer) = New List(Of Integer)

        ' The range is inclusive: Desde 00000005 and Hasta 00000007 give [5, 6, 7], and equal
        ' values give a single number.
        For i As Integer = nroDesde To nroHasta
            listaNros.Add(i)
        Next

        Return listaNros
    End Function

    Private Sub txtNroHasta_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtNroHasta.Validating
        If txtNroHasta.TextLength = 0 Or txtNroDesde.TextLength = 0 Then
            ErrorProvider1.SetError(sender, "Debe ingresar un Nro. Desde y Hasta")
            e.Cancel = True
        ElseIf txtNroHasta.Text < txtNroDesde.Text Then
            ErrorProvider1.SetError(sender, "Hasta debe ser mayor que Desde")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(txtNroHasta, Nothing)
        End If
    End Sub

    Private Sub btnExportarExcel_Click(sender As Object, e As EventArgs) Handles btnExportarExcel.Click
        If dgvFacturas.RowCount > 0 Then
            DataGridView2Excel(dgvFacturas)
        End If
    End Sub

    Private Sub cmsFacturasAfip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsFacturasAfip.Opening
        btnInsertarFE.Enabled = False
        btnActualizarFE.Enabled = False
        ' Export is available whenever the grid has rows, regardless of selection.
        btnExportarExcel.Enabled = If(dgvFacturas.Rows.Count = 0, False, True)
        ' Insert is enabled only for a single selected row whose response has no stored factura
        ' (Nothing or id 0). Update is enabled for any single selected row.
        If dgvFacturas.SelectedRows.Count = 1 Then
            Dim feResp As FECompConsResponse = dgvFacturas.CurrentRow.DataBoundItem
            If feResp.Factura Is Nothing OrElse feResp.Factura.id = 0 Then
                btnInsertarFE.Visible = True
                btnInsertarFE.Enabled = True
            End If
            btnActualizarFE.Enabled = True
        End If
    End Sub

    Private Sub dgvFacturas_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvFacturas.DataBindingComplete
        Dim contNoInsertados As Integer = 0
        For Each r As DataGridViewRow In dgvFacturas.Rows
            Dim feResp As FECompConsResponse = r.DataBoundItem

            ' This uses the same "not stored" rule as the context menu. For example, 10 rows with
            ' 3 unstored show "# No Registradas en la BD: 3".
            If feResp.Factura Is Nothing OrElse feResp.Factura.id = 0 Then
                r.DefaultCellStyle.BackColor = Color.Red
                contNoInsertados += 1
            End If
        Next
        If contNoInsertados <> 0 Then
            lblCantNoBD.Text = "# No Registradas en la BD: " & contNoInsertados
        Else
            lblCantNoBD.Text = ""
        End If
    End Sub

    Private Sub cbxTipoComprobante_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cbxTipoComprobante.Validating
        If cbxTipoComprobante.Text.Length = 0 Then
            ErrorProvider1.SetError(sender, "Debe seleccionar un valor")
            e.Cancel = True
        Else
            ErrorProvider1.SetError(cbxTipoComprobante, Nothing)
        End If
    End Sub

    Private Sub btnInsertarFE_Click(sender As Object, e As EventArgs) Handles btnInsertarFE.Click
        Dim seInserto As Boolean = False
        Cls.IniciarTrn()
        Try
            ' The current row's bound response is inserted with the selected point of sale, and
            ' the commit runs only if the insert did not throw.
            Cls.InsertarFacturaDeElectronica(dgvFacturas.CurrentRow.DataBoundItem, cbxPuntoVenta.SelectedItem)
            Cls.gettrn.Commit()
            seInserto = True
        Catch ex As Exception
            Cls.gettrn.Rollback()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        If seInserto Then
            MessageBox.Show("Se ha guardado correctamente la Factura Electrónica en la BD", "Éxito!", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Rerunning the query with Nothing arguments validates again and rebinds the grid, so
            ' the inserted row loses its red marking.
            btnConsultar_Click(Nothing, Nothing)
        End If
    End Sub

    'Este método se utiliza porque el sistema es relativamente nuevo y se cargaron datos manuales (por tanto se necesita un método para buscar 
    'e integrarlos con estos nuevos al insertar un registro nuevo en la BD.
    Private Sub btnActualizarFE_Click(sender As Object, e As EventArgs) Handles btnActualizarFE.Click
        Dim feResp As FECompConsResponse = dgvFacturas.CurrentRow.DataBoundItem
        'Pedir el número de comprobante a buscar
        Dim nroComprobante As String = InputBox("Ingrese el número de factura a buscar en la BD:" & vbCrLf &
                                                "  • Completo:   0001-00000202" & vbCrLf &
                                                "  • Abreviado:  1-202  (se completan los ceros)" & vbCrLf &
                                                "  • Solo nro.:  202    (busca en todos los pto. de venta)",
                                                "Buscar Factura Existente")
        If Not String.IsNullOrWhiteSpace(nroComprobante) Then
            'Preparar el numero de comprobante ingresado (completa ceros a la izquierda si corresponde)
            nroComprobante = nroComprobante.Trim
            Dim guion As Integer = nroComprobante.IndexOf("-")
            If guion > -1 Then
                ' Text before the dash goes to width 4 and text after it to width 8; following the
                ' prompt's examples, "1-202" becomes "0001-00000202" and "202" becomes "00000202".
                nroComprobante = FuncUtiles.CerosAIzq(nroComprobante.Substring(0, guion), 4, "0", True) & "-" & FuncUtiles.CerosAIzq(nroComprobante.Substring(guion + 1), 8, "0", True)
            Else
                nroComprobante = FuncUtiles.CerosAIzq(nroComprobante, 8, "0", True)
            End If
            Dim lstNros As New List(Of String) From {nroComprobante}
            'Buscar el/los factura/s en la BD
            Dim lstFact As List(Of factura) = factura.FillListByComprobantes(lstNros, ClsVariablesSesion.Instancia.getConn, 0, "")
            If lstFact.Count = 0 Then
                MessageBox.Show("No se encontraron facturas de tipo VENTA con el número ingresado.", "Sin resultados", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            Else
                'Armar el lstGrilla
                Dim lstGrilla = lstFact.Select(Function(f) New With {.NroFactura = f.nro_factura, .Fecha = f.fecha.ToString("dd/MM/yyyy"), .Cliente = f.getAdicional("vApeyNomC"), .TipoComprobante = f.v_TipoComprobante, .ImporteTotal = f.getAdicional("vTotalFactura"), .Objeto = f}).ToList()

                'Crear el form grilla
                Dim frmG As New FrmGrillaConBuscador(lstGrilla, "Seleccione la Factura a Actualizar con datos de FE", True, False)
                AplicarEstilo(frmG, ClsVariablesSesion.Instancia)

                'Para cada caso válido
                If frmG.ShowDialog() = DialogResult.OK Then
                    ' The chosen factura is read back from frmG.Tag, and an OK with no Tag does
                    ' nothing.
                    If frmG.Tag IsNot Nothing Then
                        Dim factEncontrada As factura = frmG.Tag
                        ' The response is cast to FEDetRequest to read CbteDesde and CbteFch.
                        ' PtoVta at width 4 and CbteDesde at width 8 give the same "0001-00000202"
                        ' shape the user types.
                        Dim feComprobante As String = FuncUtiles.CerosAIzq(feResp.PtoVta, 4, "0", True) & "-" & FuncUtiles.CerosAIzq(DirectCast(feResp, modFiscal.wsfev1.FEDetRequest).CbteDesde, 8, "0", True)
                        ' CbteFch must be exactly in yyyyMMdd form, or ParseExact throws.
                        Dim feFecha As String = DateTime.ParseExact(DirectCast(feResp, modFiscal.wsfev1.FEDetRequest).CbteFch, "yyyyMMdd", Nothing).ToString("dd/MM/yyyy")
                        ' The default button is No, so pressing Enter declines the update.
                        If MessageBox.Show($"¿Confirma actualizar la Factura Nro.: {factEncontrada.nro_factura}?{vbCrLf}" &
                                           $"Se actualizarán los siguientes datos con los del comprobante AFIP:{vbCrLf}" &
                                           $"  - Nro. Factura: {feComprobante}{vbCrLf}" &
                                           $"  - Fecha: {feFecha}{vbCrLf}" &
                                           $"  - FE Response (CAE: {feResp.CodAutorizacion})",
                                           "Confirmar Actualización",
                                           MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                            Dim seActualizo As Boolean = False
                            Cls.IniciarTrn()
                            Try
                                Cls.ActualizarDatosFEEnFactura(factEncontrada, feResp, cbxPuntoVenta.SelectedItem)
                                Cls.gettrn.Commit()
                                seActualizo = True
                            Catch ex As Exception
                                Cls.gettrn.Rollback()
                                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End Try
                            If seActualizo Then
                                MessageBox.Show("Se ha actualizado correctamente la Factura Electrónica en la BD.", "Éxito!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                ' The query is rerun so the updated row is recolored and the count
                                ' refreshes.
                                btnConsultar_Click(Nothing, Nothing)
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub btnCopiar_Click(sender As Object, e As EventArgs) Handles btnCopiar.Click
        If dgvFacturas.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        ' Only the current cell is copied, not the whole row, and a selected row is required
        ' first.
        Dim texto As String = Convert.ToString(dgvFacturas.CurrentCell.Value)
        ' Null or empty values are skipped because the clipboard's SetText rejects an empty
        ' string.
        If Not String.IsNullOrEmpty(texto) Then
            My.Computer.Clipboard.SetText(texto)
        End If
    End Sub

    Private Sub FrmFECompConsultar_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Cerrar no espera a las validaciones: en Mono el cierre valida todos los controles, y el de Nro. Hasta vacío lo
    ''' cancelaría.
    ''' </summary>
    Private Sub FrmFECompConsultar_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = False
    End Sub
End Class
