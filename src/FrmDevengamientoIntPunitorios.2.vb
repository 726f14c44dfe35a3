' Windows form for finding client debt on which penalty interest accrues, reviewing and trimming
' the results, exporting them to Excel, and then generating debit notes. The search gets clients
' through Cls, loads ledger lines on a background task, stores them in Cls.lstLibroDiario and
' binds a sortable list of them to the grid. Row removal, totals and note generation all work from
' that same shared list. The date pickers keep the due date, the period and the imputation date in
' the same month and year, so one change can set off the next handler.
Option Compare Text

Imports System.ComponentModel

Public Class FrmDevengamientoIntPunitorios
    ''' <summary>
    ''' Shared state holder: lstLibroDiario is read and changed by the search, the row removal, the
    ''' totals and the debit note generation.
    ''' </summary>
    Protected Cls As New ClsDevengamientosPunitorios
    Private frmRep As New modReportes.FrmConsultaReports

    Private Sub FrmDevengamientoIntPunitorios_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        AplicarEstilos()
        InicializarComboBoxs()

        ' Day 0 of the next month is the last day of the period's month. A March period gives day
        ' 0 of April, which is March 31. Month 12 + 1 rolls over to day 0 of January, which is
        ' December 31.
        dtpFechaImputacion.MinDate() = DateSerial(dtpPeriodo.Value.Year, dtpPeriodo.Value.Month, 1)
        dtpFechaImputacion.MaxDate() = DateSerial(dtpPeriodo.Value.Year, dtpPeriodo.Value.Month + 1, 0)
    End Sub

    Private Function ValidarComboBox(ByVal Optional todos As Boolean = True) As Boolean
        epDevengamiento.Clear()
        Dim blnValidaciones As Boolean = True

        If cbxConcepto.SelectedValue Is Nothing Then
            epDevengamiento.SetError(lblConcepto, "Este campo es obligatorio.")
            blnValidaciones = False
        End If

        If todos AndAlso cbxPtoVta.SelectedValue Is Nothing Then
            epDevengamiento.SetError(cbxPtoVta, "Este campo es obligatorio.")
            blnValidaciones = False
        End If

        Return blnValidaciones
    End Function

    ''' <summary>
    ''' Compares only month and year, so any day in the same month passes. A due date of 05/2024
    ''' with a period of 06/2024 fails and shows the error on dtpFecha.
    ''' </summary>
    Private Function PeriodoInputacionValido() As Boolean
        epDevengamiento.Clear()
        If dtpPeriodo.Value.Month <> dtpFecha.Value.Month Or dtpPeriodo.Value.Year <> dtpFecha.Value.Year Then
            Dim Err = String.Format("El Periodo de Imputación debe se el mismo que el de la deuda vencida: ({0})", dtpFecha.Value.ToString("MM/yyyy"))
            epDevengamiento.SetError(dtpFecha, Err)
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub AplicarEstilos()
        modEstilos.ClsEstilo.AplicarEstilo(Me, modEntities.ClsVariablesSesion.Instancia)

        spcGeneral.BackColor = Me.BackColor

        btnBuscar.Image = My.Resources.buscar
        btnQuitar.Image = My.Resources.borrar

        btnExportar.Image = My.Resources.excel
        btnConfirmar.Image = My.Resources.tilde_negra
        btnCancelar.Image = My.Resources.cerrar

        pbxInfoDevengamiento.Image = My.Resources.info.ToBitmap
    End Sub

    Private Sub InicializarComboBoxs()

        ' Only concepts that apply to CLIENTE and are of type INTERES PUNITORIO are offered.
        Dim lstConceptos = modEntities.ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vAplicableA("CLIENTE") AndAlso x.vEsTipo("INTERES PUNITORIO")).ToList
        With cbxConcepto
            .DataSource = lstConceptos
            .ValueMember = "id"
            .DisplayMember = "descripcion"
        End With
        modFunciones.FuncUtiles.cbxAjustaAncho(cbxConcepto)

        ' Offers only points of sale with conciliado = False that have the COMPROBANTE / NOTA DE
        ' DEBITO additional.
        Dim lstPuntoVentas = modEntities.ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(x) x.conciliado = False AndAlso x.hasAdicional("COMPROBANTE", "NOTA DE DEBITO")).ToList
        With cbxPtoVta
            .DataSource = lstPuntoVentas
            .ValueMember = "id"
            .DisplayMember = "vNro"
        End With
        modFunciones.FuncUtiles.cbxAjustaAncho(cbxPtoVta)

        ' Runs at once, so error icons show on open if a list came back empty.
        ValidarComboBox(True)

        ' With a single point of sale the choice is fixed and the combo is locked.
        If lstPuntoVentas.Count = 1 Then cbxPtoVta.Enabled = False

    End Sub

    Private Sub CalcularTotales()
        Dim Cant As Integer = Cls.lstLibroDiario.Count
        ' C2 formats the sum of v_ImportePeso as currency with two decimals in the current
        ' culture.
        Dim TotalDeudaStr As String = String.Format("{0:C2}", Cls.lstLibroDiario.Sum(Function(x) x.v_ImportePeso))

        lblCantRegistros.Text = String.Format("Cantidad: {0}", Cant)
        lblTotalDeuda.Text = String.Format("Deuda Total: {0}", TotalDeudaStr)

        Me.ToolTipInfo.ToolTipTitle = ""
        Me.ToolTipInfo.SetToolTip(lblTotalDeuda, lblTotalDeuda.Text)
    End Sub

    Private Sub MostrarInfo()
        ' A new viewer is built on each call, so each click opens its own help window with the
        ' HTML from Cls.getInfoHtml.
        frmRep = New modReportes.FrmConsultaReports()
        frmRep.FormBorderStyle = FormBorderStyle.FixedSingle
        frmRep.MaximizeBox = False

        Dim rptHtm As New modReportes.rptHtml
        rptHtm.CargarDatos(Cls.getInfoHtml)
        frmRep.ReportViewer1.Report = rptHtm

        frmRep.ReportViewer1.RefreshReport()
        frmRep.Text = "Ayuda"
        frmRep.Height = 350
        frmRep.Width = 530

        rptHtm.PageSettings.PaperKind = System.Drawing.Printing.PaperKind.Custom
        ' Custom page of 400 by 1200 pixels for the help report.
        rptHtm.PageSettings.PaperSize = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(400, Telerik.Reporting.Drawing.UnitType.Pixel), New Telerik.Reporting.Drawing.Unit(1200, Telerik.Reporting.Drawing.UnitType.Pixel))

        frmRep.ReportViewer1.ToolbarVisible = False
        frmRep.StartPosition = FormStartPosition.CenterScreen

        frmRep.Show()
    End Sub


