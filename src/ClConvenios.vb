' Reads the bank's settlement files into ArchivoRespBco records, posts the confirmed payments as
' ledger lines, and builds outgoing "NBCH" debit request files. ImportarArchivo reads a
' fixed-width text file for automatic debit ("DA") or an Excel sheet for direct debit ("DD").
' Either way it fills lstArchivoRespBco and Archivo, which ProcesarRptaBco later reads to apply
' each payment to open instalments and record the batch. BuscarSociosConDeuda and
' ActualizarConvenioSocio build and refresh ConvenioSocio rows, and ArchNBCHDA and ArchNBCHDD
' write those rows to fixed-width ASCII files. Option Compare Text makes every string = and Select
' Case in this file case-insensitive, lambdas included.
Option Compare Text

Imports System.IO
Imports modEntities
Imports modFunciones

' Clase principal de convenios (inicial mente Nuevo Banco del Chaco)
''' <summary>
''' lstArchivoRespBco and Archivo carry state from ImportarArchivo to ProcesarRptaBco, so the import
''' must run first on the same instance.
''' </summary>
Public Class ClConvenios
    Inherits ClsMain
    ' '' '' Atributos de la clase
    Public lstArchivoRespBco As New List(Of ArchivoRespBco)
    ''' <summary>
    ''' Backing field for Archivo. ImportarArchivo resets it to Nothing and then sets it from
    ''' ClsArchivoProcesado.Leer. ProcesarRptaBco writes lines and registers the process on it only
    ''' when it is not Nothing.
    ''' </summary>
    Private _Archivo As ClsArchivoProcesado
    Public Property Archivo() As ClsArchivoProcesado
        Get
            Return _Archivo
        End Get
        Set(ByVal value As ClsArchivoProcesado)
            _Archivo = value
        End Set
    End Property
    ''''' <summary>
    ''''' Importar archivo de liquidacion del banco Nuevo Banco del Chacoen caso de debito automatico lee el XXXX.txt y en caso de debito directo lee el archivo xls o xlsx para que sea procensado 
    ''''' </summary>
    Public Sub ImportarArchivo(Optional ByVal esDebitoDirecto As Boolean = False)
        ' Limpiar la lista de archivos respuesta del banco
        lstArchivoRespBco = New List(Of ArchivoRespBco)  ' limpiar archivo importado
        ' Both are reset before the dialog opens. A cancelled dialog therefore leaves an empty
        ' list and no Archivo, and never data from an earlier import.
        Archivo = Nothing  ' limpiar archivo procesado
        ' Crear un cuadro de dialogo para seleccionar el archivo del banco
        Dim dialog As New OpenFileDialog()
        dialog.Title = "Seleccionar Archivo NBCH"
        ' Filtro según el tipo de archivo a importar
        If esDebitoDirecto Then
            dialog.Filter = "Archivos Excel|*.xls;*.xlsx|Todos los archivos|*.*"
        Else
            dialog.Filter = "Archivos de texto|*.txt|Todos los archivos|*.*"
        End If
        dialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        ' On Cancel nothing is read, and the state cleared above stays empty.
        If dialog.ShowDialog() = DialogResult.OK Then
            Dim pathArchivo As String = dialog.FileName ' Obtener ruta del archivo

            ' Archivo is created before the content is parsed. If the Excel file then cannot be
            ' read, the method returns with Archivo set and lstArchivoRespBco still empty.
            Archivo = ClsArchivoProcesado.Leer("NBCH", If(esDebitoDirecto, "DD", "DA"), pathArchivo)

            If esDebitoDirecto Then
                ' ----------------------------------------------------------------- DEBITO DIRECTO  ------------------------------------
                Dim dsExcel As DataSet = CargarExcel(pathArchivo)
                ' CargarExcel returns Nothing when the ACE connection fails to open or the sheet
                ' named "Sheet1" cannot be filled. The Jet reader then tries again on the first
                ' table the workbook schema lists.
                If dsExcel Is Nothing Then
                    dsExcel = CargarExcelConJet(pathArchivo)
                End If
                ' Both readers failed, or the data set has no table, so the user is told and no
                ' records are created.
                If dsExcel Is Nothing OrElse dsExcel.Tables.Count = 0 Then
                    MessageBox.Show(String.Format("No se pudo leer el archivo {0}. Verifique el formato.", pathArchivo), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If

                ' Only the first table is used; further tables in the data set are ignored.
                ImportarArchivoNBCH_DD(dsExcel.Tables(0), pathArchivo)
            Else
                ' ----------------------------------------------------------------- DEBITO AUTOMATICO  ------------------------------------
                ' Abrir Stream de lectura para leer el archivo del disco del banco  en formato ASCII
                Using ArchivoRTB As New StreamReader(pathArchivo, System.Text.Encoding.Default)
                Dim Linea As String
                Linea = ArchivoRTB.ReadLine()
                ' ReadLine returns Nothing at end of file, which ends the loop. The Using block
                ' closes the reader even if a line throws.
                Do While Linea IsNot Nothing
                    '' '' '' Verificar si existe una línea
                    If Linea.Length > 1 Then
                        ' Lines of 0 or 1 characters, such as trailing blank lines, are skipped.
                        ' Any other line must be at least 98 characters long to reach the result
                        ' code, and at least 122 once that code is accepted. A shorter line makes
                        ' Substring throw, and the exception leaves ImportarArchivo.
                        ImportarArchivoNbch(Linea, True, pathArchivo)
                    End If
                    Linea = ArchivoRTB.ReadLine()
                Loop
                ' Cerra el archivo
                End Using
            End If

        End If
        ' Liberar recursos
        dialog = Nothing
    End Sub

    ''''' <summary>
    ''''' Procesa las filas del archivo de debito directo del banco Nuevo Banco del Chaco (xls o xlsx)
    ''''' </summary>
    Private Sub ImportarArchivoNBCH_DD(ByVal T As DataTable, ByVal archivoNombre As String)
        ' The error log is named by day and always appended to, so several imports on the same day
        ' add to one file on the desktop.
        Dim erroresArchivo As String = "Errores_NBCH_DD_{0}.txt"
        Dim infoHoy As DateTime = FechaHoy
        Dim nombreArchivo As String = String.Format(erroresArchivo, infoHoy.ToString("dd-MM-yyyy"))
        Dim pathExportar As String = My.Computer.FileSystem.SpecialDirectories.Desktop + "/" + nombreArchivo ' Ruta del archivo
        Dim hayErrores As Boolean = False

        ' Barra de progreso
        Dim bloqueo As New Form()
        Dim pgb As New ProgressBar()
        Dim lbl As New Label()
        ' FormularioProgreso builds the form around pgb and lbl. The bar's maximum is the row
        ' count, so pgb.Value reaches it exactly after the last row.
        bloqueo = FuncUtiles.FormularioProgreso(pgb, lbl)
        pgb.Maximum = T.Rows.Count
        bloqueo.Show()


        ' Each row yields exactly one ArchivoRespBco. An unmatched row is added at its own branch
        ' and then skips the add at the loop's end; every other row, including one that threw, is
        ' added there.
        For Each Fila As DataRow In T.Rows
            pgb.Value += 1
            lbl.Text = "Cargando: " & pgb.Value & " de " & pgb.Maximum
            ' DoEvents lets the progress form repaint during the loop, so other UI events may also
            ' run between rows.
            Application.DoEvents()


            Dim Respuesta As New ArchivoRespBco ' Crear nuevo registro
            Try
                With Respuesta
                    .NombreArchivo = archivoNombre
                    .FechaRendicion = FechaHoy

                    ' --- Documento: puede ser DNI (NUM_DNI) o CUIT (CUIT_DNI)
                    Dim numDni As String = ParseStringSafe(Fila("NUM_DNI")).TrimStart("0"c)
                    ' Leading zeros are removed before parsing. "0012345678" becomes "12345678",
                    ' and a CUIT stored with a leading zero loses it before the 11-digit length
                    ' test below.
                    Dim cuitDni As String = ParseStringSafe(Fila("CUIT_DNI")).TrimStart("0"c)

                    ' Buscar entidad: primero por NUM_DNI, luego por CUIT_DNI
                    Dim entidadEncontrada As New entidad
                    Dim EntDNI As Integer

                    ' 1er intento: NUM_DNI (documento completo)
                    If Not String.IsNullOrEmpty(numDni) AndAlso Integer.TryParse(numDni, EntDNI) AndAlso EntDNI > 0 Then
                        entidadEncontrada = entidad.FillByCUIDNI(EntDNI, False)
                    End If

                    ' 2do intento: CUIT_DNI (extrae DNI si tiene 11 dígitos: 20-DDDDDDDD-01)
                    If entidadEncontrada Is Nothing OrElse entidadEncontrada.id = 0 Then
                        If Not String.IsNullOrEmpty(cuitDni) Then
                            Dim dniDeCuit As String = cuitDni
                            ' Si es CUIT de 11 dígitos, extraer el DNI (posiciones 2-10)
                            If dniDeCuit.Length = 11 Then
                                ' The 8 digits after the 2-digit prefix are taken. "20123456789"
                                ' gives Substring(2, 8) = "12345678", which is then parsed and
                                ' looked up. Any length other than 11 is parsed whole.
                                dniDeCuit = dniDeCuit.Substring(2, 8)
                            End If
                            If Integer.TryParse(dniDeCuit, EntDNI) AndAlso EntDNI > 0 Then
                                entidadEncontrada = entidad.FillByCUIDNI(EntDNI, False)
                            End If
                        End If
                    End If

                    'SI NO SE ENCUENTRA EL ID DE LA ENTIDAD EN PESOS RETORNA UN MENSAJE Y LO GUARDA EN UN .TXT DE ERRORES
                    If entidadEncontrada Is Nothing OrElse entidadEncontrada.id = 0 Then
                        .ErrorEntidad = "SI"
                        .Confirmado = "NO"
                        .DescripcionConfirmacion = String.Format("No se encontró cliente con NUM_DNI={0} / CUIT_DNI={1}", Fila("NUM_DNI"), Fila("CUIT_DNI"))
                        ' The text is appended with a blank line after it, so successive errors in
                        ' the log stay separated.
                        My.Computer.FileSystem.WriteAllText(pathExportar, .DescripcionConfirmacion & vbCrLf & vbCrLf, True)
                        hayErrores = True
                        ' The record is added here because Continue For skips the add at the end
                        ' of the loop. With Confirmado "NO" it is never paid by ProcesarRptaBco.
                        lstArchivoRespBco.Add(Respuesta)
                        Continue For
                    End If

                    ' Entidad encontrada
                    .Entidad = entidadEncontrada
                    ' The CBU is kept as trimmed text and is not validated here.
                    .Cbu = ParseStringSafe(Fila("CBU"))

                    ' --- Estado
                    Dim motivoRechazo As String = ParseStringSafe(Fila("MOTIVO_RE"))

                    ' A blank or null MOTIVO_RE means approved. Any non-empty value, even one not
                    ' listed in the rejection table, means rejected.
                    If String.IsNullOrEmpty(motivoRechazo) Then
                        ' APROBADO: usar IMP_COMP
                        .Importe = ParseDecimalSafe(Fila("IMP_COMP"))
                        .Confirmado = "SI"
                        .DescripcionConfirmacion = ""
                    Else
                        ' RECHAZADO: usar IMP_RECH
                        .Importe = ParseDecimalSafe(Fila("IMP_RECH"))
                        .Confirmado = "NO"
                        .CodigoConfirmacion = motivoRechazo
                        ' The rejection code is kept in CodigoConfirmacion, and its readable text
                        ' comes from the table in GetDescripcionRechazoNBCH_DD.
                        .DescripcionConfirmacion = GetDescripcionRechazoNBCH_DD(motivoRechazo)
                    End If
                End With

            Catch ex As Exception
                ' Any exception while building the record, such as a failing lookup, marks it as
                ' an error. The loop goes on with the next row.
                Respuesta.ErrorEntidad = "SI"
                Respuesta.Confirmado = "NO"
                Respuesta.DescripcionConfirmacion = String.Format("Error inesperado procesando NUM_DNI={0} / CUIT_DNI={1}: {2}", Fila("NUM_DNI"), Fila("CUIT_DNI"), ex.Message)
                My.Computer.FileSystem.WriteAllText(pathExportar, Respuesta.DescripcionConfirmacion & vbCrLf & vbCrLf, True)
                hayErrores = True
            End Try

            lstArchivoRespBco.Add(Respuesta)
        Next

        ' The progress form is closed before the warning so that the message box is not hidden
        ' behind it.
        bloqueo.Close()

        ' Si hubo errores, informar donde está el archivo de errores
        If hayErrores Then
            ' Only the file name is shown; the log sits on the desktop under that name.
            MessageBox.Show(String.Format("Se encontraron errores durante la importación. Revisá el archivo con el detalle en el escritorio:{0}{1}{2}", vbCrLf, vbCrLf, nombreArchivo), "Importación con errores", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Maps a direct-debit rejection code to its fixed description. An unknown code is returned
    ''' unchanged, so DescripcionConfirmacion is never left empty for a rejected row.
    ''' </summary>
    Private Function GetDescripcionRechazoNBCH_DD(ByVal codigo As String) As String
        Dim salida As String
        ' ToUpper and Option Compare Text both make the match case-insensitive, so "r10" and "R10"
        ' give the same text.
        Select Case codigo.ToUpper()
            Case "R02" : salida = "Cta Cerrada p/Orden judicial"
            Case "R03" : salida = "Cuenta Inexistente"
            Case "R04" : salida = "Numero de Cuenta Invalido"
            Case "R07" : salida = "Solicitud de la Enti. origin."
            Case "R08" : salida = "Orden de no pagar"
            Case "R09" : salida = "Dia no Laborable"
            Case "R10" : salida = "Falta de Fondos"
            Case "R13" : salida = "Suc/Entid/Destino Inexistente"
            Case "R14" : salida = "Id. Cliente en Empr. Erronea"
            Case "R15" : salida = "Baja de Servicios"
            Case "R17" : salida = "Error de Formato"
            Case "R18" : salida = "Fecha de Compensacion Erronea"
            Case "R19" : salida = "Importe Erroneo"
            Case "R20" : salida = "Mon Distinta a la Cta de Deb."
            Case "R23" : salida = "Sucursal no Habilitada"
            Case "R24" : salida = "Transaccion Duplicada"
            Case "R25" : salida = "Error en Registro Adicional"
            Case "R26" : salida = "Error en campo Mandatario"
            Case "R27" : salida = "Error en Contador de Registro"
            Case "R28" : salida = "Rechazo 1º vencimiento"
            Case "R29" : salida = "Reversion ya efectuada"
            Case "R31" : salida = "Vuelta Atras de Camara"
            Case "R34" : salida = "Cliente no Adherido"
            Case "R75" : salida = "Fecha invalida"
            Case "R76" : salida = "Err. FLD11 de CAB de lote"
            Case "R77" : salida = "Error en FLD 4 Reg.Individual"
            Case "R78" : salida = "Error en FLD 5 Reg. Individual"
            Case "R79" : salida = "Error en FLD 7 Reg. Individual"
            Case "R80" : salida = "Err. FLD3 del Reg. adicional"
            Case "R86" : salida = "Id. de la Empresa Erronea"
            Case "R87" : salida = "Error en FLD 9 de R.I. 1º byte"
            Case "R88" : salida = "Error FLD 2 de Reg.Individual"
            Case "R89" : salida = "Error en Trans. no monetarias"
            Case "R90" : salida = "Trns. no corresp. no existe Or"
            Case "R91" : salida = "Cod. Ent.Incomp.c/mon.Transac."
            Case "R93" : salida = "Dia no laborable"
            Case "R95" : salida = "Revers. Rcptor. Fuera termino"
            ' The fallback returns the code as received, not upper-cased.
            Case Else : salida = codigo
        End Select
        Return salida
    End Function


    ''''' <summary>
    ''''' Convierte un valor de celda en texto sin espacios
    ''''' </summary>
    Private Shared Function ParseStringSafe(ByVal value As Object) As String
        ' Null and DBNull cells both become "". Everything else is converted with ToString and
        ' trimmed, so a numeric cell becomes its text.
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Cells already holding a number are converted directly, so culture plays no part for real
    ''' numeric Excel cells. Only text cells reach the culture rules below.
    ''' </summary>
    Private Shared Function ParseDecimalSafe(ByVal value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        If TypeOf value Is Decimal Then Return CDec(value)
        ' Double and Single go through Decimal conversion, which keeps the value as the
        ' floating-point type shows it. 1234.56 stays 1234.56.
        If TypeOf value Is Double Then Return CDec(CDbl(value))
        If TypeOf value Is Single Then Return CDec(CSng(value))
        If TypeOf value Is Long Then Return CDec(CLng(value))
        If TypeOf value Is Integer Then Return CDec(CInt(value))

        Dim str As String = value.ToString().Trim()
        ' A blank text cell counts as amount 0, the same as a missing cell.
        If String.IsNullOrEmpty(str) Then Return 0D

        Dim Numero As Decimal
        ' A text with a dot and no comma skips the current culture, so the dot is read as the
        ' decimal point and not as a thousands separator. Any other text is read the current
        ' culture's way, and the invariant culture is tried only when the current culture rejects
        ' it. Text that neither culture accepts yields 0.
        If (str.Contains(",") OrElse Not str.Contains(".")) AndAlso Decimal.TryParse(str, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.CurrentCulture, Numero) Then
            Return Numero
        End If
        ' Worked case: "1234.56" has a dot and no comma, so the current culture is skipped and the
        ' invariant culture returns 1234.56. Under a comma-decimal culture, "1.234,56" is accepted
        ' by the first TryParse as 1234.56.
        If Decimal.TryParse(str, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, Numero) Then
            Return Numero
        End If
        Return 0D
    End Function


    ''' <summary>
    ''' Reads a sheet through the ACE OLE DB provider. It returns the filled data set, or Nothing
    ''' when the connection cannot open or the query fails; the Nothing is what makes
    ''' ImportarArchivo fall back to Jet.
    ''' </summary>
    Private Shared Function CargarExcel(ByVal archivo As String, Optional ByVal Sheet As String = "Sheet1") As DataSet
        Dim Conn As New System.Data.OleDb.OleDbConnection
        With Conn
            ' Under Option Compare Text the extension test is case-insensitive, so ".XLSX" also
            ' selects "Excel 12.0 Xml"; every other extension uses "Excel 8.0". HDR=YES takes the
            ' first row as column names, which is how NUM_DNI, CUIT_DNI, CBU, MOTIVO_RE, IMP_COMP
            ' and IMP_RECH are found.
            .ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + archivo + ";Extended Properties=""" & If(Path.GetExtension(archivo) = ".xlsx", "Excel 12.0 Xml", "Excel 8.0") & ";HDR=YES"";"
            Try
                .Open()
            Catch expp As Exception
                ' An open failure returns Nothing here, before any query runs.
                Return Nothing
            End Try
        End With

        Dim Cmd As New System.Data.OleDb.OleDbCommand
        Cmd.Connection = Conn
        Cmd.CommandType = CommandType.Text
        ' An Excel sheet is addressed as a table named after the sheet plus "$", so the default
        ' reads "[Sheet1$]".
        Cmd.CommandText = "SELECT * FROM [" & Sheet & "$]"
        Dim Adp As New System.Data.OleDb.OleDbDataAdapter(Cmd)
        Dim DS As New DataSet

        Try
            Adp.Fill(DS)
            Return DS
        Catch expp As Exception
            Return Nothing
        Finally
            ' The connection is disposed whether Fill succeeds or fails.
            Conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Second reader, using the Jet provider with Excel 8.0 properties. IMEX=1 makes the driver
    ''' read mixed-type columns as text, which ParseStringSafe and ParseDecimalSafe then handle.
    ''' </summary>
    Private Shared Function CargarExcelConJet(ByVal archivo As String, Optional ByVal Sheet As String = "") As DataSet
        ' Conexión usando Microsoft.Jet.OLEDB.4.0 (más permisivo con archivos antiguos)
        Dim connectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & archivo & ";Extended Properties=""Excel 8.0;HDR=YES;IMEX=1"""

        Dim conn As New System.Data.OleDb.OleDbConnection(connectionString)

        Try
            conn.Open()

            ' Si no se especifica una hoja, usar la primera
            Dim tableName As String
            If String.IsNullOrEmpty(Sheet) Then
                Dim schemaTable As DataTable = conn.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, Nothing)
                ' With no sheet given, the first row of the schema's table list supplies the table
                ' name. A workbook that lists no tables makes Rows(0) throw, and the Catch then
                ' returns Nothing.
                tableName = schemaTable.Rows(0)("TABLE_NAME").ToString()
            Else
                tableName = Sheet & "$"
            End If

            Dim cmd As New System.Data.OleDb.OleDbCommand("SELECT * FROM [" & tableName & "]", conn)
            Dim adapter As New System.Data.OleDb.OleDbDataAdapter(cmd)
            Dim dataset As New DataSet

            adapter.Fill(dataset)
            Return dataset

        Catch ex As Exception
            ' Every failure, from open to fill, yields Nothing, and ImportarArchivo then reports
            ' the file as unreadable.
            Return Nothing
        Finally
            ' Close runs in all cases, including after a failed Open.
            conn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Parses one fixed-width automatic-debit line. All positions are 0-based. It returns True only
    ''' when a record was added to lstArchivoRespBco.
    ''' </summary>
    Private Function ImportarArchivoNbch(ByVal linea As String, ByVal nbch As Boolean, ByVal archivoNombre As String) As Boolean
        Dim Respuesta As New ArchivoRespBco
        Dim Resultado As String
        ' The result code is the 3 characters starting at position 95. Leading zeros are removed
        ' and then spaces, so "001" becomes "1".
        Resultado = linea.Substring(95, 3)
        Resultado = Resultado.TrimStart("0") ' Quitar los ceros de la izquierda: el codigo de resultado valido es 1 o 2
        Resultado = Resultado.Trim()
        ' Only codes 1 and 2 go on. Any other line returns False without a log entry and without a
        ' record.
        If Resultado = "1" Or Resultado = "2" Then
            With Respuesta
                .NombreArchivo = archivoNombre
                Dim Cuil As Long
                ' The 15 characters from position 80 are converted to Long, which drops leading
                ' zeros. Text that is not numeric makes the conversion throw.
                Cuil = linea.Substring(80, 15)
                Dim tmpEntDNI As Integer
                ' Worked case: "000020123456789" gives 20123456789, whose 11 digits yield
                ' Substring(2, 8) = "12345678" as the document number. A value with fewer digits
                ' is used whole, and one with more than 11 leaves tmpEntDNI at 0.
                If Cuil.ToString.Length = 11 Then
                    tmpEntDNI = Cuil.ToString.Substring(2, 8)
                ElseIf Cuil.ToString.Length < 11 Then
                    tmpEntDNI = Cuil
                End If
                ' The document number is the only filter given. When several entities match, the
                ' first one in the returned list is used.
                Dim lstEntidad As List(Of entidad) = entidad.FillListByFilter(ClsVariablesSesion.Instancia.getConn, "", "", tmpEntDNI, "", "TODOS", False, "")
                If lstEntidad.Count > 0 Then
                    .Entidad = lstEntidad.First
                    ' The amount is 15 digits in cents from position 98. "000000000012345" gives
                    ' 12345, and dividing by 100 gives 123.45.
                    .Importe = CDec(linea.Substring(98, 15))
                    .Importe = .Importe / 100
                    .Cbu = ""
                    ' The single character at position 121 is the confirmation code that decides
                    ' Confirmado below.
                    .CodigoConfirmacion = linea.Substring(121, 1)
                    ' Up to 30 description characters from position 122. A line of 152 characters
                    ' or fewer gives whatever remains after position 122.
                    If linea.Length > 152 Then
                        .DescripcionConfirmacion = linea.Substring(122, 30)
                    Else
                        .DescripcionConfirmacion = linea.Substring(122)
                    End If
                    ' The settlement date is read as year (4 characters at 113), month (2 at 117)
                    ' and day (2 at 119).
                    .FechaRendicion = DateSerial(linea.Substring(113, 4), linea.Substring(117, 2), linea.Substring(119, 2))
                    ' Only code "P" counts as paid. Under Option Compare Text "p" matches too.
                    .Confirmado = If(.CodigoConfirmacion = "P", "SI", "NO")


                    Me.lstArchivoRespBco.Add(Respuesta)
                    Return True
                Else
                    ' Unlike the direct-debit import, an unmatched line is only logged. It is not
                    ' added to the list, so neither ProcesarRptaBco nor Archivo ever see it.
                    .ErrorEntidad = "SI"
                    Dim TextoNombreArchivo As String
                    ' The log name is built from today's date text with "/" and ":" replaced, so
                    ' every unmatched line of the same day goes to one file.
                    TextoNombreArchivo = "ErrorImportacion_NBCH_" & FechaHoy.Date.ToString.Replace("/", "-").Replace(":", "") & ".txt"
                    My.Computer.FileSystem.WriteAllText(My.Computer.FileSystem.SpecialDirectories.Desktop + "/" + TextoNombreArchivo, "No se encontro DNI Nº: " & tmpEntDNI.ToString & vbCrLf & linea & vbCrLf & vbCrLf, True)
                    Return False
                End If

            End With
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Posts the confirmed records of the last import as one accounting entry under a new process
    ''' dated Vencimiento. If Archivo exists, it then records every imported line against that
    ''' process.
    ''' </summary>
    Public Sub ProcesarRptaBco(ByVal Vencimiento As Date)
        Dim NBCH_CTA_CREDITO As Integer 'Cuenta donde debo acreditar la suma de la rendición
        ' The credit account is read from parameter "CTA_CREDITO_NBCH" and receives the total of
        ' the batch as one debit line.
        NBCH_CTA_CREDITO = parametro.GetValor("CTA_CREDITO_NBCH", "", "CUENTA CREDITO BANCO NUEVO BANCO DEL CHACO PARA LA RENDICION")
        Dim Proc As New proceso("LIQUIDACION BANCARIA NBCH", "", Date.MinValue, "") With {.fecha_operacion = Vencimiento}
        ' The process is inserted first because each ledger line needs Proc.id. It runs on the
        ' instance's connection and transaction, the same ones later used for AsientoContable and
        ' Archivo.Registrar.
        Proc.Insert(getConn, gettrn) 'creo proceso
        Dim lstDiario As New List(Of libro_diario) 'Creo una nueva colección
        Dim nDiario As libro_diario
        Dim importeRestante As Decimal
        Dim sffrmprog As New Form ' Form en donde se coloca la progressbar
        Dim pgr As New ProgressBar 'Progressbar
        Dim lblpgr As New Label 'label del progress bar
        'Filtrado codigo  y obtengo la de exito y normal dentro de la misma variable
        Dim lstPagos As List(Of ArchivoRespBco) = lstArchivoRespBco.Where(Function(x) x.Confirmado = "SI").ToList()
        ' entra en el For para los archivos de los aprobados 
        pgr.Maximum = lstPagos.Count
        ' The progress maximum equals the number of confirmed records. With none, the loop is
        ' skipped and the entry holds only the zero-total credit line.
        sffrmprog = FormularioProgreso(pgr, lblpgr)  'Creo formulario en donde va la barra
        sffrmprog.Show()
        ' Each confirmed record's Importe is used up in full. First it goes to open instalments,
        ' and any rest becomes a credit balance, so the haber lines added per record always sum to
        ' its Importe.
        For Each socio As ArchivoRespBco In lstPagos
            pgr.Value += 1  'incremento el valor del progressbar
            lblpgr.Text = "Procesando: " & pgr.Value & " de " & pgr.Maximum  'Muestro procentaje de progreso del procesamiento
            Application.DoEvents()

            'Suma de los cobros (libro_diario.haber) de cada convenio.cuota por socio
            importeRestante = socio.Importe
            ' Loads the instalment ledger rows of this record's entity. Their netting with lines
            ' already built in this run is described below.
            Dim ldias As List(Of libro_diario) = libro_diario.FillListByCuotasCliente(ClsVariablesSesion.Instancia.getConn, socio.Entidad.id, Nothing, False, "", ClsEnumerados.Instancia.lst_Sucursal, Nothing, Nothing, Nothing, 0, False, True)
            ' Only instalments with a positive open amount count as debt: the rows of each instalment
            ' (account, voucher and instalment number), with what earlier lines of this file (a debt
            ' split in several lines) already applied to it, are netted on a copy of its debit row, so
            ' an instalment already paid is skipped. The payment is applied to the instalments by due
            ' date, the oldest first, so one not yet due is not settled while an older one stays owed.
            Dim lstDeudaLD As New List(Of libro_diario)
            ' Anonymous types with Key fields compare by value, so rows with the same account,
            ' voucher and instalment fall into one group. Mapping a Nothing voucher to "" puts
            ' rows with a null voucher and rows with an empty one together.
            For Each g In ldias.Concat(lstDiario.Where(Function(x) x.entidad_id = socio.Entidad.id)).GroupBy(Function(x) New With {Key x.cuenta_id, Key .comprobante = If(x.comprobante, ""), Key x.cuota})
                ' The row with the largest debe is cloned so that its due date, currency, branch
                ' and instalment fields are kept. Its debe and haber are then replaced by the
                ' group totals, and the ledger rows themselves are not changed.
                Dim cuota = DirectCast(g.OrderByDescending(Function(x) x.debe).First.Clone, libro_diario)
                cuota.debe = g.Sum(Function(x) x.debe)
                cuota.haber = g.Sum(Function(x) x.haber)
                If cuota.v_Importe > 0 Then lstDeudaLD.Add(cuota)
            Next
            If lstDeudaLD.Count > 0 Then  'Me fijo si el socio tiene deuda con su convenio antes de averiguar si tiene saldos negativos 
                ' Worked case: a payment of 150 against open amounts of 100 (older) and 80 gives
                ' haber 100, then haber 50, leaving 0. A payment of 250 gives 100 and 80, and the
                ' remaining 70 becomes a credit balance.
                For Each ld As libro_diario In lstDeudaLD.OrderBy(Function(x) x.vencimiento)
                    ' Once the payment is used up, the remaining instalments get no line at all;
                    ' lines of zero are not added.
                    If importeRestante > 0 Then
                        nDiario = New libro_diario
                        With nDiario
                            .proceso_id = Proc.id
                            .cuenta_id = ld.cuenta_id
                            .debe = 0
                            ' A full payment settles the instalment's whole open amount. A partial
                            ' one puts everything left on this instalment and sets the remainder
                            ' to 0.
                            If importeRestante >= ld.v_Importe Then
                                .haber = ld.v_Importe
                                importeRestante = importeRestante - ld.v_Importe
                            Else
                                .haber = importeRestante
                                importeRestante = 0
                            End If
                            .entidad_id = ld.entidad_id
                            .vencimiento = ld.vencimiento
                            .comprobante = ld.comprobante
                            .cuota = ld.cuota
                            .cuotas = ld.cuotas
                            .moneda_id = ld.moneda_id
                            .sucursal_id = ld.sucursal_id
                            ' Each line copies the instalment's account, voucher, instalment
                            ' number, currency, branch and conciliado flag, so it nets against
                            ' that instalment in later runs.
                            .conciliado = ld.conciliado
                        End With
                        lstDiario.Add(nDiario)
                    End If
                Next

                ' What is left after every open instalment has been paid becomes a credit balance
                ' for the entity.
                If importeRestante > 0 Then
                    GeneraSaldoFavor(lstDiario, Proc, socio.Entidad, importeRestante, Vencimiento)
                End If
            Else  'Una vez revisado que el socio no tiene una deuda previa genero el saldo a favor dle NBCH en la cuenta corriente del socio
                ' With no open instalment, the whole Importe becomes a credit balance.
                GeneraSaldoFavor(lstDiario, Proc, socio.Entidad, importeRestante, Vencimiento)
            End If
        Next

        ' Every line built so far has debe 0. Putting their haber total as the debit of a single
        ' line balances the entry, with total debe equal to total haber.
        Dim Total As Decimal = lstDiario.Sum(Function(x) x.haber)

        nDiario = New libro_diario
        nDiario.proceso_id = Proc.id
        nDiario.cuenta_id = NBCH_CTA_CREDITO
        nDiario.debe = Total
        nDiario.haber = 0
        ' The balancing line belongs to the session branch's own entity and is dated Vencimiento,
        ' not the individual settlement dates.
        nDiario.entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id
        nDiario.vencimiento = Vencimiento
        ' The first currency in lst_Moneda is used for the balancing line and for credit balances,
        ' whatever currency the instalment lines copied.
        nDiario.moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
        nDiario.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
        nDiario.conciliado = True
        lstDiario.Add(nDiario)

        ' Crea el asiento contable
        libro_diario.AsientoContable(lstDiario, getConn, gettrn)

        ' Si se usó archivo procesado, registra la imputación donde se registró una rendición con el número de proceso 
        If Archivo IsNot Nothing Then
            ' All imported records are recorded, rejected and unmatched ones included. The Entidad
            ' getter never returns Nothing, so a record with no match passes the id of a blank
            ' entidad.
            For Each ld As ArchivoRespBco In lstArchivoRespBco
                Archivo.AgregarLinea(ld.Entidad.id, ld.Confirmado = "SI", ld.Importe, ld.DescripcionConfirmacion, ld.FechaRendicion)
            Next
            ' Registration is tied to Proc.id and runs on the same connection and transaction as
            ' the entry.
            Archivo.Registrar(Proc.id, getConn, gettrn)
        End If

        ' The form is closed only at the end of the run, after the entry is posted and Archivo is
        ' registered.
        sffrmprog.Close() 'Cierro formulario que contiene el progressbar


    End Sub
    ''' <summary>
    ''' Appends a credit (haber) line for Importe to the shared lstDiario. The line has no voucher
    ''' or instalment number, and it is counted in the batch total that ProcesarRptaBco balances.
    ''' </summary>
    Private Sub GeneraSaldoFavor(ByVal lstDiario As List(Of libro_diario), ByVal Proc As proceso, ByVal entidadSocio As entidad, ByVal Importe As Decimal, ByVal Vencimiento As DateTime)
        Dim nDiario As New libro_diario
        nDiario.proceso_id = Proc.id
        With nDiario
            ' The account belongs to the first payment form whose tipo contains "CTA CTE". First
            ' throws when no such form is loaded.
            .cuenta_id = ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.tipo.Contains("CTA CTE")).First.cuenta_id
            .debe = 0
            .haber = Importe
            .entidad_id = entidadSocio.id
            .vencimiento = Vencimiento
            .moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .conciliado = True
        End With
        lstDiario.Add(nDiario)
    End Sub
    ''' <summary>
    ''' Builds one ConvenioSocio per ledger row returned for the due date. Each row is checked for a
    ''' usable document and, for "NBCH", for a matching bank account, and failures are marked with
    ''' estado "ERROR" and hasError.
    ''' </summary>
    Public Function BuscarSociosConDeuda(ByVal vencimiento As Date, ByVal tipoConvenio As String) As List(Of ConvenioSocio)
        ' Obtener IDs de cuentas madre para el filtro
        Dim cuentasMadreIDs As List(Of Integer) = ClsEnumerados.Instancia.Formas_Pago.FindAll(Function(x) x.aplicable.ToUpper.Contains("CLIENTE") AndAlso x.tipo = "CTA CTE") _
                                                    .Select(Function(x) x.Cuenta.madre_id).Distinct().ToList()

        ' Buscar libro diario con los filtros necesarios 
        Dim resultado As List(Of libro_diario) = libro_diario.FillListDevengamientoIntereses(getConn,
                                                cuentasMadreIDs,
                                                Nothing,
                                                vencimiento, ' vencimiento
                                                0,
                                                0,
                                                Nothing,
                                                Nothing,
                                                Nothing,
                                                False,
                                                Nothing)

        ' Obtener las entidades de los movimientos
        Dim entidadIds = resultado.Select(Function(x) x.entidad_id).Distinct().ToList()
        ' Entities are loaded once for all distinct ids and matched in memory below, so there is
        ' one query and not one per row.
        Dim entidades As List(Of entidad) = entidad.FillListByEntidadIds(entidadIds, getConn)

        ' Armar lista final
        Dim archivosNBCH As New List(Of ConvenioSocio)()

        ' The output is per ledger row, not per entity. An entity with several returned rows
        ' appears several times.
        For Each ld In resultado
            Dim ent = entidades.Find(Function(e) e.id = ld.entidad_id)
            ld.Entidad = ent

            Dim cbu As String = ""
            Dim estado As String = ""
            Dim detalle As String = ""

            Dim entidadCuenta As New entidad_cuenta ' Inicializo con un objeto vacío
            Dim hasError As Boolean = False
            ' The document is cleaned from cuitOdni. An empty result or "0" counts as missing, and
            ' sets the error before the account check.
            Dim documento = ent.LimpiarCuitODni(ent.cuitOdni)
            If String.IsNullOrWhiteSpace(documento) OrElse documento = "0" Then
                estado = "ERROR"
                detalle = "El asociado no posee CUIL/CUIT válido."
                hasError = True
            End If

            If tipoConvenio = "NBCH" Then

                ' CDbl lets "0311" and " 311" match as well as "311". An empty v_cbuBanco is
                ' skipped first, because CDbl would throw on it.
                Dim entidadCuentaTemp = ld.Entidad.lstEntidadCuenta.Find(Function(x) Not String.IsNullOrWhiteSpace(x.v_cbuBanco) AndAlso CDbl(x.v_cbuBanco) = 311)
                If entidadCuentaTemp IsNot Nothing AndAlso entidadCuentaTemp.id > 0 Then
                    entidadCuenta = entidadCuentaTemp
                    cbu = entidadCuentaTemp.cbu
                    ' A missing document keeps estado "ERROR" even when the account is found,
                    ' though the CBU is still filled in.
                    If Not hasError Then
                        estado = "OK"
                    End If
                Else
                    ' The second message is appended to any document message with no space between
                    ' them.
                    estado = "ERROR"
                    detalle &= "El asociado no posee cuenta NBCH."
                    hasError = True
                End If
            End If

            ' The amount is the row's v_ImportePeso. For a tipoConvenio other than "NBCH", estado
            ' stays "" unless the document failed, and cbu stays "".
            archivosNBCH.Add(New ConvenioSocio With {
                    .documento = documento,
                    .asociado = ld.vEntidadAyN.ToUpper,
                    .importe = ld.v_ImportePeso,
                    .cbu = cbu,
                    .estado = estado,
                    .detalle = detalle,
                    .Entidad = ent,
                    .EntidadCuenta = entidadCuenta,
                    .LibroDiario = ld,
                    .hasError = hasError
                })
        Next

        Return archivosNBCH
    End Function

    ''' <summary>
    ''' Reloads the socio's entity and applies the same document and account checks as
    ''' BuscarSociosConDeuda, updating the ConvenioSocio in place. A change to those rules has to be
    ''' made in both methods.
    ''' </summary>
    Public Sub ActualizarConvenioSocio(socio As ConvenioSocio, tipoConvenio As String)
        Dim lstEntidadesId As New List(Of Integer)
        lstEntidadesId.Add(socio.Entidad.id)
        Dim lstEntidad As List(Of entidad) = entidad.FillListByEntidadIds(lstEntidadesId, getConn)
        ' When the entity is no longer found, the socio is left exactly as it was.
        If (lstEntidad.Any) Then ' Si se encontro la entidad buscada
            Dim entidadBuscada As entidad = lstEntidad.First
            socio.Entidad = entidadBuscada
            ' Only the row's Entidad is refreshed. The importe and the ledger row keep their
            ' values from the original search.
            socio.LibroDiario.Entidad = entidadBuscada
            Dim cbu As String = ""
            Dim estado As String = ""
            Dim detalle As String = ""

            Dim entidadCuenta As New entidad_cuenta ' Inicializo con un objeto vacío
            Dim hasError As Boolean = False
            ' Every result field is rebuilt from blank, so an error from an earlier check
            ' disappears once the data is corrected.
            Dim documento = entidadBuscada.LimpiarCuitODni(entidadBuscada.cuitOdni)
            If String.IsNullOrWhiteSpace(documento) OrElse documento = "0" Then
                estado = "ERROR"
                detalle = "El asociado no posee CUIL/CUIT válido."
                hasError = True
            End If

            If tipoConvenio = "NBCH" Then

                Dim entidadCuentaTemp = entidadBuscada.lstEntidadCuenta.Find(Function(x) Not String.IsNullOrWhiteSpace(x.v_cbuBanco) AndAlso CDbl(x.v_cbuBanco) = 311)
                If entidadCuentaTemp IsNot Nothing AndAlso entidadCuentaTemp.id > 0 Then
                    entidadCuenta = entidadCuentaTemp
                    cbu = entidadCuentaTemp.cbu
                    If Not hasError Then
                        estado = "OK"
                    End If
                Else
                    estado = "ERROR"
                    ' The leading space separates this message from the document message when both
                    ' apply.
                    detalle &= " El asociado no posee cuenta NBCH."
                    hasError = True
                End If
            End If
            ' Every field derived from the entity is replaced. importe, LibroDiario and Entidad
            ' stay the ones assigned above.
            socio.documento = documento
            socio.asociado = entidadBuscada.AyN.ToUpper
            socio.cbu = cbu
            socio.estado = estado
            socio.detalle = detalle
            socio.EntidadCuenta = entidadCuenta
            socio.hasError = hasError
        End If

    End Sub

    Private Function InfoAdicionalNBCHDA(ByVal nombre As String) As String
        ' Hasta 100 caracteres alfanuméricos ASCII Alfanumérico imprimible (ver Anexo 22.1)
        ' Normalizar el nombre y eliminar caracteres especiales
        Dim textoNormalizado As String = FuncUtiles.SinCaracteresEspeciales(If(nombre, "").Trim.ToUpper)
        ' Generar nombre limpio manteniendo solo caracteres imprimibles
        Dim limpio As New System.Text.StringBuilder()
        For Each c As Char In textoNormalizado
            ' Only characters from space to tilde, the printable ASCII range, are kept. Tabs, line
            ' breaks and any non-ASCII letter left over are dropped rather than replaced.
            If c >= " "c AndAlso c <= "~"c Then
                limpio.Append(c)
            End If
        Next
        textoNormalizado = limpio.ToString()
        ' Limitar a máximo 100 caracteres
        If textoNormalizado.Length > 100 Then textoNormalizado = textoNormalizado.Substring(0, 100)
        Return textoNormalizado
    End Function

    ''' <summary>
    ''' Genera archivo de Débito Automático NBCH.
    ''' </summary>
    ''' <return>Cant registros completados en archivo</return>
    Public Function ArchNBCHDA(ByVal vencimiento As Date, ByVal categoria As CategoriaNBCH, ByVal codConvenio As String, ByVal lstSocios As List(Of ConvenioSocio), Optional ByVal version As VersionNBCHDA = VersionNBCHDA.VersionI) As Integer

        ' Writes one line per amount slice of each socio without error, followed by a summary
        ' line. It returns the number of detail lines written; on Cancel or on any exception it
        ' returns 0.
        Dim esV1 As Boolean = version = VersionNBCHDA.VersionI

        ' Barra de progreso
        Dim bloqueo As New Form()
        Dim pgb As New ProgressBar()
        Dim lbl As New Label()
        bloqueo = FuncUtiles.FormularioProgreso(pgb, lbl)

        Try
            ' The slice limit comes from parameter "IMPORTE CUOTA DIVIDIDO", with "100000" passed
            ' as the default text.
            Dim maxImporteCuota As Decimal = parametro.GetValor("IMPORTE CUOTA DIVIDIDO", "100000", "Importe de la cuota cuando voy a dividir")
            Dim contador As Integer = 0
            Dim sumTotal As Decimal = 0D
            Dim socioExcluidos As New List(Of ConvenioSocio)

            ' Elegir archivo a guardar
            Dim sf As New SaveFileDialog
            sf.CheckPathExists = True
            sf.AddExtension = True
            sf.ValidateNames = True
            sf.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            sf.Title = "Archivo NBCH DA " & If(esV1, "Versión I", "Versión II") & " - " & categoria.ToString
            sf.Filter = "Archivos soportados|*.txt;*.txt;"
            ' The suggested name joins "RC", the agreement code, the category name and "_V1" or
            ' "_V2". Renaming a CategoriaNBCH member therefore changes the name.
            sf.FileName = "RC" & codConvenio & "_" & categoria.ToString & If(esV1, "_V1", "_V2")

            If sf.ShowDialog() = DialogResult.OK Then
                ' Writing "" without append truncates any existing file. Every later write appends
                ' in ASCII, where characters outside ASCII are replaced.
                My.Computer.FileSystem.WriteAllText(sf.FileName, "", False, System.Text.Encoding.ASCII)

                pgb.Maximum = lstSocios.Count
                bloqueo.Show()

                For Each s As ConvenioSocio In lstSocios
                    ' A socio with hasError writes nothing and adds nothing to the total, but
                    ' still advances the progress bar.
                    If Not s.hasError Then

                        Dim nArchivoNbch As New ArchivoNBCH

                        Dim entidadExcluida As Boolean = False
                        Dim infoAdd As String = ""
                        ' Each line starts with the agreement code passed in; the Convenio default
                        ' of ArchivoNBCH is not used.
                        Dim linea As String = codConvenio

                        ' V.1 convenioInterno (1) + Tipo_Cta_Deb (1)
                        linea &= nArchivoNbch.Producto
                        linea &= nArchivoNbch.Tipo_Cta_Des

                        ' Datos de la cuenta de TARJETA de consumo -------------------
                        nArchivoNbch.Forma_Rec = "SC"   'Forma de Reconocimiento tipo 226
                        ' These two values replace the class defaults "AP" and "000313" on every
                        ' detail line.
                        nArchivoNbch.Tipo_Rec = "999999"    'Esta porción del código indica el conjunto de tarjetas consideradas. Siempre debe tener los valores 9999

                        ' ----------------------------------------------------------- TEXTO WORD OFICIAL NBCH PARA DEBITO DIRECTO NUEVO --------------------------------------
                        ' Suc_Deb (5) ------------------------------------------------
                        nArchivoNbch.Suc_Des = CerosAIzq(s.EntidadCuenta.v_cbuSucursal, 5, "0", True)

                        ' Cta_Deb (11) -----------------------------------------------
                        If esV1 Then
                            nArchivoNbch.Cta_Des = CerosAIzq(Left(s.EntidadCuenta.v_cbuCuenta, 11), 11, "0", True)
                            nArchivoNbch.NPoliza = "0000001"
                        Else
                            nArchivoNbch.Cta_Des = CerosAIzq(Right(s.EntidadCuenta.v_cbuCuenta, 11), 11, "0", True)
                        End If

                        linea &= nArchivoNbch.Suc_Des
                        linea &= nArchivoNbch.Cta_Des
                        linea &= nArchivoNbch.Forma_Rec
                        linea &= nArchivoNbch.Tipo_Rec
                        linea &= nArchivoNbch.NPoliza

                        ' Periodo (6) ------------------------------------------------
                        nArchivoNbch.Periodo = vencimiento.Year.ToString.PadLeft(4, "0"c) & vencimiento.Month.ToString.PadLeft(2, "0"c)
                        ' The period is the due date's year and month, for example yyyyMM with the
                        ' month zero-padded to two digits.
                        linea &= nArchivoNbch.Periodo

                        ' Moneda (3) -------------------------------------------------
                        linea &= nArchivoNbch.Moneda

                        ' NDoc (15) --------------------------------------------------
                        nArchivoNbch.NDoc = s.Entidad.LimpiarCuitODni(s.Entidad.cuil).ToString().PadLeft(15, "0")
                        ' The document is the cleaned CUIL, left-padded with zeros to 15
                        ' characters. PadLeft only widens, so it never cuts.
                        linea &= nArchivoNbch.NDoc

                        ' Tipo_Mov_d (3) ---------------------------------------------
                        linea &= nArchivoNbch.Tipo_Mov_D


                        ' InfoAdicionalNBCH (100) ------------------------------------
                        If esV1 Then
                            infoAdd = InfoAdicionalNBCHDA(s.asociado)
                        End If

                        Dim importeSocio As Decimal = s.importe

                        ' Each pass writes a slice of at most maxImporteCuota. With a limit of
                        ' 100000, an amount of 250000 gives slices of 100000, 100000 and 50000,
                        ' and then importeSocio is -50000 and the loop ends.
                        While importeSocio > 0D
                            Dim tmpStr As String = linea
                            If importeSocio > maxImporteCuota Then
                                nArchivoNbch.Importe = Math.Round((maxImporteCuota * 100D), 0).ToString().PadLeft(15, "0"c)
                            Else
                                nArchivoNbch.Importe = Math.Round((importeSocio * 100D), 0).ToString().PadLeft(15, "0"c)
                            End If
                            ' The full limit is subtracted even from the last, smaller slice. That
                            ' is what drives importeSocio to 0 or below and ends the loop.
                            importeSocio -= maxImporteCuota

                            ' Armar linea final
                            tmpStr &= nArchivoNbch.Importe
                            tmpStr &= infoAdd

                            If Not entidadExcluida Then
                                ' Every slice repeats the same leading fields, and each written
                                ' line counts once in contador.
                                My.Computer.FileSystem.WriteAllText(sf.FileName, tmpStr & Environment.NewLine, True, System.Text.Encoding.ASCII)
                                contador += 1
                            Else
                                socioExcluidos.Add(s)
                            End If
                        End While

                        ' The total adds each socio's rounded amount once, so it equals the sum of
                        ' the slices up to rounding.
                        sumTotal += Math.Round(s.importe, 2)
                    End If

                    ' -----------------------------------------------------------
                    ' FIN DE USUARIO
                    ' -----------------------------------------------------------

                    pgb.Value += 1
                    ' The label shows a percentage. The loop only runs when there is at least one
                    ' socio, so pgb.Maximum is never 0 here.
                    lbl.Text = "Generando Archivo: " & Math.Round((pgb.Value * 100) / pgb.Maximum, 0) & "%"
                    Application.DoEvents()
                Next

                bloqueo.Close()


                ' --- Resumen de archivo ---------------------------------------
                If contador > 0 Then
                    ' The summary line is written only when at least one detail line was. A file
                    ' with no detail lines stays empty.
                    Dim nArchivoNbchResNbch As New ArchivoNBCH
                    Dim linea As String = codConvenio
                    linea &= nArchivoNbchResNbch.Producto
                    ' In the summary, account type, recognition form and recognition type are
                    ' blank or zero, and branch, account and document keep their zero defaults.
                    nArchivoNbchResNbch.Tipo_Cta_Des = CerosAIzq("", 2, " ", True)
                    linea &= nArchivoNbchResNbch.Tipo_Cta_Des

                    linea &= nArchivoNbchResNbch.Suc_Des
                    linea &= nArchivoNbchResNbch.Cta_Des
                    nArchivoNbchResNbch.Forma_Rec = CerosAIzq("", 2, " ", True)
                    linea &= nArchivoNbchResNbch.Forma_Rec
                    nArchivoNbchResNbch.Tipo_Rec = CerosAIzq("0", 6, "0", True)
                    linea &= nArchivoNbchResNbch.Tipo_Rec

                    ' The policy slot carries the number of detail lines, padded to 7 digits.
                    nArchivoNbchResNbch.NPoliza = contador.ToString.PadLeft(7, "0"c)
                    linea &= nArchivoNbchResNbch.NPoliza


                    nArchivoNbchResNbch.Periodo = vencimiento.Year.ToString.PadLeft(4, "0"c) & vencimiento.Month.ToString.PadLeft(2, "0"c)
                    linea &= nArchivoNbchResNbch.Periodo

                    ' Currency is "000" in the summary instead of the detail's "001", and the
                    ' movement type is Tipo_Mov_T "999".
                    nArchivoNbchResNbch.Moneda = "0".PadLeft(3, "0"c)
                    linea &= nArchivoNbchResNbch.Moneda

                    linea &= nArchivoNbchResNbch.NDoc

                    linea &= nArchivoNbchResNbch.Tipo_Mov_T

                    ' The summary amount is the total in cents. A total of 1234.56 gives
                    ' "000000000123456".
                    nArchivoNbchResNbch.Importe = Math.Round((sumTotal * 100D), 0).ToString().PadLeft(15, "0"c)
                    linea &= nArchivoNbchResNbch.Importe

                    ' Escribir Fin de Archivo
                    My.Computer.FileSystem.WriteAllText(sf.FileName, linea, True, System.Text.Encoding.ASCII)
                End If

                ' --- End Resumen de archivo -----------------------------------
                MessageBox.Show(String.Format("Archivo NBCH DA{0}Registros: {1}{2}Importe total: {3}", vbCrLf, contador, vbCrLf, String.Format("{0:c}", sumTotal)), "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' The summary line is written without a trailing new line, and the method returns
                ' the count of detail lines, not of socios.
                Return contador
            End If

            ' Liberar recursos
            sf = Nothing
        Catch ex As Exception
            bloqueo.Close()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Reached on Cancel and after a handled exception, so 0 means no file was completed.
        Return 0
    End Function

    ''' <summary>
    ''' Genera archivo de Débito Direcoto NBCH.
    ''' </summary>
    ''' <return>Cant registros completados en archivo</return>
    Public Function ArchNBCHDD(ByVal vencimiento As Date, ByVal lstSocios As List(Of ConvenioSocio)) As Integer

        ' Barra de progreso
        Dim bloqueo As New Form()
        Dim pgb As New ProgressBar()
        Dim lbl As New Label()
        bloqueo = FuncUtiles.FormularioProgreso(pgb, lbl)

        ' Writes a header line, one detail line per socio without error, and a trailer line. Each
        ' takes its field widths from ArchivoNBCHDD or from the literals used here.
        Try
            Dim contador As Integer = 0
            Dim sumTotal As Decimal = 0D
            ' The service code comes from the configuration and is padded to 15 characters on
            ' every detail line.
            Dim cod_servicio_nbch = cfg_Configuracion.Param_CODIGO_SERVICIO_DD_NBCH

            Dim nroArchivo As String
            ' A random two-digit number from 10 to 99 goes into both the file name and the header.
            ' Two files for the same month can therefore get the same number.
            nroArchivo = New Random().Next(10, 100).ToString

            ' Elegir archivo a guardar
            Dim sf As New SaveFileDialog
            sf.CheckPathExists = True
            sf.AddExtension = True
            sf.ValidateNames = True
            sf.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            sf.Title = "Archivo NBCH Débito Directo"
            sf.Filter = "Archivos de texto|*.txt"
            ' The name is "DD" followed by the two-digit year, the two-digit month, the two-digit
            ' number and ".TXT".
            sf.FileName = "DD" & vencimiento.Year.ToString.Substring(2, 2) & vencimiento.Month.ToString.PadLeft(2, "0"c) & nroArchivo.PadLeft(2, "0"c) & ".TXT"

            If sf.ShowDialog() = DialogResult.OK Then
                My.Computer.FileSystem.WriteAllText(sf.FileName, "", False, System.Text.Encoding.ASCII)


                Dim nArchivoNbch As New ArchivoNBCHDD
                ' Dashes are removed from the company CUIT before it is padded to 11 digits.
                nArchivoNbch.CuitEmpresa = FuncUtiles.CerosAIzq(ClsVariablesSesion.Instancia.Empresa.cuit.Replace("-", ""), 11, "0", True)
                ' The company name is padded and cut to exactly 16 characters.
                nArchivoNbch.NombreEmpresa = ClsVariablesSesion.Instancia.Empresa.marca.Trim.PadRight(16).Substring(0, 16)
                nArchivoNbch.Periodo = vencimiento.Year.ToString.PadLeft(4, "0"c) & vencimiento.Month.ToString.PadLeft(2, "0"c)
                nArchivoNbch.NroArchivo = nroArchivo.PadLeft(2, "0"c)

                Dim linea As String
                ' The header widths are 1 + 11 + 16 + 6 + 2 + 164 = 200. Detail and trailer lines
                ' below also add up to 200.
                linea = "1" + nArchivoNbch.CuitEmpresa + nArchivoNbch.NombreEmpresa + nArchivoNbch.Periodo + nArchivoNbch.NroArchivo + CerosAIzq("0", 164, "0", True)

                My.Computer.FileSystem.WriteAllText(sf.FileName, linea & Environment.NewLine, True, System.Text.Encoding.ASCII)

                ' Socios with errors are left out before the bar's maximum is set, so the progress
                ' counts only the lines really written.
                Dim lstSociosAResource As List(Of ConvenioSocio) = lstSocios.Where(Function(x) Not x.hasError).ToList


                pgb.Maximum = lstSociosAResource.Count
                bloqueo.Show()

                ' Detail lines are numbered from 1 in the order of the filtered list.
                Dim contadorReg As Integer = 0
                For Each s As ConvenioSocio In lstSociosAResource
                    ' Inicializo buffers del usuario
                    nArchivoNbch = New ArchivoNBCHDD

                    ' --------------------------------------------------------------
                    ' INICIO USUARIO                                               :
                    ' --------------------------------------------------------------

                    nArchivoNbch.CodigServicio = FuncUtiles.CerosAIzq(cod_servicio_nbch, 15, "0", True)
                    nArchivoNbch.TipoDoc = "96"
                    ' The document number is padded to at least 15 digits; PadLeft never cuts a
                    ' longer value.
                    nArchivoNbch.NroDoc = s.Entidad.nro_documento.ToString.PadLeft(15, "0"c)
                    ' The cleaned CUIL is padded to at least 11 digits.
                    nArchivoNbch.Cuil = s.Entidad.LimpiarCuitODni(s.Entidad.cuil).ToString.PadLeft(11, "0"c)
                    ' Commas are removed from the name, which is then upper-cased, trimmed and cut
                    ' or padded to exactly 30 characters.
                    Dim tmpNombre As String = s.Entidad.AyN.Replace(",", "").ToUpper.Trim.PadRight(30, " ").Substring(0, 30)
                    nArchivoNbch.NombreCliente = tmpNombre
                    ' The CBU is padded on the right with zeros, then cut to 22 characters.
                    nArchivoNbch.CBU = s.EntidadCuenta.cbu.Trim.PadRight(22, "0").Substring(0, 22)
                    ' The entity id, padded to 22 digits, identifies the client.
                    nArchivoNbch.IdCliente = s.Entidad.id.ToString.PadLeft(22, "0"c)
                    contadorReg += 1
                    Dim tmpNum As String = "SERVICIOS"
                    nArchivoNbch.NombreServicio = tmpNum.Trim.PadRight(10).Substring(0, 10)
                    nArchivoNbch.NumReg = contadorReg.ToString.PadLeft(6, "0"c)
                    ' The debit reference is the due date as yyMMdd followed by the entity id in 9
                    ' digits, so it fills the 15 characters.
                    nArchivoNbch.RefDebito = FuncUtiles.CerosAIzq(vencimiento.ToString("yyMMdd") & s.Entidad.id.ToString.PadLeft(9, "0"c), 15, "0", True)
                    nArchivoNbch.Fecha1Vto = vencimiento.ToString("yyyyMMdd")
                    nArchivoNbch.Imp1Vto = Math.Round((s.importe * 100D), 0).ToString.PadLeft(10, "0"c)
                    ' The second due date is 20 days after the first and carries the same amount.
                    nArchivoNbch.Fecha2Vto = vencimiento.AddDays(20).ToString("yyyyMMdd")
                    nArchivoNbch.Imp2Vto = nArchivoNbch.Imp1Vto

                    ' Armar linea final
                    Dim tmpStr As String = "2"
                    tmpStr &= nArchivoNbch.NumReg
                    tmpStr &= nArchivoNbch.NombreServicio
                    tmpStr &= nArchivoNbch.CodigServicio
                    tmpStr &= nArchivoNbch.TipoDoc
                    tmpStr &= nArchivoNbch.NroDoc
                    tmpStr &= nArchivoNbch.Cuil
                    tmpStr &= nArchivoNbch.NombreCliente
                    tmpStr &= nArchivoNbch.CBU
                    tmpStr &= nArchivoNbch.IdCliente
                    tmpStr &= nArchivoNbch.Accion
                    tmpStr &= nArchivoNbch.RefDebito
                    tmpStr &= nArchivoNbch.Fecha1Vto
                    tmpStr &= nArchivoNbch.Imp1Vto
                    tmpStr &= nArchivoNbch.Fecha2Vto
                    tmpStr &= nArchivoNbch.Imp2Vto
                    ' Fourteen zeros fill the end of the line:
                    ' 1+6+10+15+2+15+11+30+22+22+1+15+8+10+8+10+14 = 200.
                    tmpStr &= FuncUtiles.CerosAIzq("0", 14, "0", True)

                    My.Computer.FileSystem.WriteAllText(sf.FileName, tmpStr & Environment.NewLine, True, System.Text.Encoding.ASCII)

                    contador += 1
                    ' Each socio's amount is rounded to cents before it is added, so the trailer
                    ' matches the amounts written on the lines.
                    sumTotal += Math.Round(s.importe, 2)
                    ' -----------------------------------------------------------
                    ' FIN DE USUARIO
                    ' -----------------------------------------------------------

                    pgb.Value += 1
                    lbl.Text = "Generando Archivo: " & Math.Round((pgb.Value * 100) / pgb.Maximum, 0) & "%"
                    Application.DoEvents()
                Next

                bloqueo.Close()


                ' --- Resumen de archivo ---------------------------------------
                Dim sumTotalStr As String = Math.Round((sumTotal * 100D), 0).ToString().PadLeft(12, "0"c)
                ' The trailer holds the line count in 6 digits and the total in cents in 12
                ' digits, written twice, once for each due date, plus 169 zeros. Like the DA
                ' summary, it is written without a trailing new line.
                Dim linea2 As String = "3" + contador.ToString.PadLeft(6, "0"c) + sumTotalStr + sumTotalStr + CerosAIzq("0", 169, "0", True)
                My.Computer.FileSystem.WriteAllText(sf.FileName, linea2, True, System.Text.Encoding.ASCII)
                ' --- End Resumen de archivo -----------------------------------
                MessageBox.Show(String.Format("Archivo NBCH DD{0}Registros: {1}{2}Importe total: {3}", vbCrLf, contador, vbCrLf, String.Format("{0:c}", sumTotal)), "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Returns the number of detail lines written. Cancel and handled exceptions return
                ' 0.
                Return contador
            End If

            ' Liberar recursos
            sf = Nothing
        Catch ex As Exception
            bloqueo.Close()
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return 0
    End Function


    Public Enum VersionNBCHDA
        VersionI = 1
        VersionII = 2
    End Enum

    ' Clase de archivo de respuesta del banco
    Public Class ArchivoRespBco
        Public Property CuentaConvenio As String = ""
        Public Property CuentaCredito As String = ""
        Public Property NombreArchivo As String
        Public Property DescripcionConvenio As String = ""
        Public Property Cbu As String = ""
        Public Property CodigoConfirmacion As String = ""
        Public Property DescripcionConfirmacion As String = ""
        ''' <summary>
        ''' Holds "SI" or "NO" as text. ProcesarRptaBco posts only "SI" records, and the comparison
        ''' is case-insensitive under Option Compare Text.
        ''' </summary>
        Public Property Confirmado As String = "NO"
        ''' <summary>
        ''' Nothing for a Date is its minimum value, which stays in place when a direct-debit row
        ''' fails before FechaRendicion is set.
        ''' </summary>
        Public Property FechaRendicion As Date = Nothing
        Public Property ErrorEntidad As String = ""
        Public Property Importe As Decimal = 0
        Public Property EsUnaReversion As Boolean = False

        Private _Entidad As entidad
        Public Property Entidad As entidad
            Get
                ' The getter creates a blank entidad on first access, so callers never get
                ' Nothing. Reading Entidad on an unmatched record attaches a blank entity to it.
                If _Entidad Is Nothing Then _Entidad = New entidad
                Return _Entidad
            End Get
            Set(value As entidad)
                _Entidad = value
            End Set
        End Property
        Private _Factura As factura
        Public Property Factura As factura
            Get
                If _Factura Is Nothing Then _Factura = New factura
                Return _Factura
            End Get
            Set(value As factura)
                _Factura = value
            End Set
        End Property

        Public ReadOnly Property vAyN As String
            Get
                ' These read the backing field directly, so they give "" for an unmatched record
                ' and, unlike the Entidad getter, never create an entity.
                Return If(_Entidad Is Nothing, "", _Entidad.AyN)
            End Get
        End Property
        Public ReadOnly Property vNDoc As String
            Get
                Return If(_Entidad Is Nothing, "", _Entidad.nro_documento)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Member names are turned into text for the file name and dialog title of ArchNBCHDA.
    ''' </summary>
    Public Enum CategoriaNBCH
        ACTIVO_PR
        ACTIVO_AP
        PASIVO
        SC
    End Enum

    ''' <summary>
    ''' One row of the debit file to be generated. hasError rows are skipped by both writers, and
    ''' estado and detail hold the result of the document and account checks.
    ''' </summary>
    Public Class ConvenioSocio
        Public Property documento As String
        Public Property asociado As String
        Public Property importe As Decimal
        Public Property cbu As String
        Public Property estado As String
        Public Property detalle As String
        Public Property Entidad As entidad
        Public Property EntidadCuenta As entidad_cuenta
        Public Property LibroDiario As libro_diario
        Public Property hasError As Boolean
    End Class

    ''' <summary>
    ''' Default values sized to their field widths in the DA file. ArchNBCHDA overwrites some of
    ''' them for detail lines and others for the summary line.
    ''' </summary>
    Public Class ArchivoNBCH
        Public Property Convenio As String = "000081"
        Public Property Producto As String = "RC"
        Public Property Tipo_Cta_Des As String = "AC"
        Public Property Suc_Des As String = CerosAIzq("0", 5, "0", True)
        Public Property Cta_Des As String = CerosAIzq("0", 11, "0", True)
        Public Property Forma_Rec As String = "AP"
        Public Property Tipo_Rec As String = "000313"   '311 en el caso de la SC y el 313 para los asociados
        Public Property NPoliza As String = CerosAIzq("0", 7, "0", True)
        Public Property Periodo As String = CerosAIzq("0", 6, "0", True)
        Public Property Moneda As String = "001"    'La moneda debe estar expresada bajo la Norma Internacional ISO 4217
        Public Property NDoc As String = CerosAIzq("0", 15, "0", True)
        Public Property Tipo_Mov_D As String = "001"
        Public Property Tipo_Mov_T As String = "999"
        Public Property Importe As String = CerosAIzq("0", 15, "0", True)
    End Class

    ''' <summary>
    ''' Default values sized to the field widths of the DD file. ArchNBCHDD creates a new instance
    ''' for every detail line, so values from one socio never carry over to the next.
    ''' </summary>
    Public Class ArchivoNBCHDD
        Public Property CodReg As String = "1"
        Public Property CuitEmpresa As String = CerosAIzq("0", 11, "0", True)
        Public Property NombreEmpresa As String = "".PadRight(16)
        Public Property Periodo As String = CerosAIzq("0", 6, "0", True)
        Public Property NroArchivo As String = "01"
        Public Property NumReg As String = CerosAIzq("0", 6, "0", True)
        Public Property NombreServicio As String = "".PadRight(10)
        Public Property CodigServicio As String = CerosAIzq("0", 15, "0", True)
        Public Property TipoDoc As String = "96"
        Public Property NroDoc As String = CerosAIzq("0", 15, "0", True)
        Public Property Cuil As String = CerosAIzq("0", 11, "0", True)
        Public Property NombreCliente As String = "".PadRight(30)
        Public Property CBU As String = CerosAIzq("0", 22, "0", True)
        Public Property IdCliente As String = CerosAIzq("0", 22, "0", True)
        Public Property Accion As String = "A"
        Public Property RefDebito As String = CerosAIzq("0", 15, "0", True)
        Public Property Fecha1Vto As String = CerosAIzq("0", 8, "0", True)
        Public Property Imp1Vto As String = CerosAIzq("0", 10, "0", True)
        Public Property Fecha2Vto As String = CerosAIzq("0", 8, "0", True)
        Public Property Imp2Vto As String = CerosAIzq("0", 10, "0", True)
    End Class

End Class
