Imports modEntities

''' <summary>Carga las observaciones de una línea de comunicación; al aceptar la deja en Tag.</summary>
Public Class FrmComunicacion
    Inherits Form

    Private ReadOnly Linea As comunicacion_linea
    ''' <summary>
    ''' When True, Aceptar refuses observaciones that are blank or only whitespace.
    ''' </summary>
    Private ReadOnly Obligatorio As Boolean
    Private ReadOnly txtObservaciones As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}
    ''' <summary>
    ''' DialogResult None keeps a click from closing the form by itself. The handler sets OK only
    ''' after validation passes.
    ''' </summary>
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.None}
    Private ReadOnly btnCancelar As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}

    ''' <param name="tipoEntidad">A quién es la comunicación (CLIENTE, PROVEEDOR...), en el título.</param>
    ''' <param name="soloLectura">Sólo muestra la línea.</param>
    ''' <param name="obligatorio">No acepta sin observaciones.</param>
    Public Sub New(lin As comunicacion_linea, tipoEntidad As String, soloLectura As Boolean, obligatorio As Boolean)
        Linea = lin
        Me.Obligatorio = obligatorio
        Text = $"Comunicación - {tipoEntidad}"
        Size = New Size(480, 260)
        StartPosition = FormStartPosition.CenterParent
        txtObservaciones.Text = lin.observaciones
        txtObservaciones.ReadOnly = soloLectura
        Dim botones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        ' The right-to-left flow places Cancelar, added first, at the far right, with Aceptar to
        ' its left.
        botones.Controls.AddRange({btnCancelar, btnAceptar})
        Controls.Add(txtObservaciones)
        Controls.Add(botones)
        ' Escape triggers Cancelar, which closes with Cancel and leaves Tag unset.
        CancelButton = btnCancelar
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If Obligatorio AndAlso String.IsNullOrWhiteSpace(txtObservaciones.Text) Then
            MessageBox.Show("Ingrese las observaciones de la comunicación.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' In read-only mode the line's observaciones are left untouched.
        If Not txtObservaciones.ReadOnly Then Linea.observaciones = txtObservaciones.Text
        ' Tag holds the same line object received in the constructor, so the caller's instance
        ' already carries the edited observaciones.
        Tag = Linea
        DialogResult = DialogResult.OK
    End Sub
End Class
