Imports modEntities

''' <summary>
''' Las imágenes de un registro: se agregan desde archivos y se quitan. Al aceptar, Tag y lstFoto tienen la lista; las
''' nuevas quedan con EstadoFila "N" y las quitadas con "D" para que quien la abrió las guarde con el registro.
''' </summary>
Public Class FrmImagenes
    Inherits Form

    ''' <summary>
    ''' Holds every file, including those marked "D". It can be filled before the form loads,
    ''' because Mostrar first runs on Load. Aceptar returns this same list as Tag.
    ''' </summary>
    Public Property lstFoto As New List(Of foto)
    ''' <summary>
    ''' Stored on each added file as its TIPO.
    ''' </summary>
    Private ReadOnly _tipo As String
    Private ReadOnly _soloLectura As Boolean
    Private WithEvents lstArchivos As New ListBox With {.Dock = DockStyle.Left, .Width = 200}
    Private pbxImagen As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}
    Private pnlBotones As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32}
    Private WithEvents btnAgregar As New Button With {.Text = "Agregar", .AutoSize = True}
    Private WithEvents btnQuitar As New Button With {.Text = "Quitar", .AutoSize = True}
    Private WithEvents btnAceptar As New Button With {.Text = "Aceptar", .AutoSize = True}
    Private WithEvents btnCancelar As New Button With {.Text = "Cancelar", .AutoSize = True, .DialogResult = DialogResult.Cancel}

    Public Sub New(permiteAgregar As Boolean, soloLectura As Boolean, tipo As String, permiteQuitar As Boolean, mostrarNombre As Boolean,
                   permiteAbrir As Boolean, modal As Boolean, multiple As Boolean, incluirDocumentos As Boolean)
        Text = "Imágenes"
        Size = New Size(800, 600)
        _tipo = tipo
        _soloLectura = soloLectura
        ' Add and remove are enabled only when allowed, and never in read-only mode.
        btnAgregar.Enabled = permiteAgregar AndAlso Not soloLectura
        btnQuitar.Enabled = permiteQuitar AndAlso Not soloLectura
        pnlBotones.Controls.AddRange({btnAgregar, btnQuitar, btnAceptar, btnCancelar})
        Controls.Add(pbxImagen)
        Controls.Add(lstArchivos)
        Controls.Add(pnlBotones)
        CancelButton = btnCancelar
    End Sub

    ''' <summary>
    ''' Rebuilds the list box from the files not marked "D". Each shows NOMBRE, or "Imagen " and the
    ''' id when NOMBRE is empty.
    ''' </summary>
    Private Sub Mostrar()
        lstArchivos.Items.Clear()
        For Each f In lstFoto.Where(Function(x) x.EstadoFila <> "D")
            lstArchivos.Items.Add(If(String.IsNullOrEmpty(f.getAdicional("NOMBRE")), "Imagen " & f.id, f.getAdicional("NOMBRE")))
        Next
    End Sub

    ''' <summary>
    ''' Applies the same filter and order as Mostrar, so a list box index maps to the same file
    ''' here.
    ''' </summary>
    Private Function Visibles() As List(Of foto)
        Return lstFoto.Where(Function(x) x.EstadoFila <> "D").ToList
    End Function

    Private Sub FrmImagenes_Load(sender As Object, e As EventArgs) Handles Me.Load
        Mostrar()
    End Sub

    Private Sub lstArchivos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstArchivos.SelectedIndexChanged
        If lstArchivos.SelectedIndex >= 0 Then pbxImagen.Image = ClsImagenes.BytesAImagen(ClsImagenes.Contenido(Visibles()(lstArchivos.SelectedIndex)))
    End Sub

    ''' <summary>
    ''' Each chosen file is read whole into memory and marked "N". It gets its file name, the form's
    ''' type and the PATH FOTOS folder. Cancelling the dialog adds nothing.
    ''' </summary>
    Private Sub btnAgregar_Click(sender As Object, e As EventArgs) Handles btnAgregar.Click
        Using dlg As New OpenFileDialog With {.Multiselect = True}
            If dlg.ShowDialog <> DialogResult.OK Then Return
            For Each archivo In dlg.FileNames
                Dim f As New foto With {.EstadoFila = "N", .foto = IO.File.ReadAllBytes(archivo)}
                f.setAdicional("NOMBRE", IO.Path.GetFileName(archivo))
                f.setAdicional("TIPO", _tipo)
                f.setAdicional("PATH", ClsImagenFoto.PathAUtilizar)
                lstFoto.Add(f)
            Next
        End Using
        Mostrar()
    End Sub

    Private Sub btnQuitar_Click(sender As Object, e As EventArgs) Handles btnQuitar.Click
        If lstArchivos.SelectedIndex < 0 Then Return
        Dim f = Visibles()(lstArchivos.SelectedIndex)
        ' A file with id 0 is not stored yet, so it is simply dropped. A stored file is only
        ' marked "D": it is hidden here, but stays in the list so the caller can delete it.
        If f.id = 0 Then lstFoto.Remove(f) Else f.EstadoFila = "D"
        ' The rebuilt list has no selection, so the old preview is cleared.
        pbxImagen.Image = Nothing
        Mostrar()
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Tag = lstFoto
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
