Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports modEntities

''' <summary>
''' Envío de mails. Con el parámetro "MAIL CARPETA RECOGIDA" cargado, cada mail queda como archivo .eml en esa
''' carpeta (sin servidor); si no, se envía al servidor SMTP de los parámetros "MAIL SERVIDOR SMTP" y siguientes.
''' </summary>
Public Class ClsMail

    ''' <summary>
    ''' Reads a parameter of the MAIL group with administrator access. Trimming makes a value of
    ''' only spaces count as empty in the checks done by Enviar and Cliente.
    ''' </summary>
    Private Shared Function Param(nombre As String, defecto As String, descripcion As String) As String
        Return parametro.GetValor(nombre, defecto, descripcion, ClsEnumerados.Acceso.Administrador, "MAIL").Trim
    End Function

    ''' <summary>Envía el mail; devuelve False y agrega el motivo a msjError si no se pudo.</summary>
    Public Shared Function Enviar(para As String, asunto As String, cuerpo As String, adjuntos As Dictionary(Of String, Byte()), ByRef msjError As String) As Boolean
        ' Every failure is thrown and caught below: a missing parameter, a bad address or the send
        ' itself. The caller only sees False and the text added to msjError.
        Try
            If String.IsNullOrWhiteSpace(para) Then Throw New Exception("No hay dirección de destino.")
            Dim remitente = Param("MAIL REMITENTE", "", "Dirección de mail desde la que se envían los mails.")
            If remitente = "" Then Throw New Exception("Falta configurar el parámetro MAIL REMITENTE.")
            Using msj As New MailMessage()
                msj.From = New MailAddress(remitente)
                ' Recipients may be separated by semicolon or comma, so "a@x; b@y" gives two To
                ' addresses. Empty pieces from doubled separators are dropped.
                For Each d In para.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    msj.To.Add(d.Trim)
                Next
                msj.Subject = asunto
                msj.Body = cuerpo
                ' The body goes as HTML only when its first non-blank character is "<". A Nothing
                ' body is sent as plain text.
                msj.IsBodyHtml = cuerpo IsNot Nothing AndAlso cuerpo.TrimStart.StartsWith("<")
                If adjuntos IsNot Nothing Then
                    For Each a In adjuntos
                        ' Each attachment takes the dictionary key as its file name. Names ending
                        ' in .pdf, in any letter case, get application/pdf; all others get a
                        ' generic binary type.
                        msj.Attachments.Add(New Attachment(New MemoryStream(a.Value), a.Key, If(a.Key.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase), "application/pdf", "application/octet-stream")))
                    Next
                End If
                ' Cliente throws when neither a pickup folder nor an SMTP host is configured, and
                ' that exception also reaches the Catch.
                Using smtp = Cliente()
                    smtp.Send(msj)
                End Using
            End Using
            Return True
        Catch ex As Exception
            ' Appended rather than assigned, so one msjError can collect the messages of several
            ' sends.
            msjError &= $"No se pudo enviar el mail a {para}: {ex.Message}" & vbCrLf
            Return False
        End Try
    End Function

    Private Shared Function Cliente() As SmtpClient
        Dim carpeta = Param("MAIL CARPETA RECOGIDA", "", "Carpeta donde se dejan los mails como archivos .eml en lugar de enviarlos a un servidor SMTP. Vacío = se usa el servidor SMTP.")
        If carpeta <> "" Then
            ' Creates the folder when it is missing, so a pickup path that does not exist yet
            ' still receives the .eml files.
            Directory.CreateDirectory(carpeta)
            Return New SmtpClient() With {.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, .PickupDirectoryLocation = Path.GetFullPath(carpeta)}
        End If
        Dim host = Param("MAIL SERVIDOR SMTP", "", "Servidor SMTP para enviar los mails.")
        If host = "" Then Throw New Exception("Falta configurar el parámetro MAIL SERVIDOR SMTP (o MAIL CARPETA RECOGIDA).")
        ' Val takes the leading number of the text: "587" gives 587, and a non-numeric value gives
        ' 0. Port 25 applies only while the parameter keeps its default.
        Dim smtp As New SmtpClient(host, CInt(Val(Param("MAIL PUERTO SMTP", "25", "Puerto del servidor SMTP."))))
        ' SSL is turned on only by the exact value "1".
        smtp.EnableSsl = Param("MAIL SSL SMTP", "0", "1 = conexión SSL con el servidor SMTP.") = "1"
        Dim usuario = Param("MAIL USUARIO SMTP", "", "Usuario del servidor SMTP (vacío = sin usuario).")
        ' Credentials are set only when a user is configured.
        If usuario <> "" Then smtp.Credentials = New NetworkCredential(usuario, Param("MAIL CLAVE SMTP", "", "Clave del usuario del servidor SMTP."))
        Return smtp
    End Function
End Class