#Region "Controles"
    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' The point of sale is not needed to search, so only the concept is checked.
        If Not ValidarComboBox(False) Then Exit Sub

        Dim frmProgres As New Form
        ' The control values are read here on the UI thread, because the task below must not touch
        ' the controls.
        Dim fchVencimineto = Me.dtpFecha.Value
        Dim minMonto = Me.nudImporteMinimo.Value
        Dim periodoImputacion = Me.dtpPeriodo.Value

        ' verificacion de aplicabilidad
        Dim stmp = ""
        ' The search is refused unless at least one characteristic of type CLIENTE.DEVENGA
        ' PUNITORIOS has the description SI, in any letter case.
        Dim l = modEntities.caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", modEntities.ClsVariablesSesion.Instancia.getConn)
        If l.Where(Function(x) x.descripcion.ToUpper = "SI").Count = 0 Then
            MessageBox.Show("No se pudo realizar la búsqueda porque no se encontro la caracteristica CLIENTE.DEVENGA PUNITORIOS", My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If


        ' stmp starts empty. A non-blank stmp after this call is taken as a message, and that
        ' message is shown instead of searching.
        Dim clis As List(Of modEntities.entidad) = Cls.getClientesDevengados(periodoImputacion, stmp)

        If String.IsNullOrWhiteSpace(stmp) Then
            ' Distinct ids, so a client returned twice is passed only once.
            Dim idclis As List(Of Integer) = clis.Select(Function(x) x.id).Distinct.ToList
            Dim lstdvg As New List(Of modEntities.libro_diario)

            Try
                frmProgres = modFunciones.FuncUtiles.CargarBarraDeProgreso()
                ' The task's only output is the lstdvg variable it captures. That variable is read
                ' after the task completes.
                Dim task = New Task(Sub()
                                        lstdvg = Cls.BuscarDevengamientosPunitorios(fchVencimineto, minMonto, periodoImputacion, True, idclis)
                                    End Sub)
                task.Start()

                ' Monitoreo de la tarea
                While task.Status <> TaskStatus.RanToCompletion
                    ' Polls the task and pumps messages, so the progress form keeps painting. A
                    ' faulted task throws its AggregateException into the Catch below.
                    Application.DoEvents()
                    If task.IsFaulted Then
                        Throw task.Exception
                    End If
                End While


                ' The result replaces the shared list. The grid gets a SortList built from a
                ' ToList copy of it.
                Cls.lstLibroDiario = lstdvg
                dgvClientes.DataSource = New modEntities.SortList(Of modEntities.libro_diario)(Cls.lstLibroDiario.ToList)
                modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmProgres)

                ' An empty result shows the no-results message and disables confirmation.
                If Cls.lstLibroDiario.Count = 0 Then
                    MessageBox.Show(My.Resources.SIN_RESULTADOS, My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    btnConfirmar.Enabled = False
                Else
                    btnConfirmar.Enabled = True
                End If
            Catch ex As Exception

                ' Closes the progress form on failure too, so it is not left open.
                modFunciones.FuncUtiles.CerrarBarraDeProgreso(frmProgres)
                MessageBox.Show(ex.Message, My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

        Else
            MessageBox.Show(stmp, My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub btnQuitar_Click(sender As Object, e As EventArgs) Handles btnQuitar.Click
        If dgvClientes.Rows.Count > 0 AndAlso dgvClientes.SelectedRows.Count > 0 Then
            Dim lstdvg As modEntities.libro_diario

            ' Each selected row's bound libro_diario is removed from the shared list. Rebinding
            ' then fires DataBindingComplete, which recomputes the totals.
            For Each row In dgvClientes.SelectedRows
                lstdvg = row.DataBoundItem
                Cls.lstLibroDiario.Remove(lstdvg)
            Next
            dgvClientes.DataSource = New modEntities.SortList(Of modEntities.libro_diario)(Cls.lstLibroDiario)
            dgvClientes.Refresh()
        End If
    End Sub

    Private Sub btnExportar_Click(sender As Object, e As EventArgs) Handles btnExportar.Click
        If Me.dgvClientes.RowCount > 0 Then modFunciones.FuncUtiles.DataGridView2Excel(Me.dgvClientes)
    End Sub

    Private Sub cmsLineas_Opening(sender As Object, e As CancelEventArgs) Handles cmsLineas.Opening
        ' Hides the remove option in the context menu when there are no rows or no row is
        ' selected.
        btnQuitar.Visible = dgvClientes.RowCount > 0 AndAlso dgvClientes.SelectedRows.Count > 0
    End Sub

    ''' <summary>
    ''' Runs after every binding, both search and removal. It is the one place that switches the
    ''' buttons and labels and refreshes the totals.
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
        Dim FchPeriodo As Date = Me.dtpPeriodo.Value
        Dim FchVencimiento As Date = Me.dtpFecha.Value

        ' Moving the due date to another month moves the period to it. That fires
        ' dtpPeriodo_ValueChanged, which moves the imputation range in turn.
        If FchPeriodo.Month <> FchVencimiento.Month Or FchPeriodo.Year <> FchVencimiento.Year Then
            dtpPeriodo.Value = FchVencimiento
        End If
    End Sub

    Private Sub dtpPeriodo_ValueChanged(sender As Object, e As EventArgs) Handles dtpPeriodo.ValueChanged
        Dim FchPeriodo As Date = Me.dtpPeriodo.Value
        Dim FchImputacion As Date = Me.dtpFechaImputacion.Value

        If FchPeriodo.Month <> FchImputacion.Month Or FchPeriodo.Year <> FchImputacion.Year Then
            ' The bounds are first widened to the period picker's own range, so the narrower month
            ' bounds below never fall outside the current range.
            dtpFechaImputacion.MinDate = dtpPeriodo.MinDate
            dtpFechaImputacion.MaxDate = dtpPeriodo.MaxDate
            'Imporbante: Primero MIN seguido de MAX.
            dtpFechaImputacion.MinDate = modFunciones.FuncUtiles.FechaHoraDesdeInicio(DateSerial(FchPeriodo.Year, FchPeriodo.Month, 1))
            ' Built from the first and last day of the period's month. Day 0 of Month + 1 is the
            ' last day, as on load.
            dtpFechaImputacion.MaxDate = modFunciones.FuncUtiles.FechaHoraHastaFin(DateSerial(FchPeriodo.Year, FchPeriodo.Month + 1, 0))
            ' FchPeriodo lies inside the new bounds, so it can be assigned.
            dtpFechaImputacion.Value = FchPeriodo
        End If
    End Sub

    Private Sub btnConfirmar_Click(sender As Object, e As EventArgs) Handles btnConfirmar.Click
        If ValidarComboBox() Then
            ' The concept is looked up by the combo's id. Its description goes into the
            ' confirmation text.
            Dim Concepto As modEntities.servicio = modEntities.ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = cbxConcepto.SelectedValue)
            Dim Msj As String = String.Format("Se generará una NOTA DE DEBITO por cada cliente en concepto de: {0}", Concepto.descripcion)
            Dim frm As New modFunciones.FrmConfirmar(Msj, My.Resources.CONFIRMACION_GUARDAR, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, False, False)

            modEstilos.ClsEstilo.AplicarEstilo(frm, modEntities.ClsVariablesSesion.Instancia)

            ' Only on Yes: the notes are generated with the imputation date, concept and point of
            ' sale. The search is then run again to refresh the grid.
            If frm.ShowDialog = System.Windows.Forms.DialogResult.Yes Then
                Dim PtoVta = modEntities.ClsEnumerados.Instancia.lstPtoVtaSucursal.Find(Function(x) x.id = cbxPtoVta.SelectedValue)
                Cls.GenerarNDebitoDevengamiento(dtpFechaImputacion.Value, Concepto, PtoVta, False, False, False)
                ' The handler ignores its arguments, so Nothing is passed.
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

#End Region

End Class
