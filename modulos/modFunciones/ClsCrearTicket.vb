Imports System.Drawing.Printing
Imports System.Text

''' <summary>Arma un ticket de texto de ancho fijo y lo imprime en la impresora indicada.</summary>
Public Class ClsCrearTicket
    ''' <summary>
    ''' This is the number of characters per line. Every text method cuts its input to this width.
    ''' </summary>
    Public Const Ancho As Integer = 40
    Public impresora As String = ""
    ''' <summary>
    ''' Lines accumulate here until CortaTicket prints them and clears the list.
    ''' </summary>
    Private ReadOnly lineas As New List(Of String)

    Public Sub TextoIzquierda(texto As String)
        lineas.Add(Cortar(texto))
    End Sub

    Public Sub TextoDerecha(texto As String)
        lineas.Add(Cortar(texto).PadLeft(Ancho))
    End Sub

    Public Sub TextoCentro(texto As String)
        Dim t = Cortar(texto)
        ' The text is padded on the left only, to (Ancho + length) \ 2. For example, "TOTAL" (5
        ' characters) is padded to 22, so it has 17 leading spaces.
        lineas.Add(t.PadLeft((Ancho + t.Length) \ 2))
    End Sub

    ''' <summary>Un texto a la izquierda y otro a la derecha en el mismo renglón.</summary>
    Public Sub TextoExtremos(izquierda As String, derecha As String)
        Dim der = Cortar(derecha)
        Dim izq = Cortar(izquierda)
        ' When the two texts do not fit with at least one space between them, only the left text
        ' is cut. For example, a 12-character right text leaves 27 characters for the left.
        If izq.Length + der.Length + 1 > Ancho Then izq = izq.Substring(0, Math.Max(0, Ancho - der.Length - 1))
        ' The right text is padded to fill the rest of the line, so it always ends at column 40.
        lineas.Add(izq & der.PadLeft(Ancho - izq.Length))
    End Sub

    Public Sub LineasGuion()
        lineas.Add(New String("-"c, Ancho))
    End Sub

    Public Sub LineasTotales()
        lineas.Add(New String("="c, Ancho))
    End Sub

    Public Sub EncabezadoVenta()
        ' The column widths 22, 6 and 12 add up to Ancho, the same layout AgregaArticulo uses.
        lineas.Add(String.Format("{0,-22}{1,6}{2,12}", "Articulo", "Cant", "Importe"))
    End Sub

    ''' <summary>Renglón de un artículo: descripción, cantidad y el importe de la línea.</summary>
    Public Sub AgregaArticulo(descripcion As String, cantidad As Decimal, precio As Decimal)
        Dim d = If(descripcion, "")
        ' The description is cut to 22 characters so the quantity and amount columns stay aligned.
        If d.Length > 22 Then d = d.Substring(0, 22)
        ' The amount is cantidad * precio, so 2.5 at 100 prints "2.5" and "250.00". The format
        ' "0.##" prints 3 as "3". Both numbers use the current culture's separator.
        lineas.Add(String.Format("{0,-22}{1,6}{2,12}", d, cantidad.ToString("0.##"), (cantidad * precio).ToString("0.00")))
    End Sub

    Public Sub AgregaTotales(texto As String, total As Decimal)
        TextoExtremos(texto, total.ToString("0.00"))
    End Sub

    Public ReadOnly Property Texto As String
        Get
            Return String.Join(vbCrLf, lineas)
        End Get
    End Property

    ''' <summary>Imprime el ticket armado y lo deja vacío para el próximo.</summary>
    Public Sub CortaTicket()
        ' The lines are copied into a queue so that each PrintPage call continues where the
        ' previous page stopped.
        Dim pendientes As New Queue(Of String)(lineas)
        Using doc As New PrintDocument
            ' An empty printer name keeps the system default printer.
            If Not String.IsNullOrEmpty(impresora) Then doc.PrinterSettings.PrinterName = impresora
            AddHandler doc.PrintPage, Sub(s, e)
                                          Using f As New Font("Courier New", 8)
                                              Dim y As Single = e.MarginBounds.Top
                                              ' Lines are drawn only while the next one still fits
                                              ' above the bottom margin.
                                              While pendientes.Count > 0 AndAlso y + f.GetHeight(e.Graphics) <= e.MarginBounds.Bottom
                                                  e.Graphics.DrawString(pendientes.Dequeue, f, Brushes.Black, e.MarginBounds.Left, y)
                                                  y += f.GetHeight(e.Graphics)
                                              End While
                                          End Using
                                          ' Another page is requested while lines remain, and the
                                          ' handler runs again for it.
                                          e.HasMorePages = pendientes.Count > 0
                                      End Sub
            doc.Print()
        End Using
        ' The lines are cleared only after Print returns. If printing throws, the ticket keeps its
        ' lines.
        lineas.Clear()
    End Sub

    Private Function Cortar(texto As String) As String
        Dim t = If(texto, "")
        Return If(t.Length > Ancho, t.Substring(0, Ancho), t)
    End Function
End Class
