' Extends the accruals admin form so that invoices produced by the mass-invoicing or
' order-invoicing processes can be printed or saved as PDFs. Both print buttons gather invoices,
' either every invoice in clsDev.lstFacturas or those behind the selected grid rows, then group
' them by point of sale and pass each group to ImprimirFacturas. ImprimirFacturas picks batch
' order printing, saving each invoice to a folder, or printing them one by one behind a progress
' window. Option Compare Text makes the string comparisons against report type names
' case-insensitive.
Option Compare Text

Imports modFunciones.FuncUtiles
Imports modEntities
Imports System.Linq
Imports modReportes
Public Class FrmAdmDevengamientos
    Inherits modTesoreria.FrmAdmDevengamientos
    ''' <summary>
    ''' Shared across calls for one-by-one printing. Its Factura is overwritten with each invoice
    ''' before printing.
    ''' </summary>
    Private clsFactVta As New ClsFacturaVta
    Public Sub New(lstTipoDevengamiento As List(Of String))
        MyBase.New(lstTipoDevengamiento)

        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Protected Overrides Sub btnImprimirRecOP_Click(sender As Object, e As EventArgs)
        If Me.ValidateChildren() Then
            'Validar que la grilla tenga datos a imprimir
            If (Me.dgvImpresion.RowCount > 0) Then
                ' Only these two processes print anything. Any other selection leaves the button
                ' with no effect.
                If cbxProceso.SelectedItem = "FACTURACION MASIVA" OrElse cbxProceso.SelectedItem = "FACTURAR PEDIDOS" Then
                    'Agrupo las facturas por punto de venta para imprimir cada grupo sera impresa en reporte distinto
                    If clsDev.lstFacturas.Any() Then
                        ' Invoices from points of sale 1, 2 and 1 form two groups, [1, 1] and [2].
                        ' Each group is printed as a separate report.
                        For Each lstFacturasAImprimir In (From p In clsDev.lstFacturas Group By pto_vta_id = p.pto_vta_id Into grupo = Group
                                                          Select grupo.ToList).ToList()

                            ImprimirFacturas(lstFacturasAImprimir)

                        Next
                    End If

                End If
            End If
        End If
    End Sub

    Protected Overrides Sub btnImprimir_Click(sender As Object, e As EventArgs)
        If dgvImpresion.SelectedRows.Count > 0 Then
            If cbxProceso.SelectedItem = "FACTURACION MASIVA" OrElse cbxProceso.SelectedItem = "FACTURAR PEDIDOS" Then
                Dim lstFacturasAImprimir As New List(Of factura)
                For Each row As DataGridViewRow In dgvImpresion.SelectedRows
                    ' The bound row object is read late-bound through its factura member.
                    lstFacturasAImprimir.Add(row.DataBoundItem.factura)
                Next
                'Agrupo las facturas por punto de venta para imprimir cada grupo sera impresa en reporte distinto
                For Each lista In (From p In lstFacturasAImprimir Group By pto_vta_id = p.pto_vta_id Into grupo = Group
                                   Select grupo.ToList).ToList()

                    ImprimirFacturas(lista)

                Next

            End If
        End If
    End Sub

    Private Sub ImprimirFacturas(lstFacturas As List(Of factura))
        ' The first invoice's point of sale decides the path for the whole group. This works
        ' because every invoice in a group shares pto_vta_id.
        Dim TipoReporteFactura As String = lstFacturas.First().Pto_vta.getTipoReporteFactura
        ' An active point of sale with either of these report types hands the whole group to the
        ' batch order printer. No progress window is shown on that path.
        If Not lstFacturas.First().Pto_vta.v_Baja AndAlso (TipoReporteFactura = "PRUEBA LOTE A5" OrElse TipoReporteFactura = "FACTURA DUPLICADO") Then
            Dim clsFacturarPedidos As New ClsFacturarPedidos
            clsFacturarPedidos.ImprimirFacturasPedidos(lstFacturas, lstFacturas.First().Pto_vta)
        Else
            Dim clsFactVtaArchivo As New ClsFacturaVta
            Dim frmProgreso As New Form
            Dim pbProgreso As New ProgressBar
            Dim lblProgreso As New Label
            ' The helper's form replaces the one created above and is built around the given bar
            ' and label.
            frmProgreso = modFunciones.FuncUtiles.FormularioProgreso(pbProgreso, lblProgreso)
            pbProgreso.Maximum = lstFacturas.Count
            frmProgreso.Show()
            Try

            Dim cantArchGuardados As Integer = 0
            ' With a parameter of 10, a group of 12 invoices is saved to PDF files, while a group
            ' of 10 is printed. Cancelling the folder dialog saves nothing.
            If cfg_Configuracion.Param_CANTIDAD_COMPROBANTES_MASIVOS_A_MOSTRAR < lstFacturas.Count Then
                Dim folderDlg As New FolderBrowserDialog With {.Description = "Seleccione donde guardar las Facturas Generadas", .RootFolder = Environment.SpecialFolder.Desktop}
                If folderDlg.ShowDialog() = DialogResult.OK Then
                    For Each factura In lstFacturas
                        clsFactVtaArchivo.Factura = factura
                        Dim nombreReporteFact = factura.Pto_vta.getTipoReporteFactura
                        Dim reporte = clsFactVtaArchivo.GenerarReporteFactura(nombreReporteFact, False, False)
                        ' The file name is the company CUIT with its dashes removed, then an
                        ' underscore and the invoice's accounting number.
                        Dim nombreArchivo = factura.Pto_vta.Sucursal.Empresa.cuit.Replace("-", "") & "_" & factura.vNroComprobanteContable
                        Dim ruta As String = ClsReportes.ReporteToPDF(reporte, folderDlg.SelectedPath, False, nombreArchivo)
                        cantArchGuardados += 1
                        pbProgreso.Value += 1
                        lblProgreso.Text = "Guardando las Facturas: " & pbProgreso.Value & " de " & pbProgreso.Maximum
                        ' Lets the progress window repaint between invoices, since the loop runs
                        ' on the UI thread.
                        Application.DoEvents()
                    Next
                    MessageBox.Show(String.Format("Se guardaron {0} archivos en la ruta indicada: {1}.", cantArchGuardados, folderDlg.SelectedPath))
                End If

            Else
                For Each factura In lstFacturas
                    'Envio a imprimir la factura
                    clsFactVta.Factura = factura
                    clsFactVta.ImprimirReporteComprobanteVenta(False, False, False, True, False, False, "", True, "")
                    pbProgreso.Value += 1
                    lblProgreso.Text = "Imprimiendo Facturas: " & pbProgreso.Value & " de " & pbProgreso.Maximum
                    Application.DoEvents()
                Next
            End If

            Finally
                ' Closes the progress window even when generating or printing an invoice throws.
                frmProgreso.Close()
            End Try
        End If
    End Sub

    Protected Overrides Sub btnCancelar_Click(sender As Object, e As EventArgs)
        If MessageBox.Show("¿Esta seguro que desea salir?", "Salir", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Me.Close()
        End If
    End Sub
    Protected Overrides Sub FrmAdmDevengamientos_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then
            ' Escape goes through the same confirmation as the cancel button.
            btnCancelar_Click(sender, e)
        ElseIf e.KeyCode = Keys.F4 Then
            Me.GridFinder1.Visible = True
        End If
    End Sub
End Class
