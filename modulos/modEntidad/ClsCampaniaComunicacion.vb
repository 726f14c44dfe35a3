Imports modEntities

''' <summary>
''' Envío por mail de las plantillas (salutacion) de cada tipo: arma el asunto y el texto de la plantilla con los
''' datos del envío, adjunta los reportes y archivos, y registra el envío en salutacion_linea.
''' En el texto y el asunto, {CLIENTE}, {COMPROBANTE}, {IMPORTE}, {VENCIMIENTO}, {DEUDA} y {FACTURAS} se reemplazan por sus valores.
''' </summary>
Public Class ClsCampaniaComunicacion

    ''' <summary>Envía la plantilla del tipo a la entidad. ok queda en True si se envió.</summary>
    Public Shared Sub EnviarPlantilla(entidadId As Integer, tipo As String, reportes As List(Of Telerik.Reporting.Report), fotos As List(Of foto),
                                      ByRef ok As Boolean, permitirSeleccionarMailDest As Boolean, fac As factura,
                                      mensajesPorConsola As Boolean, salutacionId As Integer)
        ' Reports become PDF attachments first, and photos are added to the same dictionary
        ' afterwards, so NombreLibre can keep every name distinct.
        Dim adjuntos = Adjuntar(reportes)
        If fotos IsNot Nothing Then
            For Each f In fotos
                ' Prefers fotoReal when it has bytes and falls back to foto otherwise. A photo
                ' with neither is skipped.
                Dim datos = If(f.fotoReal IsNot Nothing AndAlso f.fotoReal.Length > 0, f.fotoReal, f.foto)
                ' A file with no name is called archivo.pdf, and repeated names get a numbered
                ' suffix.
                If datos IsNot Nothing Then adjuntos(NombreLibre(adjuntos, If(f.vAdicNombreArchivo <> "", f.vAdicNombreArchivo, "archivo.pdf"))) = datos
            Next
        End If
        Dim valores As New Dictionary(Of String, String)
        ' Without an invoice, only {CLIENTE}, which Enviar adds, has a value. {COMPROBANTE},
        ' {IMPORTE} and {VENCIMIENTO} stay in the text as typed.
        If fac IsNot Nothing Then
            valores("{COMPROBANTE}") = fac.v_PrefijoTipoNro
            valores("{IMPORTE}") = fac.v_TotalFactura.ToString("n2")
            valores("{VENCIMIENTO}") = fac.vencimiento.ToString("dd/MM/yyyy")
        End If
        Dim msjError = ""
        ' A facturaId of 0 records the send without linking it to an invoice.
        ok = Enviar(entidadId, tipo, salutacionId, valores, adjuntos, If(fac Is Nothing, 0, fac.id), permitirSeleccionarMailDest, msjError)
        ' Failures go to the console for runs without a user, and to a message box otherwise.
        If Not ok Then Avisar(msjError, mensajesPorConsola)
    End Sub

    Public Shared Sub EnviarPlantilla(entidadId As Integer, tipo As String, reportes As List(Of Telerik.Reporting.Report), ByRef ok As Boolean)
        ' Sends without photos or an invoice, to the entity's own mail, with the template chosen
        ' by tipo. A failure is shown in a message box.
        EnviarPlantilla(entidadId, tipo, reportes, Nothing, ok, False, Nothing, False, 0)
    End Sub

    Public Shared Sub EnviarPlantillaDevengamientoInt(entidadId As Integer, tipo As String, fac As factura, reportes As List(Of Telerik.Reporting.Report),
                                                      ByRef ok As Boolean, ByRef msjError As String, deuda As String, vencimiento As String)
        ' Here deuda and vencimiento arrive as text already formatted by the caller. fac is read
        ' at once, so it must not be Nothing.
        Dim valores As New Dictionary(Of String, String) From {{"{COMPROBANTE}", fac.v_PrefijoTipoNro}, {"{IMPORTE}", fac.v_TotalFactura.ToString("n2")},
                                                                {"{DEUDA}", deuda}, {"{VENCIMIENTO}", vencimiento}}
        ' Errors stay in the caller's msjError instead of being shown, so the caller decides how
        ' to report them.
        ok = Enviar(entidadId, tipo, 0, valores, Adjuntar(reportes), fac.id, False, msjError)
    End Sub

    Public Shared Sub EnviarPlantillaAvisoVencimiento(entidadId As Integer, tipo As String, deuda As String, vencimiento As String, ByRef ok As Boolean, ByRef msjError As String)
        ' Sends no attachments and links no invoice; ClsMail.Enviar skips a Nothing attachment
        ' dictionary.
        ok = Enviar(entidadId, tipo, 0, New Dictionary(Of String, String) From {{"{DEUDA}", deuda}, {"{VENCIMIENTO}", vencimiento}}, Nothing, 0, False, msjError)
    End Sub

    Public Shared Sub EnviarPlantillaFacturasProveedor(entidadId As Integer, tipo As String, facturas As String, permitirSeleccionarMailDest As Boolean, ByRef ok As Boolean)
        Dim msjError = ""
        ' {FACTURAS} takes the text the caller built to list the invoices.
        ok = Enviar(entidadId, tipo, 0, New Dictionary(Of String, String) From {{"{FACTURAS}", facturas}}, Nothing, 0, permitirSeleccionarMailDest, msjError)
        If Not ok Then Avisar(msjError, False)
    End Sub

    Private Shared Function Adjuntar(reportes As List(Of Telerik.Reporting.Report)) As Dictionary(Of String, Byte())
        Dim adjuntos As New Dictionary(Of String, Byte())
        If reportes Is Nothing Then Return adjuntos
        ' Nothing entries in the report list are skipped.
        For Each r In reportes.Where(Function(x) x IsNot Nothing)
            Dim nombre = ""
            Dim pdf = modReportes.ClsReportes.DocumentoToPDFBytes(r, nombre, False)
            ' If the conversion leaves nombre empty, the file is called comprobante.pdf. A Nothing
            ' result adds no attachment.
            If pdf IsNot Nothing Then adjuntos(NombreLibre(adjuntos, If(nombre <> "", nombre, "comprobante.pdf"))) = pdf
        Next
        Return adjuntos
    End Function

    Private Shared Function NombreLibre(adjuntos As Dictionary(Of String, Byte()), nombre As String) As String
        ' When "factura.pdf" is taken, i becomes 2 and "factura (2).pdf" is tried, then "factura
        ' (3).pdf". Each try is built from the original name, so suffixes never stack.
        Dim r = nombre, i = 1
        While adjuntos.ContainsKey(r)
            i += 1
            r = IO.Path.GetFileNameWithoutExtension(nombre) & $" ({i})" & IO.Path.GetExtension(nombre)
        End While
        Return r
    End Function

    ''' <summary>Arma y envía el mail de la plantilla y registra el envío. Devuelve True si se envió.</summary>
    Private Shared Function Enviar(entidadId As Integer, tipo As String, salutacionId As Integer, valores As Dictionary(Of String, String),
                                   adjuntos As Dictionary(Of String, Byte()), facturaId As Integer, permitirSeleccionarMailDest As Boolean,
                                   ByRef msjError As String) As Boolean
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim plantilla As New salutacion
        ' An explicit salutacionId loads that template; otherwise getPlantilla picks one by tipo.
        ' If none is found, the method returns before sending or recording anything.
        If salutacionId > 0 Then plantilla.Fill(salutacionId, conn) Else plantilla = salutacion.getPlantilla(tipo)
        If plantilla Is Nothing OrElse plantilla.id = 0 Then
            msjError &= $"No hay una plantilla de mail activa para {tipo}." & vbCrLf
            Return False
        End If
        Dim ent As New entidad
        ent.Fill(entidadId, conn)
        ' The default recipient is the entity's first mail, which the user may change. A blank
        ' answer, or Cancel (which gives an empty string), stops without recording anything.
        Dim para = ent.v_FirstMail
        If permitirSeleccionarMailDest Then
            para = InputBox("Mail de destino:", "Enviar " & tipo, para)
            If String.IsNullOrWhiteSpace(para) Then
                msjError &= "No se indicó el mail de destino." & vbCrLf
                Return False
            End If
        End If
        ' Written into the caller's dictionary, so {CLIENTE} is always available and replaces any
        ' value the caller stored under that key.
        valores("{CLIENTE}") = ent.ApeyNom
        Dim asunto = plantilla.asunto, texto = plantilla.texto
        ' Plain text substitution: keys that are absent from the template do nothing, and
        ' placeholders with no value stay as typed.
        For Each v In valores
            asunto = asunto.Replace(v.Key, v.Value)
            texto = texto.Replace(v.Key, v.Value)
        Next
        Dim ok = modComunicacion.ClsMail.Enviar(para, asunto, texto, adjuntos, msjError)
        ' The send is recorded whether or not it succeeded, and vEnviado carries the outcome.
        Dim lin As New salutacion_linea With {.salutacion_id = plantilla.id, .cliente_id = entidadId, .factura_id = facturaId,
                                              .fecha_salutacion = ClsMain.FechaHora, .vEnviado = ok}
        ' On failure, the gathered error text is kept on the record as an extra field.
        If Not ok Then lin.setAdicional("correo_no_enviado", msjError)
        ' The record is inserted under the transaction that getTrnActiva returns for the session.
        lin.Insert(conn, ClsVariablesSesion.Instancia.getTrnActiva)
        Return ok
    End Function

    Private Shared Sub Avisar(msjError As String, mensajesPorConsola As Boolean)
        If mensajesPorConsola Then
            Console.WriteLine(msjError)
        Else
            MessageBox.Show(msjError, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
End Class
