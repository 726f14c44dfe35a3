' Stand-in for Telerik Reporting's WinForms viewer (Telerik.ReportViewer.WinForms, a report renderer that can't be had): shows a document's title, parameters and data rows plainly, with print and PDF export buttons.
Imports System.Drawing.Printing
Imports Telerik.Reporting
Imports Telerik.Reporting.Processing

Namespace Telerik.ReportViewer.WinForms

    ''' <summary>
    ''' Shows the title, the visible parameters and the data rows in a grid of formatted values,
    ''' where the Telerik viewer displays the rendered report pages.
    ''' </summary>
    Public Class ReportViewerBase
        Inherits UserControl

        Private ReadOnly barra As New ToolStrip With {.Dock = DockStyle.Top}
        Private ReadOnly btnImprimir As New ToolStripButton("Imprimir")
        Private ReadOnly btnExportar As New ToolStripButton("Exportar PDF")
        Private ReadOnly lblTitulo As New Label With {.Dock = DockStyle.Top, .Height = 28, .Font = New Font(FontFamily.GenericSansSerif, 12, FontStyle.Bold)}
        Private ReadOnly txtParametros As New TextBox With {.Dock = DockStyle.Top, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Height = 110}
        Private ReadOnly grilla As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                          .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}

        Public Sub New()
            barra.Items.AddRange(New ToolStripItem() {btnImprimir, btnExportar})
            Controls.AddRange(New Control() {grilla, txtParametros, lblTitulo, barra})
            AddHandler btnImprimir.Click, Sub() PrintReport()
            AddHandler btnExportar.Click, Sub() ExportarPdf()
        End Sub

        Public Property Report As IReportDocument
        Public Property ReportSource As ReportSource

        Public Property ShowPrintButton As Boolean
            Get
                Return btnImprimir.Visible
            End Get
            Set(value As Boolean)
                btnImprimir.Visible = value
            End Set
        End Property

        Public Property ShowExportButton As Boolean
            Get
                Return btnExportar.Visible
            End Get
            Set(value As Boolean)
                btnExportar.Visible = value
            End Set
        End Property

        Public Property ToolbarVisible As Boolean
            Get
                Return barra.Visible
            End Get
            Set(value As Boolean)
                barra.Visible = value
            End Set
        End Property

        ''' <summary>The document shown: Report, else the one ReportSource holds.</summary>
        Private Function Documento() As IReportDocument
            If Report IsNot Nothing Then Return Report
            Return TryCast(ReportSource, InstanceReportSource)?.ReportDocument
        End Function

        ''' <summary>Shows the document's title, its parameters and its rows (every report of a book, one after the other).</summary>
        Public Sub RefreshReport()
            Dim doc = Documento()
            lblTitulo.Text = If(doc?.DocumentName, "")
            Dim parametros As New List(Of String)
            Dim filas As New DataTable()
            If doc IsNot Nothing Then
                For Each rpt In doc.ReportesDelDocumento()
                    If doc.ReportesDelDocumento().Count > 1 Then parametros.Add(rpt.DocumentName)
                    ' Hidden parameters are left out, and every report of a book adds its own name
                    ' before its parameters.
                    parametros.AddRange(rpt.ReportParameters.Where(Function(p) p.Visible).Select(Function(p) $"{p.Name}: {Telerik.Reporting.Report.Formatear(p.Value)}"))
                    Dim tabla = rpt.TablaDeDatos()
                    For Each c As DataColumn In tabla.Columns
                        ' Columns are merged by name across the reports of a book, so a row from a
                        ' report lacking a column shows it empty.
                        If Not filas.Columns.Contains(c.ColumnName) Then filas.Columns.Add(c.ColumnName)
                    Next
                    For Each r As DataRow In tabla.Rows
                        Dim fila = filas.NewRow()
                        For Each c As DataColumn In tabla.Columns
                            fila(c.ColumnName) = Telerik.Reporting.Report.Formatear(r(c))
                        Next
                        filas.Rows.Add(fila)
                    Next
                Next
            End If
            txtParametros.Lines = parametros.ToArray()
            grilla.DataSource = filas
            grilla.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
        End Sub

        ''' <summary>Asks for a printer and prints the document on it.</summary>
        Public Sub PrintReport()
            Dim doc = Documento()
            If doc Is Nothing Then Return
            Using dlg As New PrintDialog With {.UseEXDialog = True}
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    Call New ReportProcessor().PrintReport(New InstanceReportSource With {.ReportDocument = doc}, dlg.PrinterSettings)
                End If
            End Using
        End Sub

        Private Sub ExportarPdf()
            Dim doc = Documento()
            If doc Is Nothing Then Return
            Using dlg As New SaveFileDialog With {.Filter = "PDF|*.pdf", .FileName = doc.DocumentName & ".pdf"}
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    ' Export offers PDF only, while the Telerik viewer's export also lists its
                    ' other rendering formats.
                    Dim res = New ReportProcessor().RenderReport("PDF", New InstanceReportSource With {.ReportDocument = doc}, Nothing)
                    If res.HasErrors Then
                        MessageBox.Show(res.Errors(0).Message, "Exportar PDF", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        IO.File.WriteAllBytes(dlg.FileName, res.DocumentBytes)
                    End If
                End If
            End Using
        End Sub
    End Class

    Public Class ReportViewer
        Inherits ReportViewerBase
    End Class

End Namespace
