Imports modEntities

''' <summary>Muestra los archivos de un registro (imágenes o documentos) empezando por el indicado; un documento se abre con el visor del sistema.</summary>
Public Class FrmImagen
    Inherits Form

    ''' <summary>
    ''' Never Nothing. The list box is filled in the same order, so SelectedIndex indexes straight
    ''' into this list.
    ''' </summary>
    Private ReadOnly _lst As List(Of foto)
    Private WithEvents lstArchivos As New ListBox With {.Dock = DockStyle.Left, .Width = 200}
    Private pbxImagen As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}
    Private WithEvents btnAbrir As New Button With {.Text = "Abrir", .Dock = DockStyle.Bottom}

    Public Sub New(lst As List(Of foto), actual As foto, soloLectura As Boolean, modal As Boolean)
        Text = "Imágenes"
        Size = New Size(800, 600)
        _lst = If(lst, New List(Of foto))
        Controls.Add(pbxImagen)
        Controls.Add(lstArchivos)
        Controls.Add(btnAbrir)
        For Each f In _lst
            lstArchivos.Items.Add(Nombre(f))
        Next
        ' IndexOf gives -1 when actual is not in the list, and Math.Max turns that into the first
        ' file. Setting SelectedIndex raises SelectedIndexChanged, which shows the preview. The
        ' check skips an empty list, where index 0 does not exist.
        If _lst.Count > 0 Then lstArchivos.SelectedIndex = Math.Max(0, _lst.IndexOf(actual))
    End Sub

    ''' <summary>
    ''' Used both as the list text and as the temporary file name. With no NOMBRE and id 7 it gives
    ''' "Archivo 7".
    ''' </summary>
    Private Shared Function Nombre(f As foto) As String
        Dim n = f.getAdicional("NOMBRE")
        Return If(String.IsNullOrEmpty(n), "Archivo " & f.id, n)
    End Function

    Private Sub lstArchivos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstArchivos.SelectedIndexChanged
        If lstArchivos.SelectedIndex < 0 Then Return
        ' BytesAImagen returns Nothing for content that is not an image, such as a PDF, so the
        ' preview stays blank and Abrir is how to see it.
        pbxImagen.Image = ClsImagenes.BytesAImagen(ClsImagenes.Contenido(_lst(lstArchivos.SelectedIndex)))
    End Sub

    Private Sub btnAbrir_Click(sender As Object, e As EventArgs) Handles btnAbrir.Click
        If lstArchivos.SelectedIndex < 0 Then Return
        Dim f = _lst(lstArchivos.SelectedIndex)
        Dim bytes = ClsImagenes.Contenido(f)
        If bytes Is Nothing Then Return
        ' Written under its display name in the temporary folder, replacing any file already there
        ' with that name.
        Dim archivo = IO.Path.Combine(IO.Path.GetTempPath, Nombre(f))
        IO.File.WriteAllBytes(archivo, bytes)
        Try
            ' Opens the file with the program the system associates with it. If that fails, the
            ' message tells where the file was left.
            Process.Start(archivo)
        Catch ex As Exception
            MessageBox.Show("Se guardó en " & archivo, "Archivo", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
End Class
