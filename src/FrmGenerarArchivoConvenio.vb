' Searches members with debt due by a chosen date, shows them in a grid colored by error state,
' lets the user edit or remove rows, and then generates a bank debit file in direct-debit or
' automatic-debit format. The list lstSocios is the shared state. The search fills it, edits and
' removals change it, and totals and the grid are rebuilt from it. The accept handler passes it to
' the file generator. The format combo is filled on load from a configuration parameter, and its
' selection decides which generator runs.
Imports modEntities
Imports modEntidad
Imports modEstilos
Imports modFunciones
Imports Telerik.WinControls.UI

Public Class FrmGenerarArchivoConvenio

    ''' <summary>
    ''' Helper used for the search, for refreshing a single member and for both file generators; one
    ''' instance serves the whole form.
    ''' </summary>
    Protected Cls As New ClConvenios
    ''' <summary>
    ''' Rows of the current search; the grid is rebound from this list after each search or removal.
    ''' </summary>
    Private lstSocios As New List(Of ClConvenios.ConvenioSocio)

    Sub FrmGenerarArchivoConvenio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        btnAceptar.Image = My.Resources.Resources.tilde_negra
        btnCancelar.Image = My.Resources.Resources.cross
        ConfigurarGrilla()
        ConfigurarFormatos()
    End Sub

    ''' <summary>
    ''' Carga en el combo los formatos posibles para generar el archivo:
    ''' Débito Directo y Débito Automático
    ''' </summary>
    Private Sub ConfigurarFormatos()
        ' The parameter limits the DA versions offered. A value of 1 keeps only Version I, 2 keeps
        ' only Version II, and any other value offers both.
        Dim formato As Integer = cfg_Configuracion.Param_FORMATO_DA_NBCH

        Dim lstFormato As New List(Of KeyValuePair(Of String, Nullable(Of ClConvenios.VersionNBCHDA)))

        ' A Nothing value marks direct debit; btnAceptar_Click tells DD apart from DA by checking
        ' HasValue.
        lstFormato.Add(New KeyValuePair(Of String, Nullable(Of ClConvenios.VersionNBCHDA))("Débito Directo (DD)", Nothing))


        If formato <> 2 Then lstFormato.Add(New KeyValuePair(Of String, Nullable(Of ClConvenios.VersionNBCHDA))(
                    "Débito Automático (DA) - Versión I", ClConvenios.VersionNBCHDA.VersionI))

        If formato <> 1 Then lstFormato.Add(New KeyValuePair(Of String, Nullable(Of ClConvenios.VersionNBCHDA))(
                    "Débito Automático (DA) - Versión II", ClConvenios.VersionNBCHDA.VersionII))

        ' DataSource is cleared first so the display and value members are set before the new list
        ' is bound; index 0 selects DD by default.
        cmbFormato.DataSource = Nothing
        cmbFormato.DisplayMember = "Key"
        cmbFormato.ValueMember = "Value"
        cmbFormato.DataSource = lstFormato
        cmbFormato.SelectedIndex = 0
    End Sub

    Private Sub ConfigurarGrilla()
        ' These names must match properties of ConvenioSocio, which the grid reads through data
        ' binding.
        colDocumento.DataPropertyName = "documento"
        colAsociado.DataPropertyName = "asociado"
        colImporte.DataPropertyName = "importe"
        colCbu.DataPropertyName = "cbu"
        colEstado.DataPropertyName = "estado"
        colDetalle.DataPropertyName = "detalle"
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Dim frmWait As New Form
        ' The date is read on the UI thread before the task starts, because the task body must not
        ' touch controls.
        Dim fecha = dtpFechaVencimiento.Value
        lstSocios = New List(Of ClConvenios.ConvenioSocio)
        Try
            frmWait = CargarBarraDeProgreso()
            Dim t = New Task(Sub() lstSocios = Cls.BuscarSociosConDeuda(fecha, "NBCH"))
            t.Start()
            ' Polls with DoEvents so the progress form keeps repainting. A faulted task rethrows
            ' its AggregateException into the Catch, which closes the progress form and shows the
            ' message.
            While t.Status <> TaskStatus.RanToCompletion
                Application.DoEvents()
                If t.IsFaulted Then Throw t.Exception
            End While

            CerrarBarraDeProgreso(frmWait)
            dgvSocios.DataSource = New SortList(Of ClConvenios.ConvenioSocio)(lstSocios)
            ActualizarTotales(lstSocios)

            ' Accept is enabled for any non-empty result, even when every row has an error;
            ' btnAceptar_Click then rejects such a list.
            If lstSocios.Count = 0 Then
                MessageBox.Show(My.Resources.Resources.SIN_RESULTADOS, My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)

                btnAceptar.Enabled = False
            Else
                btnAceptar.Enabled = True
            End If

        Catch ex As Exception
            CerrarBarraDeProgreso(frmWait)
            MessageBox.Show(ex.Message, My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub ActualizarTotales(lst As List(Of ClConvenios.ConvenioSocio))
        lblRegistros.Text = String.Format("Cantidad de Registros: {0}", lst.Count)
        ' For rows of 100, 50 and 30 where the 50 has an error, Total is 180.00, Confirmed is
        ' 130.00 and errors is 1; currency formatting follows the current culture.
        Dim total = lst.Where(Function(x) Not x.hasError).Sum(Function(x) x.importe)
        lblTotal.Text = String.Format("Total: {0} | Total Confirmados: {1}", String.Format("{0:C2}", lst.Sum(Function(x) x.importe)), String.Format("{0:C2}", total))
        lblCantErrores.Text = String.Format("Cant. con errores: {0}", lst.Where(Function(x) x.hasError).Count)
    End Sub

    ''' <summary>
    ''' Red marks rows with hasError and green marks the rest; rows with no bound item keep their
    ''' current style.
    ''' </summary>
    Private Sub dgvSocios_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles dgvSocios.RowPrePaint
        Dim row As DataGridViewRow = dgvSocios.Rows(e.RowIndex)
        Dim asociado As ClConvenios.ConvenioSocio = row.DataBoundItem

        If asociado IsNot Nothing Then
            If asociado.hasError Then
                row.DefaultCellStyle.BackColor = Color.LightCoral
                row.DefaultCellStyle.SelectionBackColor = Color.DarkRed
            Else
                row.DefaultCellStyle.BackColor = Color.LightGreen
                row.DefaultCellStyle.SelectionBackColor = Color.DarkGreen
            End If
        End If
    End Sub

    Private Sub btnModificarSocio_Click(sender As Object, e As EventArgs) Handles btnModificarSocio.Click
        ' Acts only when exactly one row is selected; the member to edit is taken from CurrentRow.
        If dgvSocios.SelectedRows.Count = 1 Then
            Dim indx = dgvSocios.CurrentRow.Index
            Dim row As DataGridViewRow = dgvSocios.CurrentRow
            Dim sel_soc As ClConvenios.ConvenioSocio = row.DataBoundItem

            'Abrir pantalla con datos del asociado
            Dim frm As New FrmAsociado(sel_soc.Entidad.Cliente, ClsVariablesSesion.Instancia)
            If frm.ShowDialog = DialogResult.OK Then
                ' After the member dialog returns OK, the member is recomputed for NBCH.
                ' Repainting its row updates its color, and the totals are recalculated from the
                ' full list.
                Cls.ActualizarConvenioSocio(sel_soc, "NBCH")

                dgvSocios.InvalidateRow(indx)
                ActualizarTotales(lstSocios)
            End If
        End If
    End Sub

    Private Sub btnQuitarFila_Click(sender As Object, e As EventArgs) Handles btnQuitarFila.Click
        If dgvSocios.SelectedRows.Count = 0 Then Exit Sub

        ' Gathers the bound members of all selected rows, skipping rows without one.
        Dim lstSoc = (From r As DataGridViewRow In dgvSocios.SelectedRows
                   Select s = TryCast(r.DataBoundItem, ClConvenios.ConvenioSocio)
                   Where s IsNot Nothing).ToList


        If lstSoc.Any AndAlso MessageBox.Show(If(lstSoc.Count = 1, String.Format("¿Desea quitar de la lista al asociado {0}?", lstSoc.First.asociado), String.Format("¿Desea quitar de la lista {0} asociados seleccionados?", lstSoc.Count)), My.Resources.Resources.ATENCION, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

            For Each socio In lstSoc
                ' Removes the members from the backing list, then rebinds so the grid shows only
                ' what remains.
                lstSocios.Remove(socio)
            Next

            dgvSocios.DataSource = Nothing
            dgvSocios.DataSource = New SortList(Of ClConvenios.ConvenioSocio)(lstSocios)
            ActualizarTotales(lstSocios)
            ' Unlike the search, this enables accept only if at least one row is free of errors.
            btnAceptar.Enabled = lstSocios.Any(Function(x) Not x.hasError)
        End If
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Only error-free rows are checked, counted and summed for the confirmation message.
        Dim listado = lstSocios.Where(Function(x) Not x.hasError).ToList
        If Not listado.Any Then
            MessageBox.Show("No hay registros válidos para generar el archivo. Verifique que los asociados tengan CBU del NBCH registrado.", My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' A Nothing value from the combo means DD. Any version means DA, which also requires the
        ' agreement code from configuration.
        Dim tipo_formato As Nullable(Of ClConvenios.VersionNBCHDA) = cmbFormato.SelectedValue
        Dim debito_directo As Boolean = Not tipo_formato.HasValue
        Dim formato As String = cmbFormato.Text
        Dim cod_convenio As String = ""
        If Not debito_directo Then
            cod_convenio = cfg_Configuracion.Param_CODIGO_CONVENIO_NBCH
            If String.IsNullOrWhiteSpace(cod_convenio) Then
                MessageBox.Show("No se puede generar el archivo de Débito Automático (DA) porque no está configurado el parámetro 'CODIGO CONVENIO NBCH'. Configure dicho parámetro con el código de convenio entregado por el banco e intente nuevamente.", My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If
        Dim txtTotal As String = String.Format("{0:C2}", listado.Sum(Function(x) x.importe))
        Dim msg As String = String.Format("¿Desea generar el archivo de {0} con {1} registro/s por un total de {2}?", formato, listado.Count, txtTotal)
        ' The confirmation dialog defaults to its second button, so pressing Enter does not
        ' generate the file.
        Dim frm As Form = New FrmConfirmar(msg, My.Resources.Resources.CONFIRMACION_GUARDAR, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, False, False)
        ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
        If CType(frm, FrmConfirmar).ShowDialog = DialogResult.Yes Then
            If debito_directo Then
                ' Both generators receive the full lstSocios, together with the due date currently
                ' set in the picker.
                Cls.ArchNBCHDD(dtpFechaVencimiento.Value, lstSocios)
            Else
                Cls.ArchNBCHDA(dtpFechaVencimiento.Value, ClConvenios.CategoriaNBCH.SC, cod_convenio, lstSocios, tipo_formato.Value)
            End If
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Close()
    End Sub

End Class
