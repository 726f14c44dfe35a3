' Extends the treasury accrual admin form so that the invoices produced by the mass-invoicing and
' order-invoicing processes can be printed or saved as PDFs. Both print buttons gather invoices,
' group them by point of sale and pass each group to ImprimirFacturas, which picks the output path
' for that group. Option Compare Text makes the process and report-type string comparisons
' case-insensitive.
Option Compare Text

Imports modEntities
Imports modFunciones

Public Class FrmAdmDevengamientos
    Inherits modTesoreria.FrmAdmDevengamientos
    ''' <summary>
    ''' Instance used by the direct-print branch of ImprimirFacturas; it is reused across calls, and
    ''' each invoice overwrites its Factura.
    ''' </summary>
    Private clsFactVta As New ClsFacturaVta

    Public Sub New(lstTipoDevengamiento As List(Of String))
        MyBase.New(lstTipoDevengamiento)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Protected Overrides Sub btnImprimirRecOP_Click(sender As System.Object, e As System.EventArgs)
        ' The grid's row count only gates the action; the invoices themselves come from
        ' clsDev.lstFacturas, not from the grid rows.
        If Me.ValidateChildren = True Then

            If Me.dgvImpresion.RowCount > 0 Then
                If Me.cbxProceso.SelectedItem = "FACTURACION MASIVA" OrElse Me.cbxProceso.SelectedItem = "FACTURAR PEDIDOS" Then
                    If Me.clsDev.lstFacturas.Any Then
                        ' Grouping by pto_vta_id gives one list per point of sale, so each
                        ' ImprimirFacturas call sees invoices that share the settings that decide
                        ' the output path; for example, invoices from points 1, 1 and 2 yield two
                        ' calls.
                        For Each lstFacturasPtoVta In (From l In Me.clsDev.lstFacturas
                                                       Group By l.pto_vta_id Into Group
                                                       Select Group.ToList).ToList
                            ImprimirFacturas(lstFacturasPtoVta)
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub btnImprimir_Click(sender As Object, e As EventArgs)
        If Me.dgvImpresion.SelectedRows.Count > 0 Then
            If Me.cbxProceso.SelectedItem = "FACTURACION MASIVA" OrElse Me.cbxProceso.SelectedItem = "FACTURAR PEDIDOS" Then
                Dim lstFacturas As New List(Of modEntities.factura)

                For Each fila As DataGridViewRow In Me.dgvImpresion.SelectedRows
                    ' DataBoundItem is late-bound here, so each selected row's bound object must
                    ' expose a factura member or this line fails at run time.
                    lstFacturas.Add(fila.DataBoundItem.factura)
                Next

                For Each lstFacturasPtoVta In (From l In lstFacturas
                                               Group By l.pto_vta_id Into Group
                                               Select Group.ToList).ToList
                    ImprimirFacturas(lstFacturasPtoVta)
                Next
            End If
        End If
    End Sub

    Private Sub ImprimirFacturas(ByVal lstFacturas As List(Of factura))
        ' The report type and the baja flag are read from the first invoice only, which relies on
        ' the callers having grouped the list by point of sale.
        Dim tipoReporteFactura As String = lstFacturas.First.Pto_vta.getTipoReporteFactura
        If lstFacturas.First.Pto_vta.v_Baja = False Then
            ' For an active point of sale with either of these report types, printing is handed to
            ' ClsFacturarPedidos, and none of the progress or PDF logic below runs.
            If tipoReporteFactura = "PRUEBA LOTE A5" OrElse tipoReporteFactura = "FACTURA DUPLICADO" Then
                Dim clsFactPed As New ClsFacturarPedidos
                clsFactPed.ImprimirFacturasPedidos(lstFacturas, lstFacturas.First.Pto_vta)
                Exit Sub
            End If
        End If

        Dim clsFactVta As New ClsFacturaVta
        Dim progress As New Form
        Dim pbar As New ProgressBar
        Dim lbl As New Label

        progress = FuncUtiles.FormularioProgreso(pbar, lbl)
        pbar.Maximum = lstFacturas.Count
        progress.Show()
        Try

        Dim cantidadFacturasGuardadas As Integer = Nothing
        ' A group larger than the configured limit is exported to PDFs in a chosen folder instead
        ' of being printed. With a limit of 20, a group of 25 invoices is saved, while a group of
        ' 20 is printed. If the folder dialog is cancelled, nothing is saved, and the Finally
        ' block still closes the progress form.
        If cfg_Configuracion.Param_CANTIDAD_COMPROBANTES_MASIVOS_A_MOSTRAR < lstFacturas.Count Then
            Dim dlgFolder As New FolderBrowserDialog
            dlgFolder.Description = "Seleccione donde guardar las Facturas Generadas"
            dlgFolder.RootFolder = System.Environment.SpecialFolder.Desktop
            If dlgFolder.ShowDialog = DialogResult.OK Then
                For Each factura In lstFacturas

                    clsFactVta.Factura = factura

                    Dim tipoReporteFact As String = factura.Pto_vta.getTipoReporteFactura

                    Dim reporte = clsFactVta.GenerarReporteFactura(tipoReporteFact, False, False)
                    ' Each file is named from the company CUIT without dashes, an underscore, and
                    ' the accounting voucher number.
                    Dim nombreDocumento = factura.Pto_vta.Sucursal.Empresa.cuit.Replace("-", "") & "_" & factura.vNroComprobanteContable
                    modReportes.ClsReportes.DocumentoToPDF(reporte, dlgFolder.SelectedPath, False, nombreDocumento)
                    cantidadFacturasGuardadas += 1

                    pbar.Value += 1
                    lbl.Text = "Guardando las Facturas: " & pbar.Value & " de " & pbar.Maximum
                    ' The loop runs on the UI thread, so DoEvents lets the progress form repaint
                    ' between invoices.
                    Application.DoEvents()
                Next
                MessageBox.Show(String.Format("Se guardaron {0} archivos en la ruta indicada: {1}.", cantidadFacturasGuardadas, dlgFolder.SelectedPath))
            End If
        Else
            For Each factura In lstFacturas
                Me.clsFactVta.Factura = factura
                Me.clsFactVta.ImprimirReporteComprobanteVenta(False, False, False, True, False, False, "", True, "")
                pbar.Value += 1
                lbl.Text = "Imprimiendo Facturas: " & pbar.Value & " de " & pbar.Maximum
                Application.DoEvents()
            Next
        End If

        Finally
            progress.Close()
        End Try
    End Sub

    Protected Overrides Sub btnCancelar_Click(sender As Object, e As EventArgs)

        If MessageBox.Show("¿Esta seguro que desea salir?", "Salir", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Esc goes through the same confirm-exit prompt as the cancel button, and F4 shows
    ''' GridFinder1.
    ''' </summary>
    Protected Overrides Sub FrmAdmDevengamientos_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            btnCancelar_Click(sender, e)
            Exit Sub
        End If
        If e.KeyCode = Keys.F4 Then
            Me.GridFinder1.Visible = True
            Exit Sub
        End If
    End Sub


End Class
