''' <summary>Toma la firma a mano (con el mouse o un lápiz) y su aclaración. Tag: la imagen de la firma.</summary>
Public Class FrmFirmaDigital
    Inherits Form

    ''' <summary>
    ''' Set only by Aceptar, trimmed from the text box; it stays "" when the form is cancelled or
    ''' closed.
    ''' </summary>
    Public Property aclaracion As String = ""
    ''' <summary>
    ''' The 500x200 canvas that strokes are drawn into. The picture box shows this same bitmap, and
    ''' Aceptar hands this same object out as Tag.
    ''' </summary>
    Private _firma As New Bitmap(500, 200)
    ''' <summary>
    ''' The last point of the stroke in progress. Nothing means no stroke is under way, so the first
    ''' move with the button down only records a point.
    ''' </summary>
    Private _anterior As Point?
    Private WithEvents pbxFirma As New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}
    Private txtAclaracion As New TextBox With {.Dock = DockStyle.Bottom}
    Private pnlBotones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32}
    Private WithEvents btnLimpiar As New Button With {.Text = "Limpiar", .AutoSize = True}
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar", .AutoSize = True}
    Private WithEvents btnCancelar As New Button With {.Text = "Cancelar", .AutoSize = True, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Firma"
        ClientSize = New Size(500, 280)
        ' Paints the canvas white and assigns it to the picture box, so the form opens on a blank
        ' signature.
        Limpiar()
        pnlBotones.Controls.AddRange({btnLimpiar, btnAceptar, btnCancelar})
        ' Controls added later are docked first. The buttons end up at the bottom edge, the text
        ' box above them, the label above that, and the picture box fills what remains.
        Controls.Add(pbxFirma)
        Controls.Add(New Label With {.Text = "Aclaración:", .Dock = DockStyle.Bottom, .Height = 18})
        Controls.Add(txtAclaracion)
        Controls.Add(pnlBotones)
        CancelButton = btnCancelar
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    Private Sub Limpiar()
        Using g = Graphics.FromImage(_firma)
            g.Clear(Color.White)
        End Using
        pbxFirma.Image = _firma
        pbxFirma.Invalidate()
    End Sub

    Private Sub pbxFirma_MouseMove(sender As Object, e As MouseEventArgs) Handles pbxFirma.MouseMove
        ' Moving without the left button ends the stroke, so the next press does not join a line
        ' to where the last stroke stopped.
        If e.Button <> MouseButtons.Left Then
            _anterior = Nothing
            Return
        End If
        If _anterior.HasValue Then
            Using g = Graphics.FromImage(_firma), p As New Pen(Color.Black, 2)
                ' Each move adds a 2-pixel segment from the previous point to the current one, in
                ' picture-box coordinates.
                g.DrawLine(p, _anterior.Value, e.Location)
            End Using
            ' The bitmap changed in place and the image reference did not, so the picture box must
            ' be invalidated to repaint.
            pbxFirma.Invalidate()
        End If
        _anterior = e.Location
    End Sub

    Private Sub btnLimpiar_Click(sender As Object, e As EventArgs) Handles btnLimpiar.Click
        Limpiar()
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        aclaracion = txtAclaracion.Text.Trim
        Tag = _firma
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
