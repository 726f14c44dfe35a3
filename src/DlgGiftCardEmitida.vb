' Shows a dialog listing newly issued gift cards, with a title and help text that change between
' one card and several, and lets the user print the cards or copy their codes. The constructor
' stores the card list and an optional invoice, and Load binds the list to the grid. The print
' button resets a shared page index and starts a PrintDocument whose PrintPage handler draws one
' card per page, advancing that index until every card has printed.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports modEntities

Public Class DlgGiftCardEmitida

    Private ReadOnly lstTarjetas As List(Of gift_card)
    Private ReadOnly Fac As factura
    ''' <summary>
    ''' Index of the next card to print. btnImprimir_Click resets it and ImprimirPagina advances it
    ''' once per page.
    ''' </summary>
    Private indiceImpresion As Integer = 0

    Public Sub New(tarjetas As List(Of gift_card), Optional facturaOrigen As factura = Nothing)
        InitializeComponent()
        ' A Nothing list becomes an empty one, so the Count checks in Load and the copy button
        ' still work.
        lstTarjetas = If(tarjetas, New List(Of gift_card)())
        Fac = facturaOrigen
    End Sub

    Private Sub DlgGiftCardEmitida_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If lstTarjetas.Count = 1 Then
            Me.Text = "Gift Card"
            lblAyuda.Text = "Anotá este código en la tarjeta antes de entregarla al cliente."
        Else
            Me.Text = $"Gift Cards ({lstTarjetas.Count})"
            lblAyuda.Text = $"Se emitieron {lstTarjetas.Count} gift cards. Anotá cada código en su tarjeta."
        End If
        dgvTarjetas.AutoGenerateColumns = False
        dgvTarjetas.DataSource = New SortList(Of gift_card)(lstTarjetas)
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        Try
            ' Reset here so that a second print run starts again from the first card.
            indiceImpresion = 0
            Dim pd As New PrintDocument()
            pd.DocumentName = "Gift Card"
            AddHandler pd.PrintPage, AddressOf ImprimirPagina
            Using dlg As New PrintDialog()
                dlg.Document = pd
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    pd.Print()
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(Me, "No se pudo imprimir." & vbCrLf & vbCrLf & ex.Message, "Gift Card", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub ImprimirPagina(sender As Object, e As PrintPageEventArgs)
        ' The card for this page comes from the shared index, not from anything in the event
        ' arguments.
        Dim tarjeta As gift_card = lstTarjetas(indiceImpresion)
        Dim x As Single = e.MarginBounds.Left
        Dim y As Single = e.MarginBounds.Top
        Dim anchoUtil As Single = e.MarginBounds.Width

        Using fuenteTitulo As New Font("Arial", 12, FontStyle.Bold), fuenteCodigo As New Font("Consolas", 34, FontStyle.Bold), fuenteImporte As New Font("Arial", 16, FontStyle.Bold), fuenteDetalle As New Font("Arial", 8)
            Dim centro As New StringFormat() With {.Alignment = StringAlignment.Center, .FormatFlags = StringFormatFlags.NoClip}
            ' The lambda captures y, so each call returns a full-width box at y as already
            ' advanced. For example, the code box starts at the top margin plus 30, 34 and 16,
            ' that is, 80 points down.
            Dim rect = Function(alto As Single) New RectangleF(x, y, anchoUtil, alto)

            e.Graphics.DrawString(ClsVariablesSesion.Instancia.Empresa.razonsocial, fuenteTitulo, Brushes.Black, rect(24), centro) : y += 30
            e.Graphics.DrawString("GIFT CARD", fuenteTitulo, Brushes.Black, rect(24), centro) : y += 34
            e.Graphics.DrawLine(Pens.Black, x, y, x + anchoUtil, y) : y += 16

            e.Graphics.DrawString(tarjeta.codigo, fuenteCodigo, Brushes.Black, rect(56), centro) : y += 62
            e.Graphics.DrawString($"{tarjeta.importe_inicial:C2}", fuenteImporte, Brushes.Black, rect(28), centro) : y += 34
            e.Graphics.DrawLine(Pens.Black, x, y, x + anchoUtil, y) : y += 12

            e.Graphics.DrawString($"Emitida: {tarjeta.fechahora:dd/MM/yyyy}", fuenteDetalle, Brushes.Black, rect(16), centro) : y += 18
            ' The receipt line is drawn only when an invoice with a positive id was passed; it
            ' also pushes the footer 18 points lower.
            If Fac IsNot Nothing AndAlso Fac.id > 0 Then
                e.Graphics.DrawString($"Comprobante: {Fac.v_PrefijoTipoNro}", fuenteDetalle, Brushes.Black, rect(16), centro) : y += 18
            End If
            e.Graphics.DrawString("Presentá este código para usar el saldo.", fuenteDetalle, Brushes.Black, rect(16), centro)
        End Using

        indiceImpresion += 1
        ' With 3 cards, the third page raises the index to 3, and 3 < 3 is false, so the print job
        ' ends.
        e.HasMorePages = indiceImpresion < lstTarjetas.Count
    End Sub

    Private Sub btnCopiar_Click(sender As Object, e As EventArgs) Handles btnCopiar.Click
        ' Returns before touching the clipboard, because Clipboard.SetText rejects an empty
        ' string.
        If lstTarjetas.Count = 0 Then Return
        Dim separador As String = Environment.NewLine
        ' Each line holds the code, two spaces and the initial amount as current-culture currency
        ' with two decimals.
        Clipboard.SetText(String.Join(separador, lstTarjetas.Select(Function(g) $"{g.codigo}  {g.importe_inicial:C2}")))
        lblAyuda.Text = "Códigos copiados al portapapeles."
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub

End Class
