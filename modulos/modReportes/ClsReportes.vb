Imports System.Drawing.Printing
Imports System.IO
Imports modEntities
Imports Telerik.Reporting
Imports Telerik.Reporting.Processing

''' <summary>Printing and PDF output of reports, and the accounting-entry report of an operation.</summary>
Public Class ClsReportes

    ''' <summary>Prints the document without preview on the named printer (the default one when blank).</summary>
    Public Shared Sub ImprimirDirecto(doc As IReportDocument, impresora As String, Optional copias As Integer = 1)
        Dim ajustes As New PrinterSettings With {.Copies = CShort(Math.Max(1, copias))}
        If Not String.IsNullOrWhiteSpace(impresora) Then ajustes.PrinterName = impresora
        If Not ajustes.IsValid Then Throw New InvalidPrinterException(ajustes)
        Call New ReportProcessor().PrintReport(New InstanceReportSource With {.ReportDocument = doc}, ajustes)
    End Sub

    Public Shared Function ReporteToPDFBytes(rpt As Report, ByRef nombreArchivo As String, Optional mensajesPorConsola As Boolean = False) As Byte()
        Return DocumentoToPDFBytes(rpt, nombreArchivo, mensajesPorConsola)
    End Function

    ''' <summary>Renders the document as PDF. A blank file name is set to the document's name; on failure the error is told and Nothing returned.</summary>
    Public Shared Function DocumentoToPDFBytes(doc As IReportDocument, ByRef nombreArchivo As String, Optional mensajesPorConsola As Boolean = False) As Byte()
        Dim resultado = New ReportProcessor().RenderReport("PDF", New InstanceReportSource With {.ReportDocument = doc}, Nothing)
        If resultado.HasErrors Then
            Dim mensaje = "No se pudo generar el PDF del reporte." & vbCrLf & resultado.Errors(0).Message
            If mensajesPorConsola Then Console.WriteLine(mensaje) Else MessageBox.Show(mensaje, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End If
        If String.IsNullOrWhiteSpace(nombreArchivo) Then nombreArchivo = resultado.DocumentName & "." & resultado.Extension
        Return resultado.DocumentBytes
    End Function

    ''' <summary>Saves the document as PDF in the folder and returns the file's path, or Nothing when it could not be rendered.</summary>
    Public Shared Function DocumentoToPDF(doc As IReportDocument, carpeta As String, Optional mensajesPorConsola As Boolean = False, Optional nombreArchivo As String = "") As String
        Dim bytes = DocumentoToPDFBytes(doc, nombreArchivo, mensajesPorConsola)
        If bytes Is Nothing Then Return Nothing
        If Not nombreArchivo.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase) Then nombreArchivo &= ".pdf"
        Dim ruta = Path.Combine(carpeta, String.Concat(nombreArchivo.Split(Path.GetInvalidFileNameChars())))
        File.WriteAllBytes(ruta, bytes)
        Return ruta
    End Function

    ''' <summary>Shows the accounting entry (journal lines) of an invoice's process.</summary>
    Public Shared Sub reporteOperacionInterna(f As factura, sesion As ClsVariablesSesion)
        MostrarAsiento($"ASIENTO {f.v_PrefijoTipoNro}", f.proceso_id, sesion)
    End Sub

    ''' <summary>Shows the accounting entry (journal lines) of a receipt's process.</summary>
    Public Shared Sub reporteOperacionInterna(r As recibo, sesion As ClsVariablesSesion)
        MostrarAsiento($"ASIENTO RECIBO {r.nro_recibo}", r.proceso_id, sesion)
    End Sub

    Private Shared Sub MostrarAsiento(titulo As String, procesoId As Integer, sesion As ClsVariablesSesion)
        Dim rpt As New rptAsiento
        rpt.CargarDatos(titulo, libro_diario.FillListByProceso(procesoId, sesion.getConn))
        Dim frm As New FrmConsultaReports
        frm.ReportViewer1.Report = rpt
        frm.ReportViewer1.RefreshReport()
        frm.MdiParent = sesion.GetMDI
        frm.Show()
    End Sub

    Private Class rptAsiento
        Inherits ReporteBase
        Public Sub CargarDatos(titulo As String, lineas As List(Of libro_diario))
            DocumentName = titulo
            Parametro("Debe", lineas.Sum(Function(l) l.debe))
            Parametro("Haber", lineas.Sum(Function(l) l.haber))
            Filas({"Cuenta", "Comprobante", "Vencimiento", "Debe", "Haber"}, lineas.Select(Function(l) New Object() {l.cuenta_id, l.comprobante, l.vencimiento, l.debe, l.haber}))
        End Sub
    End Class

End Class
