Option Compare Text

Imports modEntities
Imports MySql.Data.MySqlClient
Imports System.IO
Imports modFunciones
Imports System.Data.OleDb
Imports System.Globalization

Public Class ClConvenios
    Inherits modEntities.ClsMain

    Public lstArchivoRespBco As List(Of ArchivoRespBco)

    Public Sub New()
        MyBase.New()
        lstArchivoRespBco = New List(Of ArchivoRespBco)
    End Sub

    ''' <summary>
    ''' Each call replaces lstArchivoRespBco, so rows from an earlier import are lost. Excel files
    ''' go through the direct-debit reader, and text files are read line by line.
    ''' </summary>
    Public Sub ImportarArchivo(Optional esDebitoDirecto As Boolean = False)
        'Por cada convenio cargo una lista con cada linea del archivo excel para importar el archivo
        lstArchivoRespBco = New List(Of ArchivoRespBco)
        Dim op As New OpenFileDialog
        With op
            .Title = "Seleccionar Archivo NBCH"

            If esDebitoDirecto Then
                .Filter = "Archivos Excel|*.xls;*.xlsx|Todos los archivos|*.*" 'Conserva el '|' como delimitador
            Else
                .Filter = "Archivos de texto|*.txt|Todos los archivos|*.*" 'Conserva el '|' como delimitador
            End If

            .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

            If .ShowDialog = DialogResult.OK Then
                Dim Archivo As String = .FileName

                If esDebitoDirecto Then
                    Dim dsRend As DataSet = CargarExcel(Archivo, "Sheet1")
                    ' The ACE read on "Sheet1" is tried first. If it fails to open or fill, Jet is
                    ' tried on the first sheet of the workbook.
                    If dsRend Is Nothing Then dsRend = CargarExcelConJet(Archivo, "")

                    If dsRend Is Nothing OrElse dsRend.Tables.Count = 0 Then
                        MessageBox.Show(
                                        String.Format("No se pudo leer el archivo {0}. Verifique el formato.", Archivo),
                                        "Error",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Error
                                        )
                        Return
                    End If

                    ImportarArchivoNBCH_DD(dsRend.Tables(0), Archivo)
                Else
                    ' Encoding.Default is the system ANSI code page, not UTF-8.
                    Using fs As New StreamReader(Archivo, System.Text.Encoding.Default)
                    Dim Linea As String = fs.ReadLine

                    Do Until Linea Is Nothing
                        ' Lines of one character or less are skipped. Any longer line must reach
                        ' at least character 122 when it is a detail record, or Substring throws.
                        If Linea.Length > 1 Then
                            ImportarArchivoNbch(Linea, True, Archivo)
                        End If

                        Linea = fs.ReadLine
                    Loop

                    fs.Dispose()
                    End Using
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads the direct-debit settlement sheet. It needs the columns NUM_DNI, CUIT_DNI, CBU,
    ''' MOTIVO_RE, IMP_COMP and IMP_RECH. Each row matches on DNI first and falls back to CUIT.
    ''' </summary>
    Private Sub ImportarArchivoNBCH_DD(T As DataTable, archivoNombre As String)
        'El tema es que para NBCH_DD se tiene que deserealizar PRIMERO el DNI y si no se encuentra q busque por CUIL
        'Cargo esta variable para guardar las entidades que no se encuentran
        Dim archivoErrorEntidades As String = $"Errores_NBCH_DD_{FechaHoy.ToString("dd-MM-yyyy")}.txt"
        ' The error file is named after today's date and written in append mode. Repeated imports
        ' on the same day pile up in the same file.
        Dim pathArchivoError As String = My.Computer.FileSystem.SpecialDirectories.Desktop & "/" & archivoErrorEntidades
        Dim huboErrores As Boolean = False

        Dim frm As New Form
        Dim pb As New ProgressBar
        Dim lblProgreso As New Label

        frm = FuncUtiles.FormularioProgreso(pb, lblProgreso)
        pb.Maximum = T.Rows.Count
        frm.Show()

        For Each row As DataRow In T.Rows
            'Siempre avanzo la barra
            pb.Value += 1
            ' The bar advances before any Continue For, so it always reaches its maximum.
            lblProgreso.Text = "Cargando: " & pb.Value & " de " & pb.Maximum
            Application.DoEvents()

            Dim Art As New ArchivoRespBco()

            Try
                With Art
                    .NombreArchivo = archivoNombre
                    .FechaRendicion = FechaHoy

                    ' Normalizo lo que vino del Excel
                    Dim docDni As String = ParseStringSafe(row("NUM_DNI")).TrimStart("0"c)
                    Dim docCuit As String = ParseStringSafe(row("CUIT_DNI")).TrimStart("0"c)

                    Dim Ent As New entidad
                    Dim condicionDebug As String = ""

                    ' 1) Si hay DNI lo uso primero
                    If Not String.IsNullOrEmpty(docDni) Then
                        Dim n As Integer
                        ' Integer.TryParse rejects values above Int32.MaxValue, so any number
                        ' longer than ten digits is not used as a DNI.
                        If Integer.TryParse(docDni, n) AndAlso n > 0 Then
                            ' Tu método trata el parámetro como CUIT/CUIL pero en realidad si le mando el número entero del DNI funciona
                            Ent = entidad.FillByCUIDNI(n, False)
                            condicionDebug = $"NUM_DNI={row("NUM_DNI")}"
                        End If
                    End If

                    ' 2) Si no se encontró por DNI, intento por CUIT
                    If (Ent Is Nothing OrElse Ent.id = 0) AndAlso Not String.IsNullOrEmpty(docCuit) Then
                        Dim numericCuit As Integer
                        Dim numericInScope As String = docCuit

                        ' A full 11-digit CUIT is cut to its 8 middle DNI digits. For example,
                        ' 20123456783 becomes 12345678. Values of other lengths are tried as they
                        ' are.
                        If numericInScope.Length = 11 Then
                            numericInScope = numericInScope.Substring(2, 8) 'Por si me pasan el cuit entero extrae solo los 8 digitos del DNI que es la forma en que funciona el metodo de busqueda por ahora
                        End If

                        If Integer.TryParse(numericInScope, numericCuit) AndAlso numericCuit > 0 Then
                            Ent = entidad.FillByCUIDNI(numericCuit, False)
                            condicionDebug = $"CUIT_DNI={row("CUIT_DNI")}"
                        End If
                    End If

                    ' 3) Si igualmente no la encuentro, registro error y salto al siguiente
                    If Ent Is Nothing OrElse Ent.id = 0 Then
                        ' A row whose client cannot be found is stored here, marked with an error.
                        ' Continue For skips the Add at the end of the loop, so the row is still
                        ' added only once.
                        .ErrorEntidad = "SI"
                        .Confirmado = "NO"
                        .DescripcionConfirmacion = $"No se encontró cliente con NUM_DNI={row("NUM_DNI")} / CUIT_DNI={row("CUIT_DNI")}"
                        My.Computer.FileSystem.WriteAllText(pathArchivoError, .DescripcionConfirmacion & vbNewLine & vbNewLine, True)
                        huboErrores = True
                        lstArchivoRespBco.Add(Art)
                        Continue For
                    End If

                    .Entidad = Ent
                    .Cbu = ParseStringSafe(row("CBU")) ' lo asigno pero no lo voy totalmente a utilizar excepto si se rechazó, si se paga le tomo el cbu que tiene la entidad
                    Dim motivoRechazo As String = ParseStringSafe(row("MOTIVO_RE"))

                    ' An empty MOTIVO_RE means the debit was paid and IMP_COMP is the amount.
                    ' Otherwise IMP_RECH is used and the row is rejected.
                    If String.IsNullOrEmpty(motivoRechazo) Then
                        'Si no hay motivo de rechazo toma el importe del comprobante
                        .Importe = ParseDecimalSafe(row("IMP_COMP"))
                        .Confirmado = "SI"
                        .DescripcionConfirmacion = ""
                    Else
                        'Si hay motivo de rechazo toma la columna de importe rechazado
                        .Importe = ParseDecimalSafe(row("IMP_RECH"))
                        .Confirmado = "NO"
                        .CodigoConfirmacion = motivoRechazo

                        'Traducir el motivo de rechazo con un diccionario
                        .DescripcionConfirmacion = GetDescripcionRechazoNBCH_DD(motivoRechazo)
                    End If

                End With
            Catch ex As Exception
                Art.ErrorEntidad = "SI"
                Art.Confirmado = "NO"
                ' Any failure on a row marks that row as an error and is logged. The row is still
                ' added below, so the import carries on with the next row.
                Art.DescripcionConfirmacion = $"Error inesperado procesando NUM_DNI={row("NUM_DNI")} / CUIT_DNI={row("CUIT_DNI")}: {ex.Message}"
                My.Computer.FileSystem.WriteAllText(pathArchivoError, Art.DescripcionConfirmacion & vbNewLine & vbNewLine, True)
                huboErrores = True
            End Try

            lstArchivoRespBco.Add(Art)
        Next

        frm.Close()

        If huboErrores Then
            MessageBox.Show(
            $"Se encontraron errores durante la importación. Revisá el archivo con el detalle en el escritorio:{vbNewLine}{vbNewLine}{archivoErrorEntidades}",
            "Importación con errores",
            MessageBoxButtons.OK,
            MessageBoxIcon.Warning
        )
        End If
    End Sub

    ''' <summary>
    ''' Rejection codes are matched without regard to case. Callers only pass a code that is not
    ''' empty.
    ''' </summary>
    Private Function GetDescripcionRechazoNBCH_DD(codigo As String) As String
        ' Podés meter más códigos según documentación Interbanking/NBCH
        Select Case codigo.ToUpper()
            Case "R02" : Return "Cta Cerrada p/Orden judicial"
            Case "R03" : Return "Cuenta Inexistente"
            Case "R04" : Return "Numero de Cuenta Invalido"
            Case "R07" : Return "Solicitud de la Enti. origin."
            Case "R08" : Return "Orden de no pagar"
            Case "R09" : Return "Dia no Laborable"
            Case "R10" : Return "Falta de Fondos"
            Case "R13" : Return "Suc/Entid/Destino Inexistente"
            Case "R14" : Return "Id. Cliente en Empr. Erronea"
            Case "R15" : Return "Baja de Servicios"
            Case "R17" : Return "Error de Formato"
            Case "R18" : Return "Fecha de Compensacion Erronea"
            Case "R19" : Return "Importe Erroneo"
            Case "R20" : Return "Mon Distinta a la Cta de Deb."
            Case "R23" : Return "Sucursal no Habilitada"
            Case "R24" : Return "Transaccion Duplicada"
            Case "R25" : Return "Error en Registro Adicional"
            Case "R26" : Return "Error en campo Mandatario"
            Case "R27" : Return "Error en Contador de Registro"
            Case "R28" : Return "Rechazo 1º vencimiento"
            Case "R29" : Return "Reversion ya efectuada"
            Case "R31" : Return "Vuelta Atras de Camara"
            Case "R34" : Return "Cliente no Adherido"
            Case "R75" : Return "Fecha invalida"
            Case "R76" : Return "Err. FLD11 de CAB de lote"
            Case "R77" : Return "Error en FLD 4 Reg.Individual"
            Case "R78" : Return "Error en FLD 5 Reg. Individual"
            Case "R79" : Return "Error en FLD 7 Reg. Individual"
            Case "R80" : Return "Err. FLD3 del Reg. adicional"
            Case "R86" : Return "Id. de la Empresa Erronea"
            Case "R87" : Return "Error en FLD 9 de R.I. 1º byte"
            Case "R88" : Return "Error FLD 2 de Reg.Individual"
            Case "R89" : Return "Error en Trans. no monetarias"
            Case "R90" : Return "Trns. no corresp. no existe Or"
            Case "R91" : Return "Cod. Ent.Incomp.c/mon.Transac."
            Case "R93" : Return "Dia no laborable"
            Case "R95" : Return "Revers. Rcptor. Fuera termino"
            ' An unknown code is returned unchanged, so the user still sees something.
            Case Else : Return codigo ' Lo devuelvo directamente si no es conocido
        End Select
    End Function

    ' Helpers para tipos
    Private Shared Function ParseStringSafe(ByVal value As Object) As String
        ' Null and DBNull both become an empty string. Any other value is trimmed.
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value.ToString().Trim()
    End Function

    Private Shared Function ParseDecimalSafe(ByVal value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        If TypeOf value Is Decimal Then Return CDec(value)
        If TypeOf value Is Double Then Return CDec(CDbl(value))
        If TypeOf value Is Single Then Return CDec(CSng(value))
        If TypeOf value Is Long Then Return CDec(CLng(value))
        If TypeOf value Is Integer Then Return CDec(CInt(value))

        Dim s As String = value.ToString().Trim()

        If String.IsNullOrEmpty(s) Then Return 0D

        ' Intento parsear tanto invariante como cultural
        Dim result As Decimal
        ' A text with a dot and no comma skips the current culture, so the dot is read as the
        ' decimal point. Otherwise the current culture is tried first and wins whenever it parses.
        ' The invariant culture is only a fallback. A text that neither culture can parse gives 0.
        If (s.Contains(",") OrElse Not s.Contains(".")) AndAlso Decimal.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, result) Then
            Return result
        End If

        If Decimal.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, result) Then
            Return result
        End If

        Return 0D
    End Function

    Private Shared Function CargarExcel(archivo As String, Optional Sheet As String = "Sheet1") As DataSet
        'Creo un dataset para que me guarde el contenido del libro de Excel
        Dim dsRend As DataSet

        'Creo una conexion OLE para poder leer los datos del archivo (¡El archivo no se debe encontrar ABIERTO!)
        Dim Conn As New OleDbConnection
        With Conn
            ' HDR=YES makes the first row the column names, which is what lets rows be read by
            ' column name.
            .ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" &
                                "Data Source=" & archivo & ";" &
                                "Extended Properties=""" & If(Path.GetExtension(archivo) = ".xlsx", "Excel 12.0 Xml", "Excel 8.0") & ";HDR=YES"";"
            Try
                .Open()
            Catch ex As Exception
                ' An open failure returns Nothing, for instance when the file is open elsewhere or
                ' ACE is not installed. The caller then tries Jet.
                Return Nothing
            End Try
        End With

        Dim cmd As New OleDbCommand
        With cmd
            .Connection = Conn
            .CommandType = CommandType.Text
            .CommandText = "SELECT * FROM [" & Sheet & "$]"
        End With

        'Creo el objeto DataAdapter que se encargara de leer los datos del dataset
        Dim Adp As New OleDbDataAdapter(cmd)

        'Creo el objeto DataSet que almacenara los datos
        Dim ds As New DataSet

        'Lleno el dataset con los datos
        Try
            Adp.Fill(ds)
            dsRend = ds
        Catch ex As Exception
            dsRend = Nothing
        Finally
            Conn.Dispose()
        End Try

        'Retorno el dataset
        Return dsRend
    End Function


    ''' <summary>
    ''' IMEX=1 reads columns of mixed type as text. The Jet provider only reads the older .xls
    ''' format.
    ''' </summary>
    Private Shared Function CargarExcelConJet(archivo As String, Optional Sheet As String = "") As DataSet
        Dim connectionString As String =
            "Provider=Microsoft.Jet.OLEDB.4.0;" &
            "Data Source=" & archivo & ";" &
            "Extended Properties=""Excel 8.0;HDR=YES;IMEX=1"""

        Using conn As New OleDbConnection(connectionString)
            Try
                conn.Open()

                Dim sheetName As String
                If String.IsNullOrEmpty(Sheet) Then
                    ' Por si no me pasan el nombre de la hoja agarro la primera , no siempre se llama Sheet1
                    Dim schemaTable As DataTable = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
                    ' The schema table's TABLE_NAME already ends in "$". A workbook with no sheets
                    ' throws here, and the Catch returns Nothing.
                    sheetName = schemaTable.Rows(0)("TABLE_NAME").ToString()
                Else
                    ' A sheet name given by the caller needs the "$" suffix to address the sheet.
                    sheetName = Sheet & "$"
                End If

                Dim cmd As New OleDbCommand("SELECT * FROM [" & sheetName & "]", conn)
                Dim da As New OleDbDataAdapter(cmd)
                Dim ds As New DataSet
                da.Fill(ds)
                Return ds
            Catch ex As Exception
                Return Nothing
            Finally
                conn.Close()
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Parses one fixed-width settlement line. It returns True only when a detail record matched a
    ''' client and was added to the list.
    ''' </summary>
    Private Function ImportarArchivoNbch(Linea As String, nbch As Boolean, archivoNombre As String) As Boolean
        Dim Art As New ArchivoRespBco
        ' The layout is fixed-width. The record type is in characters 95 to 97 and leading zeros
        ' are stripped, so "001" and "002" become "1" and "2". Every other type is ignored.
        Dim TipoReg As String = Linea.Substring(95, 3)

        TipoReg = TipoReg.TrimStart("0")
        TipoReg = TipoReg.Trim()


        If TipoReg = "1" Or TipoReg = "2" Then 'NBCH se refiere a los regitros detalle con "0001"
            With Art
                .NombreArchivo = archivoNombre

                ' Characters 80 to 94 hold the document number, converted implicitly to Long. A
                ' non-numeric value throws, and the exception is not caught here.
                Dim dni As Long = Linea.Substring(80, 15)
                Dim idEnt As Integer

                ' An 11-digit CUIT keeps only its middle 8 digits. For example, 20123456783
                ' becomes 12345678. Shorter numbers are used as they are. Longer ones leave idEnt
                ' at 0.
                If dni.ToString.Length = 11 Then
                    idEnt = dni.ToString.Substring(2, 8)
                ElseIf dni.ToString.Length < 11 Then
                    idEnt = dni
                End If

                Dim lstEnt As List(Of entidad) = entidad.FillListByFilter(ClsVariablesSesion.Instancia.getConn, "", "", idEnt, "", "TODOS", False, "")
                If lstEnt.Count > 0 Then
                    .Entidad = lstEnt.First

                    ' Characters 98 to 112 are the amount in cents. For example, "000000000012345"
                    ' becomes 123.45.
                    .Importe = Linea.Substring(98, 15) 'Las 2 últimas son decimales
                    .Importe = .Importe / 100
                    .Cbu = ""
                    .CodigoConfirmacion = Linea.Substring(121, 1)

                    If Linea.Length > 152 Then
                        .DescripcionConfirmacion = Linea.Substring(122, 30)
                    Else
                        .DescripcionConfirmacion = Linea.Substring(122)
                    End If

                    ' The settlement date sits in characters 113 to 120 as yyyyMMdd. The status
                    ' code is at character 121, and the description runs from 122 for at most 30
                    ' characters.
                    .FechaRendicion = DateSerial(CInt(Linea.Substring(113, 4)), CInt(Linea.Substring(117, 2)), CInt(Linea.Substring(119, 2)))
                    ' Only status code P counts as paid.
                    .Confirmado = If(.CodigoConfirmacion = "P", "SI", "NO")

                    lstArchivoRespBco.Add(Art)

                    Return True
                Else
                    Art.ErrorEntidad = "SI"
                    Dim archivoErrorImportacion As String = "ErrorImportacion_NBCH_" & FechaHoy.Date.ToString.Replace("/", "-").Replace(":", "") & ".txt"
                    My.Computer.FileSystem.WriteAllText(My.Computer.FileSystem.SpecialDirectories.Desktop & "/" & archivoErrorImportacion, "No se encontro DNI Nº: " & idEnt.ToString & ControlChars.NewLine & Linea & ControlChars.NewLine & ControlChars.NewLine, True)
                    Return False
                End If
            End With
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Posts every confirmed settlement row as a single journal entry under one process dated at
    ''' the due date. It uses the caller's connection and transaction.
    ''' </summary>
    Public Sub ProcesarRptaBco(Vencimiento As Date)
        Dim cta As Integer = Parametro.GetValor("CTA_CREDITO_NBCH", "", "CUENTA CREDITO BANCO NUEVO BANCO DEL CHACO PARA LA RENDICION")

        'Crear el Cobro del Convenio
        Dim Proc As New proceso("LIQUIDACION BANCARIA NBCH", "", Date.MinValue, "")
        Proc.fecha_operacion = Vencimiento
        ' The process is inserted first because every journal line below copies its id.
        Proc.Insert(getConn, gettrn)

        Dim lstLib_Dia As New List(Of libro_diario)
        Dim LibDia As libro_diario

        Dim lst As New Form
        Dim pb As New ProgressBar
        Dim lbl As New Label
        ' Only rows marked SI are posted. Rejected rows and rows with no matching client are never
        ' posted.
        Dim lstNbchRegOK As List(Of ArchivoRespBco) = lstArchivoRespBco.Where(Function(x) x.Confirmado = "SI").ToList
        pb.Maximum = lstNbchRegOK.Count

        lst = FuncUtiles.FormularioProgreso(pb, lbl)

        lst.Show()

        For Each item As ArchivoRespBco In lstNbchRegOK
            pb.Value += 1
            lbl.Text = "Procesando: " & pb.Value & " de " & pb.Maximum
            Application.DoEvents()

            Dim ArgImporteNBCH As Decimal = item.Importe
            ' The open instalments are re-read for each paid row. Lines already built in this run
            ' are not yet in the database, so their credits are subtracted below.
            Dim lstLibDiaClienteOrden As List(Of libro_diario) = libro_diario.FillListByCuotasCliente(ClsVariablesSesion.Instancia.getConn, item.Entidad.id, Nothing, False, "", ClsEnumerados.Instancia.lst_Sucursal, Nothing, Nothing, Nothing, 0, False, True)
            ' Only instalments with a positive pending amount take part in the allocation.
            Dim lstLibDiaClienteSaldo As List(Of libro_diario) = lstLibDiaClienteOrden.FindAll(Function(x) x.v_Importe > 0)

            If lstLibDiaClienteSaldo.Count > 0 Then
                'Asignar primero el importe a las cuotas pues son entregas de efectivo contra recibo y deben cobrarse antes
                For Each LibDiaClieSaldoDeu As libro_diario In lstLibDiaClienteSaldo
                    Dim saldoCuota As Decimal = LibDiaClieSaldoDeu.v_Importe - lstLib_Dia.Where(Function(x) x.entidad_id = LibDiaClieSaldoDeu.entidad_id AndAlso x.cuenta_id = LibDiaClieSaldoDeu.cuenta_id AndAlso x.comprobante = LibDiaClieSaldoDeu.comprobante AndAlso x.cuota = LibDiaClieSaldoDeu.cuota).Sum(Function(x) x.haber)
                    If ArgImporteNBCH > 0 AndAlso saldoCuota > 0 Then 'Si ImporteNBCH=0 es pq no hay más importes disponibles -> No hay que generar saldo a favor
                        LibDia = New libro_diario
                        With LibDia
                            .proceso_id = Proc.id
                            .cuenta_id = LibDiaClieSaldoDeu.cuenta_id
                            .debe = 0
                            ' Open instalments are paid greedily in the order the query returns
                            ' them. For example, 150 against instalments of 100 and 80 gives
                            ' credits of 100 and 50, and nothing is left over.
                            If ArgImporteNBCH >= saldoCuota Then
                                .haber = saldoCuota 'La cuota se cancela YA
                                ArgImporteNBCH = ArgImporteNBCH - saldoCuota
                            Else
                                .haber = ArgImporteNBCH 'Genero una cancelación parcial de la cuota a la que le resto todo lo que me quede y pongo ArgImporteNBCH=0 para que no siga
                                ArgImporteNBCH = 0
                            End If
                            .entidad_id = LibDiaClieSaldoDeu.entidad_id
                            .vencimiento = LibDiaClieSaldoDeu.vencimiento
                            .comprobante = LibDiaClieSaldoDeu.comprobante
                            .cuota = LibDiaClieSaldoDeu.cuota
                            .cuotas = LibDiaClieSaldoDeu.cuotas
                            .moneda_id = LibDiaClieSaldoDeu.moneda_id
                            .sucursal_id = LibDiaClieSaldoDeu.sucursal_id
                            .conciliado = LibDiaClieSaldoDeu.conciliado
                        End With
                        lstLib_Dia.Add(LibDia)
                    End If
                Next
                ' Money left after every open instalment is covered becomes credit. For example,
                ' 250 against 100 and 80 leaves 70.
                If ArgImporteNBCH > 0 Then
                    GeneraSaldoFavor(lstLib_Dia, Proc, item.Entidad, ArgImporteNBCH, Vencimiento)
                End If
            Else
                ' With no open instalment the whole paid amount goes to credit.
                GeneraSaldoFavor(lstLib_Dia, Proc, item.Entidad, ArgImporteNBCH, Vencimiento)
            End If
        Next

        'Total Pesos del Archivo de Interbanking
        Dim ImporteTotal As Decimal = lstLib_Dia.Sum(Function(x) x.haber)
        'Pongo el total de lo cobrado en la cta credito del convenio
        LibDia = New libro_diario
        ' The counter-entry debits the bank credit account with the sum of every credit built
        ' above. This keeps the entry balanced, so it must be added after the loop has finished.
        With LibDia
            .proceso_id = Proc.id
            .cuenta_id = cta
            .debe = ImporteTotal
            .haber = 0
            .entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id
            .vencimiento = Vencimiento
            .moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .conciliado = True
        End With
        lstLib_Dia.Add(LibDia)

        'Crear el Libro Diario
        libro_diario.AsientoContable(lstLib_Dia, getConn, gettrn)
        lst.Close()
        'Próxima operación: Pedir Recibo
    End Sub

    ''' <summary>
    ''' Adds a credit line for the client on the current-account payment method's account. The
    ''' amount is posted as given, even when it is zero.
    ''' </summary>
    Private Sub GeneraSaldoFavor(lstDiario As List(Of libro_diario), Proc As proceso, Entidad As entidad, Importe As Decimal, Vencimiento As Date)
        Dim LibDia As libro_diario = New libro_diario
        With LibDia
            .proceso_id = Proc.id
            ' First throws if no payment method type contains "CTA CTE".
            .cuenta_id = ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.tipo.Contains("CTA CTE")).First.cuenta_id
            .debe = 0
            .haber = Importe
            .entidad_id = Entidad.id
            .vencimiento = Vencimiento
            .moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .conciliado = True
        End With
        lstDiario.Add(LibDia)
    End Sub

