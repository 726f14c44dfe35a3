' Stand-in for Telerik Reporting's Telerik.Reporting.Processing (a report renderer that can't be had): renders a document's text lines to PDF (through PDFsharp) or prints them on a printer.
Imports System.Drawing.Printing
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts

Namespace Telerik.Reporting.Processing

    Public Class RenderingResult
        Public Property DocumentBytes As Byte()
        Public Property DocumentName As String
        Public Property Extension As String
        Public Property MimeType As String
        Public ReadOnly Property HasErrors As Boolean
            Get
                Return Errors.Count > 0
            End Get
        End Property
        Public ReadOnly Property Errors As New List(Of Exception)
    End Class

    Public Class ReportProcessor

        Private Const LineasPorPagina As Integer = 66
        Private Const CaracteresPorLinea As Integer = 105

        ''' <summary>Renders the document; "PDF" is the only format.</summary>
        Public Function RenderReport(format As String, reportSource As ReportSource, deviceInfo As Hashtable) As RenderingResult
            ' Only an InstanceReportSource works here, and any other ReportSource fails the cast,
            ' whereas Telerik's processor also accepts type and URI sources.
            Dim doc = DirectCast(reportSource, InstanceReportSource).ReportDocument
            Dim resultado As New RenderingResult With {.DocumentName = doc.DocumentName, .Extension = "pdf", .MimeType = "application/pdf"}
            ' Only PDF is produced and deviceInfo is never read; Telerik renders other formats
            ' too, such as images, Word and Excel.
            If Not String.Equals(format, "PDF", StringComparison.OrdinalIgnoreCase) Then
                resultado.Errors.Add(New NotSupportedException("Formato no soportado: " & format))
                Return resultado
            End If
            Try
                ' The PDF holds the document's text lines in a fixed monospaced layout, not the
                ' report's designed layout.
                resultado.DocumentBytes = GenerarPdf(doc)
            Catch ex As Exception
                resultado.Errors.Add(ex)
            End Try
            Return resultado
        End Function

        ''' <summary>Prints the document on the printer and copies that the settings name.</summary>
        Public Sub PrintReport(reportSource As ReportSource, printerSettings As PrinterSettings)
            Dim doc = DirectCast(reportSource, InstanceReportSource).ReportDocument
            ' Prints the same plain lines at 66 per page in an 8-point monospaced font, ignoring
            ' any page settings of the report.
            Dim paginas = Paginar(doc)
            Dim nro As Integer = 0
            Using impresion As New PrintDocument()
                impresion.PrinterSettings = printerSettings
                impresion.DocumentName = doc.DocumentName
                Dim fuente As New Font(FontFamily.GenericMonospace, 8)
                AddHandler impresion.BeginPrint, Sub() nro = 0
                AddHandler impresion.PrintPage,
                    Sub(sender, e)
                        Dim y As Single = e.MarginBounds.Top
                        For Each linea In paginas(nro)
                            e.Graphics.DrawString(linea, fuente, Brushes.Black, e.MarginBounds.Left, y)
                            y += fuente.GetHeight(e.Graphics)
                        Next
                        nro += 1
                        e.HasMorePages = nro < paginas.Count
                    End Sub
                impresion.Print()
                fuente.Dispose()
            End Using
        End Sub

        ''' <summary>Each report of the document starts a page; long lines wrap and long reports run on to more pages.</summary>
        Private Shared Function Paginar(doc As IReportDocument) As List(Of List(Of String))
            Dim paginas As New List(Of List(Of String))
            For Each rpt In doc.ReportesDelDocumento()
                Dim pagina As New List(Of String)
                paginas.Add(pagina)
                For Each renglon In rpt.Renglones()
                    Do
                        If pagina.Count = LineasPorPagina Then
                            pagina = New List(Of String)
                            paginas.Add(pagina)
                        End If
                        pagina.Add(If(renglon.Length > CaracteresPorLinea, renglon.Substring(0, CaracteresPorLinea), renglon))
                        renglon = If(renglon.Length > CaracteresPorLinea, renglon.Substring(CaracteresPorLinea), Nothing)
                    Loop While renglon IsNot Nothing
                Next
            Next
            If paginas.Count = 0 Then paginas.Add(New List(Of String))
            Return paginas
        End Function

        Private Shared Function GenerarPdf(doc As IReportDocument) As Byte()
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New FuentesDelSistema()
            Using pdf As New PdfSharp.Pdf.PdfDocument()
                pdf.Info.Title = doc.DocumentName
                Dim normal As New XFont("Mono", 8)
                Dim negrita As New XFont("Mono", 10, XFontStyleEx.Bold)
                For Each lineas In Paginar(doc)
                    Dim pagina = pdf.AddPage()
                    pagina.Size = PdfSharp.PageSize.A4
                    Using g = XGraphics.FromPdfPage(pagina)
                        Dim y As Double = 40
                        For Each linea In lineas
                            Dim fuente = If(y = 40, negrita, normal)
                            g.DrawString(linea, fuente, XBrushes.Black, 40, y + fuente.Size)
                            y += 11.5
                        Next
                    End Using
                Next
                Using ms As New MemoryStream()
                    pdf.Save(ms)
                    Return ms.ToArray()
                End Using
            End Using
        End Function

        ''' <summary>Gives PDFsharp a monospaced TrueType font of this machine: DejaVu Sans Mono on Linux, Courier New on Windows.</summary>
        Private Class FuentesDelSistema
            Implements IFontResolver

            Private Shared ReadOnly Archivos As String() = {
                "/usr/share/fonts/truetype/dejavu/DejaVuSansMono{0}.ttf",
                Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "cour{1}.ttf")}

            Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
                Return New FontResolverInfo(If(bold, "negrita", "normal"))
            End Function

            Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
                Dim negrita = faceName = "negrita"
                For Each molde In Archivos
                    Dim archivo = String.Format(molde, If(negrita, "-Bold", ""), If(negrita, "bd", ""))
                    If File.Exists(archivo) Then Return File.ReadAllBytes(archivo)
                Next
                Throw New FileNotFoundException("No se encontró una fuente monoespaciada (DejaVu Sans Mono o Courier New).")
            End Function
        End Class

    End Class

End Namespace
