' Windows form that looks up client debts on which penalty interest accrues and generates one
' debit note per client for them. On load it styles the form, fills the concept and point-of-sale
' lists and limits the imputation date to the month of the selected period. Search runs the lookup
' in a background task, stores the rows in Cls.lstLibroDiario and binds a sortable copy to the
' grid. Grid binding turns the buttons and totals on or off. Removing rows edits that same list,
' and confirming generates the notes and then repeats the search.
Option Compare Text

Imports modEntities
Imports modFunciones
Imports modFunciones.FuncUtiles
Imports modEstilos
Imports modReportes

Public Class FrmDevengamientoIntPunitorios

    ''' <summary>
    ''' Holds the search result list that the grid, the totals and row removal all work from, and
    ''' produces the notes.
    ''' </summary>
    Protected Cls As New ClsDevengamientosPunitorios
    ''' <summary>
    ''' Replaced by a new report viewer each time the help is shown.
    ''' </summary>
    Dim frmRep As New modReportes.FrmConsultaReports

    Private Sub FrmDevengamientoIntPunitorios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AplicarEstilos()

        InicializarComboBoxs()

        ' DateSerial with day 0 gives the last day of the previous month, so Month + 1 and day 0
        ' is the last day of the period month; for month 12, month 13 rolls into January of the
        ' next year, and day 0 of that is the last day of December.
        dtpFechaImputacion.MinDate = DateSerial(dtpPeriodo.Value.Year, dtpPeriodo.Value.Month, 1)
        dtpFechaImputacion.MaxDate = DateSerial(dtpPeriodo.Value.Year, dtpPeriodo.Value.Month + 1, 0)
    End Sub

#Region "Validaciones"

    ''' <summary>
    ''' Valida que el ComboBox esté seleccionado.
    ''' </summary>
    ''' <param name="todos">si es true valida el Concepto 
    ''' y el Pto. Vta. sino solo el Conceptp</param>
    ''' <returns></returns>
    Private Function ValidarComboBox(Optional todos As Boolean = True) As Boolean
        ' Clears every error on the provider, including ones set by other validations, before
        ' marking the empty combos again.
        Me.epDevengamiento.Clear()
        Dim valid As Boolean = True
        If Me.cbxConcepto.SelectedValue Is Nothing Then
            Me.epDevengamiento.SetError(Me.lblConcepto, "Este campo es obligatorio.")
            valid = False
        End If
        If todos Then
            If Me.cbxPtoVta.SelectedValue Is Nothing Then
                Me.epDevengamiento.SetError(Me.cbxPtoVta, "Este campo es obligatorio.")
                valid = False
            End If
        End If
        Return valid
    End Function

    ''' <summary>
    ''' Valida que el período de imputación sea el mismo que el de vencimiento de la deuda.
    ''' </summary>
    ''' <returns></returns>
    Private Function PeriodoInputacionValido() As Boolean
        Me.epDevengamiento.Clear()
        ' Month and year must both match, so the same month in a different year is rejected.
        If dtpPeriodo.Value.Month <> dtpFecha.Value.Month Or
            dtpPeriodo.Value.Year <> dtpFecha.Value.Year Then
            Dim txt = $"El Periodo de Imputación debe se el mismo que el de la deuda vencida: ({dtpFecha.Value.ToString("MM/yyyy")})"
            Me.epDevengamiento.SetError(Me.dtpFecha, txt)
            Return False
        End If
        Return True
    End Function

#End Region

    Private Sub AplicarEstilos()
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        ' Cambia el backColor del SplitContainer
        spcGeneral.BackColor = Me.BackColor

        btnBuscar.Image = My.Resources.buscar
        btnQuitar.Image = My.Resources.borrar
        btnExportar.Image = My.Resources.excel
        btnConfirmar.Image = My.Resources.tilde_negra
        btnCancelar.Image = My.Resources.cerrar
        pbxInfoDevengamiento.Image = My.Resources.info.ToBitmap()
    End Sub

    ''' <summary>
    ''' The concept list holds only client services of type penalty interest; the point-of-sale list
    ''' holds only points not flagged conciliado that carry a debit-note document.
    ''' </summary>
    Private Sub InicializarComboBoxs()
        ''CONCEPTO
        Dim lstConceptos = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vAplicableA("CLIENTE") AndAlso x.vEsTipo("INTERES PUNITORIO")).ToList

        cbxConcepto.DataSource = lstConceptos
        cbxConcepto.ValueMember = "id"
        cbxConcepto.DisplayMember = "descripcion"
        cbxAjustaAncho(cbxConcepto)

        ''Punto de Venta
        Dim lstPtoVta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(x) Not x.conciliado AndAlso x.hasAdicional("COMPROBANTE", "NOTA DE DEBITO")).ToList
        cbxPtoVta.DataSource = lstPtoVta
        cbxPtoVta.ValueMember = "id"
        cbxPtoVta.DisplayMember = "vNro"

        cbxAjustaAncho(cbxPtoVta)
        ' Marks empty combos right away, so a missing concept or point of sale shows when the form
        ' opens.
        ValidarComboBox()

        ' With a single point of sale there is nothing to choose, so the combo is locked on it.
        If lstPtoVta.Count = 1 Then
            cbxPtoVta.Enabled = False
        End If
    End Sub

    Private Sub CalcularTotales()
        Dim cant As Integer = Cls.lstLibroDiario.Count
        ' C2 formats the summed peso amounts as currency with two decimals, using the current
        ' culture.
        Dim total As String = String.Format("{0:C2}", Cls.lstLibroDiario.Sum(Function(x) x.v_ImportePeso))
        lblCantRegistros.Text = $"Cantidad: {cant}"
        lblTotalDeuda.Text = $"Deuda Total: {total}"

        ' Repeats the total's text as a tooltip on the label.
        ToolTipInfo.ToolTipTitle = ""
        ToolTipInfo.SetToolTip(Me.lblTotalDeuda, lblTotalDeuda.Text)
    End Sub

    ''' <summary>
    ''' A new viewer is built on each call, so every click opens another help window filled with
    ''' Cls.getInfoHtml.
    ''' </summary>
    Private Sub MostrarInfo()
        frmRep = New FrmConsultaReports
        frmRep.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
        frmRep.MaximizeBox = False
        Dim r = New rptHtml
        r.CargarDatos(Cls.getInfoHtml)

        frmRep.ReportViewer1.Report = r
        frmRep.ReportViewer1.RefreshReport()
        frmRep.Text = "Ayuda"
        frmRep.Height = 350
        frmRep.Width = 530
        ' Custom page of 400 by 1200 pixels for the HTML report.
        r.PageSettings.PaperKind = Printing.PaperKind.Custom
        r.PageSettings.PaperSize = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(400, Telerik.Reporting.Drawing.UnitType.Pixel),
                                                                      New Telerik.Reporting.Drawing.Unit(1200, Telerik.Reporting.Drawing.UnitType.Pixel))

        frmRep.ReportViewer1.ToolbarVisible = False

        frmRep.StartPosition = FormStartPosition.CenterScreen
        frmRep.Show()

    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' Only the concept is required to search; the point of sale is checked at confirmation.
        If ValidarComboBox(False) Then
            Dim frmBarra As New Form
            Dim fecha As Date = dtpFecha.Value
            Dim importeMin As Decimal = nudImporteMinimo.Value
            Dim periodo As Date = dtpPeriodo.Value

            Dim msg As String = ""

            Dim tipoCaracteristica As String = "CLIENTE.DEVENGA PUNITORIOS"
            Dim lstCaracteristicas As List(Of caracteristica) = caracteristica.FillListByTipo(tipoCaracteristica, ClsVariablesSesion.Instancia.getConn)
            ' The search stops unless at least one value of the characteristic CLIENTE.DEVENGA
            ' PUNITORIOS reads "SI".
            If lstCaracteristicas.Where(Function(x) x.descripcion.ToUpper = "SI").Count = 0 Then
                MessageBox.Show("No se pudo realizar la búsqueda porque no se encontro la caracteristica CLIENTE.DEVENGA PUNITORIOS", My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim clientes As List(Of entidad) = Cls.getClientesDevengados(periodo, msg)

            ' A non-blank msg after the client lookup counts as an error: it is shown and no
            ' search runs.
            If String.IsNullOrWhiteSpace(msg) Then
                ' Duplicate client ids are removed before they are passed to the search.
                Dim idClientesDevengados As List(Of Integer) = clientes.Select(Function(x) x.id).Distinct.ToList


                Dim lstLibroDiario As List(Of libro_diario) = New List(Of libro_diario)

                Try
                    frmBarra = CargarBarraDeProgreso()

                    ' The search runs on a task while the loop pumps UI messages, so the progress
                    ' form keeps painting. A faulted task is rethrown here, and the Catch below
                    ' closes the progress form and shows the message.
                    Dim tskLibroDiario As Task = New Task(Sub() lstLibroDiario = Cls.BuscarDevengamientosPunitorios(fecha, importeMin, periodo, True, idClientesDevengados))
                    tskLibroDiario.Start()
                    While tskLibroDiario.Status <> TaskStatus.RanToCompletion
                        Application.DoEvents()
                        If tskLibroDiario.IsFaulted Then
                            Throw tskLibroDiario.Exception
                        End If
                    End While
                    ' The result is stored in Cls first, because removal and totals read that
                    ' list. The grid gets a sortable copy of it.
                    Cls.lstLibroDiario = lstLibroDiario
                    dgvClientes.DataSource = New SortList(Of libro_diario)(Cls.lstLibroDiario.ToList)

                    CerrarBarraDeProgreso(frmBarra)

                    ' No rows means nothing to confirm, so confirm stays off.
                    If Cls.lstLibroDiario.Count = 0 Then
                        MessageBox.Show(My.Resources.SIN_RESULTADOS, My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        btnConfirmar.Enabled = False
                    Else
                        btnConfirmar.Enabled = True
                    End If

                Catch ex As Exception
                    CerrarBarraDeProgreso(frmBarra)
                    MessageBox.Show(ex.Message, My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try
            Else
                MessageBox.Show(msg, My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If


        End If
    End Sub

#Region "Eventos Menu Contextual"

    Private Sub btnQuitar_Click(sender As Object, e As EventArgs) Handles btnQuitar.Click
        If dgvClientes.Rows.Count > 0 Then
            If dgvClientes.SelectedRows.Count > 0 Then
                ' Each selected row's bound item is removed from Cls's list. Rebinding afterwards
                ' raises DataBindingComplete, which recalculates the count and total.
                For Each row In dgvClientes.SelectedRows
                    Dim ld As libro_diario = row.DataBoundItem
                    Cls.lstLibroDiario.Remove(ld)
                Next
                dgvClientes.DataSource = New SortList(Of libro_diario)(Cls.lstLibroDiario)
                dgvClientes.Refresh()
            End If
        End If
    End Sub

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        If dgvClientes.RowCount > 0 Then
            DataGridView2Excel(dgvClientes)
        End If
    End Sub

    Private Sub cmsLineas_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsLineas.Opening
        ' si no se seleccionan filas
        btnQuitar.Visible = dgvClientes.RowCount > 0 AndAlso dgvClientes.SelectedRows.Count > 0
    End Sub

#End Region

    ''' <summary>
    ''' Runs after each rebind, from search or removal. It turns confirm, export and the totals
    ''' labels on only when rows are present.
    ''' </summary>
    Private Sub dgvClientes_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles dgvClientes.DataBindingComplete
        If dgvClientes.Rows.Count > 0 Then
            btnConfirmar.Enabled = True
            lblCantRegistros.Visible = True
            lblTotalDeuda.Visible = True
            btnExportar.Enabled = True
            CalcularTotales()
        Else
            btnConfirmar.Enabled = False
            lblCantRegistros.Visible = False
            lblTotalDeuda.Visible = False
            btnExportar.Enabled = False
        End If
    End Sub

    Private Sub dtpFecha_ValueChanged(sender As Object, e As EventArgs) Handles dtpFecha.ValueChanged
        Dim fPeriodo = dtpPeriodo.Value
        Dim fFecha = dtpFecha.Value
        ' Moves the period to the debt date's month whenever they differ. That change in turn
        ' fires the period handler, which moves the imputation range.
        If fPeriodo.Month <> fFecha.Month Or fPeriodo.Year <> fFecha.Year Then
            dtpPeriodo.Value = fFecha
        End If
    End Sub

    Private Sub dtpPeriodo_ValueChanged(sender As Object, e As EventArgs) Handles dtpPeriodo.ValueChanged
        Dim fPeriodo = dtpPeriodo.Value
        Dim fImputacion = dtpFechaImputacion.Value
        If fPeriodo.Month <> fImputacion.Month Or fPeriodo.Year <> fImputacion.Year Then
            ' The range is first widened to the period picker's own limits, so the new minimum can
            ' never be above the old maximum. Setting MinDate above MaxDate throws.
            dtpFechaImputacion.MinDate = dtpPeriodo.MinDate
            dtpFechaImputacion.MaxDate = dtpPeriodo.MaxDate

            ' The range is then narrowed to the first and last day of the new period month, using
            ' the same day-0 rule as on load.
            dtpFechaImputacion.MinDate = FechaHoraDesdeInicio(DateSerial(fPeriodo.Year, fPeriodo.Month, 1))
            dtpFechaImputacion.MaxDate = FechaHoraHastaFin(DateSerial(fPeriodo.Year, fPeriodo.Month + 1, 0))

            ' The period date lies inside the new range, so it is a valid imputation value.
            dtpFechaImputacion.Value = fPeriodo
        End If
    End Sub

    Private Sub btnConfirmar_Click(sender As Object, e As EventArgs) Handles btnConfirmar.Click
        ' Confirmation requires both the concept and the point of sale.
        If ValidarComboBox() Then
            Dim concepto = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = cbxConcepto.SelectedValue)

            Dim msg As String = $"Se generará una NOTA DE DEBITO por cada cliente en concepto de: {concepto.descripcion}"
            ' The default button is the second one (No), so pressing Enter does not generate
            ' notes.
            Dim frmConfirmar As Form = New modFunciones.FrmConfirmar(msg, My.Resources.CONFIRMACION_GUARDAR,
                                                                    MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2,
                                                                    False, False)
            ClsEstilo.AplicarEstilo(frmConfirmar, ClsVariablesSesion.Instancia)
            If frmConfirmar.ShowDialog = DialogResult.Yes Then
                Dim ptoVta = ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) x.id = cbxPtoVta.SelectedValue)
                Cls.GenerarNDebitoDevengamiento(dtpFechaImputacion.Value, concepto, ptoVta, False, False, False)
                ' Repeats the search with the current filters to refresh the grid after
                ' generating.
                btnBuscar_Click(Nothing, Nothing)
            End If

        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub pbxInfoDevengamiento_Click(sender As Object, e As EventArgs) Handles pbxInfoDevengamiento.Click
        MostrarInfo()
    End Sub
End Class