#Region "Archivo NBCH DA"
    ''' <summary>
    ''' Devuelve los socios con deuda en base al tipo de Convenio (Nbch/Debito directo) en la fecha indicada, y si tienen o no cuenta NBCH
    ''' </summary>
    ''' <param name="vencimiento">Fecha de hasta la cual se busca deuda</param>
    ''' <returns>Lista con los socios con deuda y si tienen o no la cuenta NBCH</returns>
    Public Function BuscarSociosConDeuda(vencimiento As Date, tipoConvenio As String) As List(Of ConvenioSocio)
        'Obtengo las cuentas de Convenio y de Convenio Débito Directo
        Dim lstFP As List(Of forma_pago) = ClsEnumerados.Instancia.Formas_Pago.FindAll(Function(x) x.aplicable.ToUpper.Contains("CLIENTE") AndAlso x.tipo = "CTA CTE")
        ' The parent accounts of every client current-account payment method are searched.
        ' Distinct keeps a shared parent from being queried twice.
        Dim lstIdsCuentasCtaCte As List(Of Integer) = lstFP.Select(Function(x) x.Cuenta.madre_id).Distinct.ToList

        'Traigo todos los cobros en cta cte que superen el vencimiento indicado
        Dim lstLibroDiarioCtaCte As List(Of libro_diario) = libro_diario.FillListDevengamientoIntereses(getConn, lstIdsCuentasCtaCte, Nothing, vencimiento, 0, 0, Nothing, Nothing, Nothing, False, Nothing)

        'Por cada socio traigo lo que me deben y el estado del mismo, si tiene o no cuenta NBCH
        Dim lstEntidadesIds As List(Of Integer) = lstLibroDiarioCtaCte.Select(Function(x) x.entidad_id).Distinct.ToList
        Dim DtoEntidad As List(Of entidad) = entidad.FillListByEntidadIds(lstEntidadesIds, getConn)

        Dim lstConvenioSocios As New List(Of ConvenioSocio)
        ' One ConvenioSocio is built per journal row returned, not per client.
        For Each item As libro_diario In lstLibroDiarioCtaCte
            Dim entidadLd As entidad = DtoEntidad.Find(Function(e) e.id = item.entidad_id)
            item.Entidad = entidadLd
            Dim estado As String = ""
            Dim detalle As String = ""
            Dim cbuNBCH As String = ""
            Dim entidadCuenta As New entidad_cuenta ' NUEVO: esto va a guardar la cuenta NBCH (por ahora solo esa)
            ' NUEVO: esto actúa como flag general de validez del asociado / cuenta detectada
            Dim tieneError As Boolean = False


            ' NUEVO: Validación general del CUIL/CUIT
            Dim cuilCuit As String = entidadLd.LimpiarCuitODni(entidadLd.cuitOdni)

            ' A blank CUIL/CUIT or "0" marks the member as an error, whatever the convention type.
            If String.IsNullOrWhiteSpace(cuilCuit) OrElse cuilCuit = "0" Then
                estado = "ERROR"
                detalle = "El asociado no posee CUIL/CUIT válido."
                tieneError = True
            End If
            ' NUEVO: Según el tipo de convenio (nbch/DD) verifico si tiene cuenta (NBCH por ahora) o no
            If tipoConvenio = "NBCH" Then ' Si es NBCH reviso si tiene CBU NBCH

                ' Busco si tiene cuenta 311 NBCH guardada
                Dim cuenta311 As entidad_cuenta =
                        item.Entidad.lstEntidadCuenta.Find(Function(x)
                                                                ' The bank code is compared as a number, so "0311"
                                                                ' and "311" both match. A non-blank code that is not
                                                                ' numeric makes CDbl throw.
                                                                Return Not String.IsNullOrWhiteSpace(x.v_cbuBanco) AndAlso CDbl(x.v_cbuBanco) = 311
                                                            End Function)

                ' Si tiene cuenta NBCH, se arma el CBU real para el archivo
                If cuenta311 IsNot Nothing AndAlso cuenta311.id > 0 Then
                    entidadCuenta = cuenta311
                    cbuNBCH = cuenta311.cbu
                    ' Si tenía error por el CUIL/CUIT no cambio el estado general
                    If Not tieneError Then
                        ' OK needs both a valid CUIL/CUIT and an account with bank code 311. For
                        ' other convention types a valid member keeps an empty status.
                        estado = "OK"
                    End If
                Else ' Si no tiene cuenta NBCH, se marca error y se agrega el detalle
                    estado = "ERROR"
                    detalle += "El asociado no posee cuenta NBCH."
                    tieneError = True
                End If
            End If

            ' hasError decides whether the file generators include the member.
            lstConvenioSocios.Add(New ConvenioSocio With {
                .documento = cuilCuit,
                .asociado = item.vEntidadAyN.ToUpper,
                .importe = item.v_ImportePeso,
                .cbu = cbuNBCH,
                .estado = estado,
                .detalle = detalle,
                .Entidad = entidadLd,
                .EntidadCuenta = entidadCuenta,
                .LibroDiario = item,
                .hasError = tieneError ' NUEVO: guarda el estado para filtros y otras validaciones
            })
        Next

        Return lstConvenioSocios
    End Function

    ''' <summary>
    ''' Re-reads one client after it has been edited and rebuilds only that member's status, CBU and
    ''' account. The amount and the journal row are kept.
    ''' </summary>
    Public Sub ActualizarConvenioSocio(socio As ConvenioSocio, tipoConvenio As String)
        ' NUEVO: vuelvo a buscar la entidad para refrescar los datos después de editar

        Dim lstEntidadesId As New List(Of Integer)
        lstEntidadesId.Add(socio.Entidad.id)
        Dim lstEntidades As List(Of entidad) = entidad.FillListByEntidadIds(lstEntidadesId, getConn)

        ' NUEVO: si no la encuentra, salgo sin hacer nada
        If Not lstEntidades.Any Then Return

        ' lstEntidades is not empty here because of the check above.
        Dim item As entidad = lstEntidades.First
        socio.Entidad = item
        socio.LibroDiario.Entidad = item

        ' NUEVO: acá vuelvo a armar el estado, detalle, cuenta, cbu y flag de error
        Dim cbuNBCH As String = ""
        Dim estado As String = ""
        Dim detalle As String = ""
        Dim entidadCuenta As New entidad_cuenta
        Dim tieneError As Boolean = False

        ' NUEVO: valido el CUIL/CUIT
        Dim cuilCuit As String = item.LimpiarCuitODni(item.cuitOdni)

        If String.IsNullOrWhiteSpace(cuilCuit) OrElse cuilCuit = "0" Then
            estado = "ERROR"
            detalle = "El asociado no posee CUIL/CUIT válido."
            tieneError = True
        End If

        ' NUEVO: si es NBCH, vuelvo a verificar si tiene la cuenta 311
        If tipoConvenio = "NBCH" Then ' Si es NBCH reviso si tiene CBU NBCH

            ' Busco si tiene cuenta 311 NBCH guardada
            Dim cuenta311 As entidad_cuenta =
                        item.lstEntidadCuenta.Find(Function(x)
                                                       Return Not String.IsNullOrWhiteSpace(x.v_cbuBanco) AndAlso CDbl(x.v_cbuBanco) = 311
                                                   End Function)

            ' Si tiene cuenta NBCH, se arma el CBU real para el archivo
            If cuenta311 IsNot Nothing AndAlso cuenta311.id > 0 Then
                entidadCuenta = cuenta311
                cbuNBCH = cuenta311.cbu

                ' NUEVO: si tenía error por el CUIL/CUIT, lo respeto y no cambio el estado general,
                ' pero el CBU sí lo guardo porque ya encontró la cuenta NBCH
                If Not tieneError Then
                    estado = "OK"
                End If
            Else ' Si no tiene cuenta NBCH, se marca error y se agrega el detalle
                estado = "ERROR"
                detalle &= " El asociado no posee cuenta NBCH."
                tieneError = True
            End If
        End If

        ' NUEVO: actualizo SOLO el socio seleccionado, sin tocar el resto
        socio.documento = cuilCuit
        socio.asociado = item.AyN.ToUpper
        socio.cbu = cbuNBCH
        socio.estado = estado
        socio.detalle = detalle
        socio.EntidadCuenta = entidadCuenta
        socio.hasError = tieneError
    End Sub

    ''' <summary>
    ''' Genera el archivo NBCH DA con los datos necesarios ingresados por el usuario para su procesamiento en NBCH
    ''' </summary>
    ''' <param name="vencimiento">Fecha de vencimiento.</param>
    ''' <param name="categoria">Categoría que toma el nombre y el código interno del archivo.</param>
    ''' <param name="codConvenio">Se utiliza dentro del contenido del archivo.</param>
    ''' <param name="lstSocios">Lista con los socios que se van a incluir dentro del archivo.</param>
    Public Function ArchNBCHDA(vencimiento As Date, categoria As CategoriaNBCH, codConvenio As String, lstSocios As List(Of ConvenioSocio)) As Integer
        ' Writes the NBCH DA file. It returns the number of detail lines written, or 0 when the
        ' dialog is cancelled or an exception occurs.
        Dim frm As New Form
        Dim pb As New ProgressBar
        Dim lblProgreso As New Label

        frm = FuncUtiles.FormularioProgreso(pb, lblProgreso)

        'Lo uso al generar el registro 99
        Try
            ' maxImp is the largest amount allowed on a single detail line. Larger debts are split
            ' across several lines.
            Dim maxImp As Decimal = Parametro.GetValor("IMPORTE CUOTA DIVIDIDO", "100", "Importe de la cuota cuando voy a dividir")
            Dim contReg As Integer = 0
            Dim totalImp As Decimal = 0
            Dim lstNbchDivididos As New List(Of ConvenioSocio) 'Lista con los socios que vienen con su deuda dividida
            Dim saveFileDialog As New SaveFileDialog
            With saveFileDialog
                .CheckPathExists = True
                .AddExtension = True
                .ValidateNames = True
                .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                .Title = "Archivo NBCH DA - " & categoria.ToString
                .Filter = "Archivos soportados|*.txt;*.txt;"
                .FileName = "RC" & codConvenio & "_" & categoria.ToString
            End With


            ' The file is first truncated to empty, because every later write appends.
            If saveFileDialog.ShowDialog() = DialogResult.OK Then
                'Genero el archivo intacto
                My.Computer.FileSystem.WriteAllText(saveFileDialog.FileName, "", False, System.Text.Encoding.ASCII)

                pb.Maximum = lstSocios.Count

                frm.Show()

                For Each socio As ConvenioSocio In lstSocios
                    ' Members flagged with errors are skipped but still advance the progress bar.
                    If Not socio.hasError Then
                        Dim arch As New ArchivoNBCH
                        Dim Dividir As Boolean = False 'Cuando el importe es mayor al máximo lo divido
                        Dim line As String = codConvenio 'Paso como entero y cuando calculo el importe lo paso a string porque se dividirá
                        line &= arch.Producto
                        line &= arch.Tipo_Cta_Des
                        arch.Forma_Rec = "SC"
                        arch.Tipo_Rec = "999999"
                        ' The branch is padded to 5 digits. The account is cut to its last 11
                        ' characters and padded to 11.
                        arch.Suc_Des = FuncUtiles.CerosAIzq(socio.EntidadCuenta.v_cbuSucursal, 5, "0", True)
                        arch.Cta_Des = FuncUtiles.CerosAIzq(Right(socio.EntidadCuenta.v_cbuCuenta, 11), 11, "0", True)
                        line &= arch.Suc_Des
                        line &= arch.Cta_Des
                        line &= arch.Forma_Rec
                        line &= arch.Tipo_Rec
                        line &= arch.NPoliza

                        arch.Periodo = vencimiento.Year.ToString.PadLeft(4, "0") & vencimiento.Month.ToString.PadLeft(2, "0")
                        line &= arch.Periodo
                        line &= arch.Moneda
                        ' The CUIL goes into the 15-digit document field, zero-padded on the left.
                        arch.NDoc = socio.Entidad.LimpiarCuitODni(socio.Entidad.cuil).ToString.PadLeft(15, "0")
                        line &= arch.NDoc
                        line &= arch.Tipo_Mov_D

                        Dim Impor As Decimal = socio.importe
                        ' Each pass writes one line of at most maxImp and then subtracts maxImp.
                        ' For example, an amount of 250 with maxImp 100 gives three lines of 100,
                        ' 100 and 50. Each line adds one to contReg.
                        Do While Impor > 0
                            Dim line2 As String = line
                            If Impor > maxImp Then
                                arch.Importe = CStr(Math.Round(maxImp * 100, 0)).PadLeft(15, "0")
                            Else
                                arch.Importe = CStr(Math.Round(Impor * 100, 0)).PadLeft(15, "0")
                            End If

                            ' Subtracting the full maxImp can leave Impor negative, and that is
                            ' what ends the loop.
                            Impor -= maxImp
                            line2 &= arch.Importe

                            If Not Dividir Then
                                My.Computer.FileSystem.WriteAllText(saveFileDialog.FileName, line2 & Environment.NewLine, True, System.Text.Encoding.ASCII)
                                contReg += 1
                            Else
                                lstNbchDivididos.Add(socio)
                            End If
                        Loop

                        ' The member's full amount is added once here, however many lines it was
                        ' split into, so the trailer total covers the whole debt.
                        totalImp += Math.Round(socio.importe, 2)
                    End If

                    pb.Value += 1
                    lblProgreso.Text = "Generando Archivo: " & Math.Round(((pb.Value * 100) / pb.Maximum), 0) & "%"
                    Application.DoEvents()
                Next

                frm.Close()

                'Registro 99
                If contReg > 0 Then
                    ' The trailer record is written only when at least one detail line exists. It
                    ' reuses the layout with blank account fields.
                    Dim arch As New ArchivoNBCH
                    Dim line As String = codConvenio
                    line &= arch.Producto
                    arch.Tipo_Cta_Des = FuncUtiles.CerosAIzq("", 2, " ", True)
                    line &= arch.Tipo_Cta_Des
                    line &= arch.Suc_Des
                    line &= arch.Cta_Des
                    arch.Forma_Rec = FuncUtiles.CerosAIzq("", 2, " ", True)
                    line &= arch.Forma_Rec
                    arch.Tipo_Rec = FuncUtiles.CerosAIzq("0", 6, "0", True)
                    line &= arch.Tipo_Rec
                    ' The policy field of the trailer carries the number of detail lines.
                    arch.NPoliza = contReg.ToString.PadLeft(7, "0")
                    line &= arch.NPoliza
                    arch.Periodo = vencimiento.Year.ToString.PadLeft(4, "0") & vencimiento.Month.ToString.PadLeft(2, "0")
                    line &= arch.Periodo
                    arch.Moneda = "0".PadLeft(3, "0")
                    line &= arch.Moneda
                    line &= arch.NDoc
                    line &= arch.Tipo_Mov_T

                    ' Amounts are written in cents with 15 digits. For example, 1234.5 becomes
                    ' "000000000123450".
                    arch.Importe = CStr(Math.Round(totalImp * 100, 0)).PadLeft(15, "0")
                    line &= arch.Importe

                    ' The trailer is the last record and is written without a line break.
                    My.Computer.FileSystem.WriteAllText(saveFileDialog.FileName, line, True, System.Text.Encoding.ASCII)
                End If
                Dim msg As String = $"Archivo NBCH DA{vbNewLine}Registros: {contReg}{vbNewLine}Importe total: {String.Format("{0:c}", totalImp)}"

                MessageBox.Show(msg, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Return contReg
            End If
        Catch ex As Exception
            frm.Close()

            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return 0
    End Function
#End Region

#Region "Archivo NBCH DD"
    ''' <summary>
    ''' Writes the NBCH direct-debit file: one header record, one detail record per member without
    ''' errors, and one trailer. It returns the detail count, or 0 on cancel or error.
    ''' </summary>
    Public Function ArchNBCHDD(vencimiento As Date, lstSocios As List(Of ConvenioSocio)) As Integer
        Dim frm As New Form
        Dim pb As New ProgressBar
        Dim lblProgreso As New Label

        frm = FuncUtiles.FormularioProgreso(pb, lblProgreso)

        Try
            Dim contReg As Integer = 0
            Dim totalImp As Decimal = 0
            Dim codServ As String = cfg_Configuracion.Param_CODIGO_SERVICIO_DD_NBCH

            'Seteo un código aleatorio para el código del archivo (Ddyymm01)
            Dim rnd As New Random
            ' Random.Next(10, 100) gives 10 to 99, so the file number always has two digits.
            Dim cod As String = rnd.Next(10, 100).ToString

            Dim saveFileDialog As New SaveFileDialog
            With saveFileDialog
                .CheckPathExists = True
                .AddExtension = True
                .ValidateNames = True
                .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                .Title = "Archivo NBCH Débito Directo"
                .Filter = "Archivos de texto|*.txt"
                ' The file name is DD, then the two-digit year, the two-digit month, the file
                ' number and .TXT. The same number goes into the header.
                .FileName = "DD" & vencimiento.Year.ToString.Substring(2, 2) & vencimiento.Month.ToString.PadLeft(2, "0") & cod.PadLeft(2, "0") & ".TXT"
            End With

            If saveFileDialog.ShowDialog() = DialogResult.OK Then
                'Genero el archivo intacto
                My.Computer.FileSystem.WriteAllText(saveFileDialog.FileName, "", False, System.Text.Encoding.ASCII)

                'Genero el archivo
                Dim arch As New ArchivoNBCHDD
                ' Dashes are removed from the company CUIT before it is padded to 11 digits.
                arch.CuitEmpresa = FuncUtiles.CerosAIzq(ClsVariablesSesion.Instancia.Empresa.cuit.Replace("-", ""), 11, "0", True)
                ' The company name is padded and then cut to exactly 16 characters.
                arch.NombreEmpresa = ClsVariablesSesion.Instancia.Empresa.marca.Trim.PadRight(16).Substring(0, 16)
                arch.Periodo = vencimiento.Year.ToString.PadLeft(4, "0") & vencimiento.Month.ToString.PadLeft(2, "0")
                arch.NroArchivo = cod.PadLeft(2, "0")
                ' The header holds type 1, the CUIT (11), the name (16), the period (6), the file
                ' number (2) and 164 filler zeros, which makes 200 characters.
                Dim reg1 As String = "1" & arch.CuitEmpresa & arch.NombreEmpresa & arch.Periodo & arch.NroArchivo & FuncUtiles.CerosAIzq("0", 164, "0", True)

                My.Computer.FileSystem.WriteAllText(saveFileDialog.FileName, reg1 & Environment.NewLine, True, System.Text.Encoding.ASCII)

                Dim LstSociosHabilitados As List(Of ConvenioSocio) = lstSocios.Where(Function(x) Not x.hasError).ToList
                pb.Maximum = LstSociosHabilitados.Count

                frm.Show()

                'Los registros 2
                Dim PosicionRego As Integer = 0
                For Each socio As ConvenioSocio In LstSociosHabilitados
                    Dim rego As New ArchivoNBCHDD
                    rego.CodigServicio = FuncUtiles.CerosAIzq(codServ, 15, "0", True)
                    rego.TipoDoc = "96" 'DNI
                    ' The document and the CUIL are only padded, never cut, so longer values would
                    ' push every later field to the right.
                    rego.NroDoc = socio.Entidad.nro_documento.ToString.PadLeft(15, "0")
                    rego.Cuil = socio.Entidad.LimpiarCuitODni(socio.Entidad.cuil).ToString.PadLeft(11, "0")

                    ' Commas are removed and the name is forced to exactly 30 characters.
                    Dim Ayn As String = socio.Entidad.AyN.Replace(",", "").ToUpper.Trim.PadRight(30, " ").Substring(0, 30)
                    rego.NombreCliente = Ayn
                    ' The CBU is padded on the right with zeros and cut to 22 characters.
                    rego.CBU = socio.EntidadCuenta.cbu.Trim.PadRight(22, "0").Substring(0, 22)
                    rego.IdCliente = (socio.Entidad.id.ToString.PadLeft(22, "0"))

                    PosicionRego += 1
                    Dim NombServ As String = "SERVICIOS"

                    rego.NombreServicio = NombServ.Trim.PadRight(10).Substring(0, 10)
                    rego.NumReg = PosicionRego.ToString.PadLeft(6, "0")

                    'Armo la referencia de débito como la fecha del vencimiento (6 dígitos) + id de la entidad
                    Dim Aux As String = vencimiento.ToString("yyMMdd")
                    ' The debit reference is the due date as yyMMdd followed by the client id in 9
                    ' digits. For example, id 1234 gives the six date digits plus "000001234".
                    Aux &= socio.Entidad.id.ToString.PadLeft(9, "0")
                    rego.RefDebito = FuncUtiles.CerosAIzq(Aux, 15, "0", True)

                    rego.Fecha1Vto = vencimiento.ToString("yyyyMMdd")
                    ' The first due amount is in cents with 10 digits. For example, 1500.75
                    ' becomes "0000150075".
                    rego.Imp1Vto = CStr(Math.Round(socio.importe * 100, 0)).PadLeft(10, "0")

                    ' The second due date is 20 days after the first, with the same amount.
                    rego.Fecha2Vto = vencimiento.AddDays(20).ToString("yyyyMMdd")
                    rego.Imp2Vto = rego.Imp1Vto

                    ' With every field at its set width, the detail record is 200 characters long.
                    Dim line As String = "2" & rego.NumReg & rego.NombreServicio & rego.CodigServicio & rego.TipoDoc &
                    rego.NroDoc & rego.Cuil & rego.NombreCliente & rego.CBU & rego.IdCliente & rego.Accion & rego.RefDebito & rego.Fecha1Vto & rego.Imp1Vto & rego.Fecha2Vto &
                    rego.Imp2Vto & FuncUtiles.CerosAIzq("0", 14, "0", True)

                    My.Computer.FileSystem.WriteAllText(saveFileDialog.FileName, line & Environment.NewLine, True, System.Text.Encoding.ASCII)
                    contReg += 1
                    totalImp += Math.Round(socio.importe, 2)

                    pb.Value += 1
                    lblProgreso.Text = "Generando Archivo: " & Math.Round(((pb.Value * 100) / pb.Maximum), 0) & "%"
                    Application.DoEvents()
                Next

                frm.Close()

                ' The trailer holds type 3, the record count (6), the total in cents twice (12
                ' each) and 169 filler zeros, which makes 200 characters.
                Dim impEnt As String = CStr(Math.Round(totalImp * 100, 0)).PadLeft(12, "0")

                'Los registros 3
                Dim line3 As String = "3" & contReg.ToString.PadLeft(6, "0") & impEnt & impEnt & FuncUtiles.CerosAIzq("0", 169, "0", True)
                My.Computer.FileSystem.WriteAllText(saveFileDialog.FileName, line3, True, System.Text.Encoding.ASCII)

                Dim msg As String = $"Archivo NBCH DD{vbNewLine}Registros: {contReg}{vbNewLine}Importe total: {String.Format("{0:c}", totalImp)}"

                MessageBox.Show(msg, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return contReg
            End If
        Catch ex As Exception
            frm.Close()

            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return 0
    End Function
#End Region

    ''' <summary>
    ''' The name of the value becomes part of the DA file name. For example, ACTIVO_PR gives "RC"
    ''' plus the convention code plus "_ACTIVO_PR".
    ''' </summary>
    Public Enum CategoriaNBCH
        ACTIVO_PR
        ACTIVO_AP
        PASIVO
        SC
    End Enum

    ''' <summary>
    ''' One parsed settlement row. Confirmado starts as "NO", and only rows set to "SI" are posted.
    ''' </summary>
    Public Class ArchivoRespBco
        Public Property CuentaConvenio As String = ""
        Public Property CuentaCredito As String = "" 'Fue trasladada a parámetros luego del evento SetParametrosNBCH
        Public Property NombreArchivo As String
        Public Property DescripcionConvenio As String = ""
        Public Property Cbu As String = ""
        Public Property CodigoConfirmacion As String = ""
        Public Property DescripcionConfirmacion As String = ""
        Public Property Confirmado As String = "NO"
        Public Property FechaRendicion As Date = Nothing
        Public Property ErrorEntidad As String = ""

        Public Property Importe As Decimal = 0
        Public Property EsUnaReversion As Boolean = False

        Private _Entidad As entidad
        Private _Factura As factura

        ''' <summary>
        ''' The getter never returns Nothing. It creates an empty entidad on first read.
        ''' </summary>
        Public Property Entidad As entidad
            Get
                If _Entidad Is Nothing Then _Entidad = New entidad
                Return _Entidad
            End Get
            Set(value As entidad)
                _Entidad = value
            End Set
        End Property

        Public Property Factura As factura
            Get
                If _Factura Is Nothing Then _Factura = New factura
                Return _Factura
            End Get
            Set(value As factura)
                _Factura = value
            End Set
        End Property

        ''' <summary>
        ''' This reads the backing field, so it does not create an entidad as a side effect.
        ''' </summary>
        Public ReadOnly Property vAyN As String
            Get
                Return If(_Entidad IsNot Nothing, _Entidad.AyN, "")
            End Get
        End Property

        Public ReadOnly Property vNDoc As String
            Get
                Return If(_Entidad IsNot Nothing, CObj(_Entidad.nro_documento), "")
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One member row of the debt list. hasError excludes the member from both generated files.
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
    ''' Default field values for the DA record. The widths match the positions the record is built
    ''' from.
    ''' </summary>
    Public Class ArchivoNBCH
        Public Property Convenio As String = "000081"
        Public Property Producto As String = "RC"
        Public Property Tipo_Cta_Des As String = "AC"
        Public Property Suc_Des As String = FuncUtiles.CerosAIzq("0", 5, "0", True)
        Public Property Cta_Des As String = FuncUtiles.CerosAIzq("0", 11, "0", True)
        Public Property Forma_Rec As String = "AP"
        Public Property Tipo_Rec As String = "000313"
        Public Property NPoliza As String = FuncUtiles.CerosAIzq("0", 7, "0", True)
        Public Property Periodo As String = FuncUtiles.CerosAIzq("0", 6, "0", True)
        Public Property Moneda As String = "001"
        Public Property NDoc As String = FuncUtiles.CerosAIzq("0", 15, "0", True)
        Public Property Tipo_Mov_D As String = "001"
        Public Property Tipo_Mov_T As String = "999"
        Public Property Importe As String = FuncUtiles.CerosAIzq("0", 15, "0", True)
    End Class

    ''' <summary>
    ''' Default field values for the direct-debit records. Each width matches its slot in the
    ''' 200-character layout.
    ''' </summary>
    Public Class ArchivoNBCHDD
        Public Property CodReg As String = "1"
        Public Property CuitEmpresa As String = FuncUtiles.CerosAIzq("0", 11, "0", True)
        Public Property NombreEmpresa As String = "".PadRight(16)
        Public Property Periodo As String = FuncUtiles.CerosAIzq("0", 6, "0", True)
        Public Property NroArchivo As String = "01"
        Public Property NumReg As String = FuncUtiles.CerosAIzq("0", 6, "0", True)
        Public Property NombreServicio As String = "".PadRight(10)
        Public Property CodigServicio As String = FuncUtiles.CerosAIzq("0", 15, "0", True)
        Public Property TipoDoc As String = "96"
        Public Property NroDoc As String = FuncUtiles.CerosAIzq("0", 15, "0", True)
        Public Property Cuil As String = FuncUtiles.CerosAIzq("0", 11, "0", True)
        Public Property NombreCliente As String = "".PadRight(30)
        Public Property CBU As String = FuncUtiles.CerosAIzq("0", 22, "0", True)
        Public Property IdCliente As String = FuncUtiles.CerosAIzq("0", 22, "0", True)
        Public Property Accion As String = "A"
        Public Property RefDebito As String = FuncUtiles.CerosAIzq("0", 15, "0", True)
        Public Property Fecha1Vto As String = FuncUtiles.CerosAIzq("0", 8, "0", True)
        Public Property Imp1Vto As String = FuncUtiles.CerosAIzq("0", 10, "0", True)
        Public Property Fecha2Vto As String = FuncUtiles.CerosAIzq("0", 8, "0", True)
        Public Property Imp2Vto As String = FuncUtiles.CerosAIzq("0", 10, "0", True)
    End Class
End Class
