' Generates punitive-interest debit notes (NOTA DE DEBITO) for clients with overdue
' current-account debt, and sends reminder emails for invoices about to fall due. In the debit
' path, GenerarND first collects clients already debited in the period through
' getClientesDevengados and passes them as a blacklist to BuscarDevengamientosPunitorios. It
' stores the found entries in lstLibroDiario, then has GenerarNDebitoDevengamiento build and
' persist one debit note per entry, each in its own transaction. lstLibroDiario is the state
' shared by these steps, so it must be filled before GenerarNDebitoDevengamiento runs. The
' reminder path goes from EnviarAvisoVencimientoFactura through
' CorrerMailRecordatorioPoxVencimiento and ObtenerProximosVencimientos to EnviarMailRecordatorio,
' which sends one mail per entry with an optional pause. Option Compare Text makes the = string
' comparisons below, such as tipo = "CTA CTE" and tipo_factura = "VENTA", case-insensitive.
Option Compare Text

Imports modEntities
Imports MySql.Data.MySqlClient
Imports modFunciones.FuncUtiles
Imports system.Windows.Forms
Imports modRecursos

''' <summary>
''' The only instance state is lstLibroDiario, which links the search for candidates to the debit
''' note generation; everything else is read from shared catalogues (ClsEnumerados,
''' ClsVariablesSesion, cfg_Configuracion) or loaded from the database on each call.
''' </summary>
Public Class ClsDevengamientosPunitorios

    Inherits ClsMain

#Region "Atributos "
    ''' <summary>
    ''' Backing field for lstLibroDiario; read it through the property so the lazy creation applies.
    ''' </summary>
    Private _lstLibroDiario As List(Of libro_diario)

    ''' <summary>
    ''' Entries to debit, one per client-debt row; GenerarND sets it and GenerarNDebitoDevengamiento
    ''' iterates it.
    ''' </summary>
    Public Property lstLibroDiario As List(Of libro_diario)
        Get
            ' The getter never returns Nothing: assigning Nothing just makes the next read create
            ' an empty list, so callers can use .Any and .Count without a null check.
            If _lstLibroDiario Is Nothing Then
                _lstLibroDiario = New List(Of libro_diario)
            End If
            Return _lstLibroDiario
        End Get
        Set(value As List(Of libro_diario))
            _lstLibroDiario = value
        End Set
    End Property
#End Region

#Region "Metodos"
    ''' <summary>
    ''' Returns candidate ledger rows for punitive interest, as given by
    ''' libro_diario.FillListDevengamientoIntereses, restricted to current-account parent accounts
    ''' and the client punitive-interest services, and excluding the ids in blacklistClientesIds.
    ''' </summary>
    Public Function BuscarDevengamientosPunitorios(ByRef vencimiento As Date, importeMin As Decimal, fechaImputacion As Date, Optional usarCaracteristicaCliente As Boolean = True, Optional blacklistClientesIds As List(Of Integer) = Nothing) As List(Of libro_diario)
        Dim lstResult As List(Of libro_diario) = New List(Of libro_diario)
        ' Takes every payment form applicable to CLIENTE of type CTA CTE, with no filter by branch
        ' or currency, unlike the narrower filter used when generating notes.
        Dim lstFPsCtaCte As List(Of forma_pago) = ClsEnumerados.Instancia.Formas_Pago.FindAll(Function(x) x.aplicable.ToUpper.Contains("CLIENTE") AndAlso x.tipo = "CTA CTE")
        ' Several payment forms can share a parent account, so Distinct leaves each parent account
        ' id once.
        Dim lstCta_Madres_Ids As List(Of Integer) = lstFPsCtaCte.Select(Function(x) x.Cuenta.madre_id).Distinct.ToList
        Dim lstSer_Intereses As List(Of servicio) = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vAplicableA("CLIENTE") AndAlso x.vEsTipo("INTERES PUNITORIO")).ToList
        ' Stays 0 when usarCaracteristicaCliente is False or when the CLIENTE.DEVENGA PUNITORIOS
        ' feature has no option described as SI.
        Dim idCaracteristica As Integer = 0

        If usarCaracteristicaCliente Then
            Dim lstCar As List(Of caracteristica) = caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", getConn)
            ' Only the first SI option is used if more than one exists.
            If lstCar.Where(Function(x) x.descripcion.ToUpper = "SI").Count > 0 Then
                idCaracteristica = caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", getConn).Where(Function(x) x.descripcion.ToUpper = "SI").First.id
            End If
        End If

        lstResult = libro_diario.FillListDevengamientoIntereses(getConn, lstCta_Madres_Ids, Nothing, vencimiento, importeMin, idCaracteristica, lstSer_Intereses.Select(Function(x) x.id).ToList, Nothing, fechaImputacion, False, blacklistClientesIds)
        Return lstResult
    End Function

    Public Sub GenerarNDebitoDevengamiento(fechaImputacion As Date, Concepto As servicio, PtoVta As pto_vta, Optional mostrarPorConsola As Boolean = False, Optional enviarMail As Boolean = False, Optional controlarND As Boolean = False)
        Dim lstEntCtaCteInhabilitada As List(Of entidad) = New List(Of entidad)
        Dim lstLD_Aceptados As List(Of libro_diario) = New List(Of libro_diario), lstLD_NoAceptados As List(Of libro_diario) = New List(Of libro_diario)
        ' Narrower than the search filter: the payment form must also be enabled for the session's
        ' branch and use the same currency as the concept's account. Only the first match (FP) is
        ' used for every note.
        Dim lstFP As List(Of forma_pago) = ClsEnumerados.Instancia.Formas_Pago.Where(Function(f) f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) And f.aplicable.ToUpper.Contains("CLIENTE") And f.tipo = "CTA CTE" And f.moneda_id = Concepto.Cuenta.moneda_id).ToList
        If lstFP.Any Then
            ' The form, bar and label are created in both modes, but only shown in window mode; in
            ' console mode they are never displayed.
            Dim Formulario As Form = New Form()
            Dim Progreso As ProgressBar = New ProgressBar()
            Dim lblProgreso As Label = New Label()
            Dim FP As forma_pago
            If Not mostrarPorConsola Then
                Formulario = FormularioProgreso(Progreso, lblProgreso)
                ' The maximum is the number of entries, but the bar only advances for entries with
                ' an amount above zero, so it can stop short of full.
                Progreso.Maximum = lstLibroDiario.Count
                Formulario.Show()
            End If
            FP = lstFP.First
            ' With no punitive-interest service, no note is generated and only the error message
            ' below is shown or logged.
            Dim lstSerPunitorios As List(Of servicio) = getListaServiciosPunitorios()
            If lstSerPunitorios.Any Then
                For Each ld As libro_diario In lstLibroDiario
                    ' Concepto.importe is taken as a percentage of the debt, rounded to cents.
                    ' Example: 3 and a debt of 12345.67 give 370.3701, stored as 370.37; 3 and a
                    ' debt of 0.10 give 0.003, which rounds to 0.00 and goes to the rejected
                    ' branch.
                    Dim importe As Decimal = Decimal.Round(Concepto.importe * ld.v_ImportePeso / 100, 2)
                    If importe > 0 Then
                        'si cumple  la condicion de que el monto a devengar sea mayor a $0

                        Dim ent As entidad = ld.Entidad
                        Dim nrof As String
                        Dim Fac As New ClsFacturaVta
                        Fac.Factura = Nothing
                        With Fac.Factura
                            ' nrof comes from the last number of type B for this branch and point
                            ' of sale, passed through CerosAIzq with width 8.
                            nrof = CerosAIzq(Fac.Factura.ReturnLastNro(ClsVariablesSesion.Instancia.Sucursal.id, "B", False, PtoVta.id), 8, "0", True)
                            .fecha = fechaImputacion
                            .vencimiento = fechaImputacion
                            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                            .Entidad = ent
                            .entidad_id = ent.id
                            .Usuario = ClsVariablesSesion.Instancia.Usuario
                            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            .tipo = "B"
                            ' nrof is parsed back to an integer and formatted again, so the stored
                            ' number is the point of sale's vNro, a dash and the eight-place
                            ' number.
                            .nro_factura = PtoVta.vNro & "-" & CerosAIzq(CInt(nrof), 8, 0, True)
                            .pto_vta_id = PtoVta.id
                            .tipo_factura = "NOTA DE DEBITO"
                            .lst_FacturaLinea = Nothing

                            'creacion de la linea de factura - servicio
                            Dim Fln As New factura_linea
                            ' The line carries the concept's description, one unit at the computed
                            ' percentage amount, in the concept account's currency.
                            Fln.descripcion = String.Format("{0}", Concepto.descripcion)
                            Fln.precio = importe
                            Fln.servicio_id = Concepto.id
                            Fln.moneda_id = Concepto.Cuenta.moneda_id
                            Fln.cantidad = 1

                            ' group_concat_id must be a comma-separated list of integers, for
                            ' example "12,15,20" gives 12, 15 and 20. This runs before the Try, so
                            ' a non-numeric piece throws out of the whole loop instead of
                            ' rejecting just this client.
                            Dim lstId As List(Of Integer) = ld.group_concat_id.Split(",").Select(Function(p) CInt(p)).ToList
                            ' Only sale invoices of the processes behind this ledger row are kept
                            ' as candidates to link the note to.
                            Dim lstFac = factura.FillListByProcesoIds(lstId, getConn).FindAll(Function(x) x.tipo_factura = "VENTA").ToList

                            ' Fallback order: the client's last sale invoice up to fechaImputacion
                            ' using these payment forms, then, if there is none, the client's last
                            ' debit note.
                            If lstFac.Count = 0 Then
                                'si no hay facturas debo buscar la ultima factura del cliente
                                Dim lstEij As New List(Of Integer)
                                lstEij.Add(ld.entidad_id)
                                lstFac = factura.FillListUltimaFactura(getConn, lstEij, lstFP.Select(Function(x) x.id).ToList, fechaImputacion, "VENTA")

                                If lstFac.Count = 0 Then
                                    lstFac = factura.FillListUltimaFactura(getConn, lstEij, lstFP.Select(Function(x) x.id).ToList, fechaImputacion, "NOTA DE DEBITO")
                                End If
                            End If

                            Dim lstFacLn As List(Of factura_linea)

                            ' When no invoice is found at all, the note line is saved without a
                            ' cred_deb link.
                            If Not lstFac Is Nothing AndAlso lstFac.Any Then
                                ' The newest invoice by date wins; ties keep whatever order the
                                ' query returned.
                                lstFac = lstFac.OrderByDescending(Function(x) x.fecha).ToList

                                Dim ultFacId As Integer = lstFac.First.id
                                ' The note line is linked to the first line of that invoice. An
                                ' invoice with an empty line list would make First throw, and this
                                ' is also outside the Try.
                                lstFacLn = factura_linea.FillListByFactura(ultFacId, getConn)

                                If Not lstFacLn Is Nothing Then
                                    Dim flnVinculada As New cred_deb
                                    flnVinculada.factura_linea_id = lstFacLn.First.id
                                    flnVinculada.Cred_Deb_Linea = Fln
                                    ' The link is set in both directions, cred_deb to the note
                                    ' line and the note line to cred_deb, before the line is added
                                    ' to the invoice.
                                    Fln.CredDeb = flnVinculada
                                End If
                            End If

                            .lst_FacturaLinea.Add(Fln)

                            'seteo del pago
                            With Fac.Pago
                                .importe = Fln.precio
                                .recargo = 0
                                .Forma_pago = FP
                                .forma_pago_id = FP.id
                                .PagoCtaCte.Pago = Fac.Pago
                                .PagoCtaCte.pago_id = Fac.Pago.id
                                .PagoCtaCte.cuotas = 1
                                .PagoCtaCte.vencimiento = fechaImputacion
                            End With

                            ' Payment and invoice point to each other, and the payment is added to
                            ' the invoice's payment list so it is persisted with the note.
                            Fac.Pago.Factura = Fac.Factura
                            Fac.Factura.lst_Pago.Add(Fac.Pago)

                        End With

                        ' Each entry gets its own transaction, so one failed client doesn't undo
                        ' the notes already committed for others.
                        IniciarTrn()
                        ' Marks that the commit already happened, so a later error in mailing or
                        ' account control must not try to roll back.
                        Dim confirmado As Boolean = False
                        Try
                            ' With controlarND, a note is only created if verificarNDCliente
                            ' allows it. Afterwards the optional mail and the current-account
                            ' check run, and the success is logged to the console.
                            If controlarND Then
                                Dim corresponde As Boolean = verificarNDCliente(ld.Entidad, lstFP, lstSerPunitorios)

                                ' When a note is not allowed, the empty transaction is rolled back
                                ' and the entry goes to neither the accepted nor the rejected
                                ' list, so the final counts leave it out.
                                If corresponde Then
                                    Dim strError As String = ""
                                    Fac.PersistirNotaCredDeb(Nothing, strError)

                                    gettrn.Commit()
                                    confirmado = True
                                    lstLD_Aceptados.Add(ld)
                                    If mostrarPorConsola Then GuardarLog(String.Format("- Se ha generado correctamente la ND {0} correspondiente a {1}.", Fac.Factura.nro_factura, ld.vEntidadAyN), True)

                                    If enviarMail Then
                                        Dim strErrorMail As String = ""
                                        ' Runs after the commit; a mail failure only reaches the
                                        ' log through strErrorMail and never undoes the note.
                                        Fac.GenerarComprobanteND(strErrorMail)

                                        If Not String.IsNullOrEmpty(strErrorMail) Then GuardarLog("- " & strErrorMail, True)
                                    End If

                                    ' ControlarCtaCte opens its own transaction, which is why it
                                    ' runs only after this one has been committed.
                                    Dim CliCtaCteInhabilitada As Boolean = ControlarCtaCte(ld.Entidad.Cliente, lstFP, lstSerPunitorios)
                                    If CliCtaCteInhabilitada Then lstEntCtaCteInhabilitada.Add(ld.Entidad)
                                Else
                                    gettrn.Rollback()
                                End If

                            Else
                                ' Without controlarND there is no frequency check, no mail, no
                                ' account control and no success log; the note is just persisted
                                ' and committed.
                                Dim strError As String = ""
                                Fac.PersistirNotaCredDeb(Nothing, strError)

                                gettrn.Commit()
                                lstLD_Aceptados.Add(ld)
                            End If

                        Catch ex As Exception
                            ' Rollback only applies when the commit has not yet happened; after a
                            ' commit, the note stays and the error is only logged as happening
                            ' after it.
                            If Not confirmado Then gettrn.Rollback()

                            If confirmado Then
                                GuardarLog(String.Format("- Error posterior a la ND del cliente {0}: {1}", ld.vEntidadAyN, ex.Message), True)
                            ElseIf Not mostrarPorConsola Then
                                lstLD_NoAceptados.Add(ld)
                                Dim nroError As Integer = lstLD_NoAceptados.Count
                                GuardarMsjError(ld, nroError, ex.Message, fechaImputacion, Concepto)
                            Else
                                lstLD_NoAceptados.Add(ld)
                                GuardarLog(String.Format("Error: no se pudo generar la ND para el cliente {0}", ld.vEntidadAyN), True)
                            End If
                        End Try

                        If Not mostrarPorConsola Then
                            Progreso.Value += 1
                            lblProgreso.Text = "Guardando Registros: " & Progreso.Value & " de " & Progreso.Maximum
                            ' DoEvents lets the form repaint between entries, since the loop runs
                            ' on the UI thread.
                            Application.DoEvents() ' Este es el evento para actualizar el formulario
                        End If

                    Else
                        ' Entries whose computed amount rounds to 0.00 are rejected without
                        ' opening a transaction, and the progress bar is not advanced for them.
                        lstLD_NoAceptados.Add(ld)
                        Dim strError As String = String.Format("No se puede generar la ND por un importe de $ 0.00 para el cliente {0}", ld.vEntidadAyN)

                        If Not mostrarPorConsola Then
                            GuardarMsjError(ld, lstLD_NoAceptados.Count, strError, fechaImputacion, Concepto)
                        Else
                            GuardarLog(strError, True)
                        End If
                    End If
                Next
                If Not mostrarPorConsola Then Formulario.Close()

                Dim strMen As String = ""
                ' The accepted line is built first, and the rejected line is appended to it; in
                ' window mode, with nothing in either list, the message box shows an empty text.
                If lstLD_Aceptados.Count > 0 Then strMen = String.Format("- {0} Nota/s de Debito se han guardado con éxito.", lstLD_Aceptados.Count) & vbCrLf
                If lstLD_NoAceptados.Count > 0 Then strMen &= String.Format("- {0} Nota/s de Debito no se han podido guardar.{1}Se genero un archivo en el Escritorio con más detalles sobre este error.", lstLD_NoAceptados.Count, vbCrLf)

                If Not mostrarPorConsola Then
                    MessageBox.Show(strMen, My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' Only in console mode is an empty result replaced with an explicit no-clients
                    ' message.
                    If lstLD_Aceptados.Count = 0 AndAlso lstLD_NoAceptados.Count = 0 Then strMen = "- No se encontraron clientes a los que se le deba generar intereses punitorios."
                    GuardarLog(String.Format("{0} {1}", vbCrLf, strMen), True)

                    ' Disabled current accounts are only counted in console mode, and only when
                    ' controlarND made ControlarCtaCte run.
                    If lstEntCtaCteInhabilitada.Count > 0 Then
                        GuardarLog(String.Format("- CTA. CTE. Inhabilitadas: {0}", lstEntCtaCteInhabilitada.Count), True)
                    End If
                End If

            Else
                Dim strError As String = "No se ha encontrado un Concepto de tipo INTERES PUNITORIO, aplicable a CLIENTE para poder realizar esta operación."
                If Not mostrarPorConsola Then
                    MessageBox.Show(strError, My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    GuardarLog(strError, True)
                End If
            End If

        Else
            Dim strError As String = "No se ha encontrado una forma de pago de tipo CTA. CTE., aplicable a CLIENTE para realizar esta operación."
            If Not mostrarPorConsola Then
                MessageBox.Show(strError, My.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                GuardarLog(strError, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the entity of every punitive-interest debit note dated in the month of periodo, one
    ''' per note, so a client can appear more than once. strError is left unchanged on success and
    ''' gets a message when the concept or payment form is missing, in which case the list is empty.
    ''' </summary>
    Public Function getClientesDevengados(periodo As Date, Optional ByRef strError As String = "") As List(Of entidad)
        Dim result As List(Of entidad) = New List(Of entidad)
        ' Start and end of the month. For a period in February this gives the 1st and the last day
        ' of February; for December, month 13 with day 0 rolls back to 31 December of the same
        ' year.
        Dim dSinHora As Date = DateSerial(periodo.Year, periodo.Month, 1)
        Dim dFinMes As Date = DateSerial(periodo.Year, periodo.Month + 1, 0)

        Dim lstSer_Intereses As List(Of servicio) = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vAplicableA("CLIENTE") AndAlso x.vEsTipo("INTERES PUNITORIO")).ToList

        Dim Servicio As New servicio
        If lstSer_Intereses.Any Then
            Servicio = lstSer_Intereses.First
            ' Payment forms must match the session branch, CLIENTE, CTA CTE and the currency of
            ' the first interest service's account, the same rule GenerarNDebitoDevengamiento
            ' applies to its concept.
            Dim lstFp As List(Of forma_pago) = ClsEnumerados.Instancia.Formas_Pago.Where(Function(f) f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) And f.aplicable.ToUpper.Contains("CLIENTE") And f.tipo = "CTA CTE" And f.moneda_id = lstSer_Intereses.First.Cuenta.moneda_id).ToList

            If lstFp.Any Then
                Dim lstFacturas As List(Of factura) = factura.FillListByTipoFactura(getConn, Nothing, lstFp.Select(Function(x) x.id).ToList, "NOTA DE DEBITO", lstSer_Intereses.Select(Function(X) X.id).ToList, Nothing, dSinHora, dFinMes)

                result = lstFacturas.Select(Function(x) x.Entidad).ToList
            Else
                strError = "No se encontro una forma de pago de tipo CTA. CTE., aplicable a CLIENTE para realizar esta operación."
            End If

        Else
            strError = "No se encontro un Concepto del tipo INTERES PUNITORIO, aplicable a CLIENTE para poder realizar esta operación."
        End If

        Return result
    End Function

    ''' <summary>
    ''' Writes one rejected note to the error file; only number 1 in a run gets the header with the
    ''' timestamp, the concept and the imputation date.
    ''' </summary>
    Private Sub GuardarMsjError(ld As libro_diario, nroError As Integer, strError As String, fechaImputacion As Date, Concepto As servicio)
        Dim strEncabezado As String = ""

        If nroError = 1 Then
            strEncabezado = String.Format("LISTADO DE NOTAS DE DEBITO QUE NO SE HAN PODIDO GENERAR - FECHA: {0}", ClsMain.FechaHora.ToString("dd-MM-yyyy hh:mm")) & vbCrLf
            strEncabezado &= String.Format("No se pudo generar las siguientes NOTA/S DE DEBITO en concepto de {0} con Fecha de Imputación del {1}: {2}", Concepto.descripcion, fechaImputacion.ToString("dd/MM/yyyy"), vbCrLf)

            GenerarMsjError(ld, nroError, strError, True, strEncabezado)
        Else
            GenerarMsjError(ld, nroError, strError, False, "")
        End If
    End Sub

    ''' <summary>
    ''' nroLinea is declared as String and receives an integer, converted implicitly. The file name
    ''' depends only on today's date, so every rejection of a day goes to the same Desktop file.
    ''' </summary>
    Private Sub GenerarMsjError(ld As libro_diario, nroLinea As String, strError As String, Optional crearArchivo As Boolean = False, Optional strEncabezado As String = "")
        Dim instr As String = ""
        Dim nomArchivo As String = String.Format("{0}_ListadoND_NoGeneradas.txt", ClsMain.FechaHoy.ToString("dd-MM-yyyy"))

        If crearArchivo Then
            instr = strEncabezado & vbCrLf
            ' The debt is formatted as currency with two decimals using the current culture.
            instr &= String.Format("{0}- {1} -Deuda: {2} -Error: ", nroLinea, ld.vEntidadAyN, String.Format("{0:C2}", ld.v_ImportePeso))
            instr &= My.Resources.ERROR_GUARDAR & " (" & strError & ")" & vbCrLf

            CrearArchivoTxt(False, "", My.Computer.FileSystem.SpecialDirectories.Desktop, instr, nomArchivo, ".txt", Nothing, False, True, "")
        Else
            instr &= String.Format("{0}- {1} -Deuda: {2} -Error: ", nroLinea, ld.vEntidadAyN, String.Format("{0:C2}", ld.v_ImportePeso))
            instr &= My.Resources.ERROR_GUARDAR & " (" & strError & ")" & vbCrLf

            CrearArchivoTxt(False, "", My.Computer.FileSystem.SpecialDirectories.Desktop, instr, nomArchivo, ".txt", Nothing, False, True, "")
        End If
    End Sub

    ''' <summary>
    ''' Same filter as the punitive-interest lookups in BuscarDevengamientosPunitorios,
    ''' getClientesDevengados and GenerarND: services applicable to CLIENTE of type INTERES
    ''' PUNITORIO.
    ''' </summary>
    Private Function getListaServiciosPunitorios() As List(Of servicio)
        Dim result As List(Of servicio) = New List(Of servicio)

        result = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vAplicableA("CLIENTE") AndAlso x.vEsTipo("INTERES PUNITORIO")).ToList
        Return result
    End Function

    ''' <summary>
    ''' Returns fixed help text in HTML, with accented characters written as entities; it reads no
    ''' state.
    ''' </summary>
    Public Function getInfoHtml() As String
        Dim instr As String = ""

        instr = " <p><strong>DEVENGAMIENTO DE INTERESES PUNITORIOS</strong></p>
            <p><strong>Aclaraci&oacute;n:</strong>Todos los clientes a los que desea hacer un devengamieto de intereses punitorios deben contar con la caracter&iacute;stica <strong>DEVENGA PUNITORIOS</strong>.</p>
            <p>1- Realice la busqueda de los clientes a los que desea devengar con los siguientes filtros:</p>
            <ul>
            <li><strong>Deuda Vencida</strong>: busca los clientes&nbsp;que tengan una deuda en CTA CTE cuya fecha de vencimiento sea menor o igual a la fecha especificada.</li>
            <li><strong>Per&iacute;odo de Imputacion</strong>:&nbsp;Periodo en el que se va a realizar la imputaci&oacute;n, excluye a aquellos clientes a los que ya se le raliz&oacute; una Nota de Debito por devengamiento de intereses durante el per&iacute;odo seleccionado.</li>
            <li><strong>Importe M&iacute;nino:&nbsp;</strong>excluye a aquellos clientes en los que su deuda sea menor al importe m&iacute;nimo que se indico.</li>
            </ul>
            <p>2- Luego de realizar la b&uacute;squeda, si se encontraron resultados, en la grilla podra ver un listado de los clientes a los que puede devengar.</p>
            <p>3- Puede quitar un cliente de este listado haciendo clic derecho -&gt; <strong>Quitar</strong>.</p>
            <p>4- A la derecha de la grilla seleccione el<strong> Punto de Venta, el d&iacute;a de imputaci&oacute;n y el concepto</strong> por el cual se realizara la Nota de Debito.</p>
            <p>5- Puede exportar a excel los datos que se muestan en la grilla, haciendo clic en el boton <strong>Exportar</strong>.</p>
            <p>6- Haga clic en en boton Confirmar, se le preguntar&aacute; si desea realizar la operaci&oacute;n. Una vez confirmada,<strong> se realizara una Nota de Debito por cada cliente que figure en la grilla con los datos antes especificados.</strong></p>"

        Return instr
    End Function

    ''' <summary>
    ''' Console entry point for debit notes: today is used both as the due-date limit and as the
    ''' imputation period. The header line is written to the log file only.
    ''' </summary>
    Public Sub DevengamientoIntPunitorios()
        '******************************************************************************************************
        GuardarLog(String.Format("RESULTADOS DE LA EJECUCIÓN DEL PROCESO: DEVENGAMIENTO INTERESES PUNITORIOS - FECHA: {0}", ClsMain.FechaHora.ToString("dd-MM-yyyy hh:mm")), False)

        Dim FechaHorahoy As Date = ClsMain.FechaHoy
        Dim FechaHorahoyPeriodo As Date = ClsMain.FechaHoy
        GenerarND(FechaHorahoy, FechaHorahoyPeriodo)

        GuardarLog(vbCrLf, True)
        '******************************************************************************************************
    End Sub

    ''' <summary>
    ''' Console entry point for reminders; a value of zero or less for AVISO_VENCIMIENTO_FACTURA
    ''' means not configured, and nothing is sent.
    ''' </summary>
    Public Sub EnviarAvisoVencimientoFactura(Optional verificarCaracteristicaPunitorios As Boolean = False)
        GuardarLogAvisoVencimiento(String.Format("RESULTADOS DE LA EJECUCIÓN DEL PROCESO: AVISO VENCIMIENTO FACTURA - FECHA: {0}", ClsMain.FechaHora.ToString("dd-MM-yyyy hh:mm")), False)

        Dim DiasAviso As Integer = cfg_Configuracion.Param_AVISO_VENCIMIENTO_FACTURA
        If DiasAviso > 0 Then
            CorrerMailRecordatorioPoxVencimiento(DiasAviso, verificarCaracteristicaPunitorios)
        Else
            GuardarLogAvisoVencimiento("No se pudo ejecutar el proceso: Enviar Recordatorio del Próximo Vencimiento de la Factura. (El parametro AVISO VENCIMIENTO FACTURA no esta configurado).", True)
        End If

        GuardarLogAvisoVencimiento(vbCrLf, True)
    End Sub

    ''' <summary>
    ''' Sends a reminder for each entry returned by ObtenerProximosVencimientos, skipping clients
    ''' who were already mailed successfully today with the same template, so a second run on the
    ''' same day doesn't repeat them.
    ''' </summary>
    Public Sub CorrerMailRecordatorioPoxVencimiento(diasAntes As Integer, Optional verificarCaracteristicaPunitorios As Boolean = False)
        Dim lstLD As List(Of libro_diario) = New List(Of libro_diario)
        Dim lstVencimientos As List(Of libro_diario)
        Console.WriteLine("")
        GuardarLogAvisoVencimiento(vbCrLf & "Iniciando Proceso - Enviar Recordatorio del Próximo Vencimiento de la Factura:", True)


        Dim Plantilla As salutacion = salutacion.getPlantilla("AVISO PRÓX. VENCIMIENTO")
        ' A missing template, or one with id 0 or less, stops the whole run with an error log.
        If Not Plantilla Is Nothing AndAlso Plantilla.id > 0 Then
            Dim HoyAhora As Date = ClsMain.FechaHoy
            ' Today is used as both bounds; lstMailsClientes widens them to the start and end of
            ' the day.
            Dim lstMailsEnviados As List(Of salutacion_linea) = lstMailsClientes(Plantilla, HoyAhora, HoyAhora, True)

            Dim lstCli_MailEnviados As List(Of Integer) = lstMailsEnviados.Select(Function(x) x.cliente_id).Distinct.ToList

            ' verificarCaracteristicaPunitorios fills the usarCaracteristicaCliente parameter;
            ' with its default False the due-date search ignores the DEVENGA PUNITORIOS feature.
            lstVencimientos = ObtenerProximosVencimientos(diasAntes, lstCli_MailEnviados, verificarCaracteristicaPunitorios)

            If lstVencimientos.Any Then
                GuardarLogAvisoVencimiento(String.Format("- Se encontraron {0} cliente/s con facturas prox. a vencer.", lstVencimientos.Count), True)
                GuardarLogAvisoVencimiento("- Enviando mails:", True)

                For Each LD As libro_diario In lstVencimientos
                    Dim enviaOK As Boolean = EnviarMailRecordatorio(LD.Entidad, LD.v_ImportePeso, LD.vVencimiento)
                    ' Only failures are collected; the success count is derived as total minus
                    ' failures.
                    If Not enviaOK Then lstLD.Add(LD)
                Next
                Console.WriteLine("")

                If lstLD.Any Then
                    GuardarLogAvisoVencimiento(String.Format("- Cant. mails que no se pudieron enviar: {0}.", lstLD.Count), True)

                    ' When every mail failed, the success line is omitted.
                    If lstLD.Count < lstVencimientos.Count Then
                        GuardarLogAvisoVencimiento(String.Format("- Cant. mails enviados con éxito: {0}.", lstVencimientos.Count - lstLD.Count), True)
                    End If

                Else
                    GuardarLogAvisoVencimiento(String.Format("- Cant. mails enviados con éxito: {0}.", lstVencimientos.Count), True)
                End If
            Else
                GuardarLogAvisoVencimiento("- No se encontraron clientes con facturas próx. a vencer.", True)
            End If
        Else
            GuardarLogAvisoVencimiento(String.Format("- Error: No se encontro una plantilla de tipo: {0} para realizar esta operación.", "AVISO PRÓX. VENCIMIENTO"), True)
        End If
    End Sub

    ''' <summary>
    ''' Returns debts due exactly diasPrevios days from today. On the configured punitive due day,
    ''' it also returns punitive-interest candidates, excluding clients already listed or
    ''' blacklisted. Example: with diasPrevios 5 and DIA_VENCIMIENTO_DEVENGAMIENTO_PUNITORIOS 10, a
    ''' run on the 5th of a month yields a fechaVto on day 10, so both lists are returned.
    ''' </summary>
    Public Function ObtenerProximosVencimientos(diasPrevios As Integer, Optional blackLstClienteIds As List(Of Integer) = Nothing, Optional usarCaracteristicaCliente As Boolean = True) As List(Of libro_diario)
        Dim lstResult As List(Of libro_diario) = New List(Of libro_diario)

        Dim hoy As Date = ClsMain.FechaHoy
        Dim fechaVto As Date = hoy.AddDays(diasPrevios)

        Dim lstFPsCtaCte As List(Of forma_pago) = ClsEnumerados.Instancia.Formas_Pago.FindAll(Function(x) x.aplicable.ToUpper.Contains("CLIENTE") AndAlso x.tipo = "CTA CTE")

        Dim lstCta_Madres_Ids As List(Of Integer) = lstFPsCtaCte.Select(Function(x) x.Cuenta.madre_id).Distinct.ToList

        Dim idCaracteristica As Integer = 0
        If usarCaracteristicaCliente Then
            Dim lstCar As List(Of caracteristica) = caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", getConn)
            If lstCar.Where(Function(x) x.descripcion.ToUpper = "SI").Count > 0 Then
                idCaracteristica = caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", getConn).Where(Function(x) x.descripcion.ToUpper = "SI").First.id
            Else
                ' When the feature is required but has no SI option, the search is abandoned and
                ' an empty list is returned.
                GuardarLogAvisoVencimiento("Atención: No se pudo realizar la busqueda porque no se encontro la Caracteristica CLIENTE.DEVENGA PUNITORIOS", True)
                Return lstResult
            End If
        End If

        ' fechaVto is passed as both bounds, with no minimum amount, together with the feature id
        ' (0 when not required) and the caller's blacklist.
        lstResult = libro_diario.FillListByDeudas(getConn, lstCta_Madres_Ids, fechaVto, fechaVto, 0, Nothing, idCaracteristica, blackLstClienteIds)

        'verifico si hoy es el dia en el que se hace el recordatorio para intereses punitorios
        Dim diaVto As Integer = cfg_Configuracion.Param_DIA_VENCIMIENTO_DEVENGAMIENTO_PUNITORIOS

        If diaVto = fechaVto.Day Then
            Dim minAmount As Decimal = cfg_Configuracion.Param_DEUDA_MINIMA_PUNITORIOS
            ' Customers already found with debt due on fechaVto, plus the received blacklist, are
            ' passed as the blacklist, so none is added twice.
            Dim ldBlkLst As List(Of Integer) = lstResult.Select(Function(l) l.entidad_id).ToList
            If blackLstClienteIds IsNot Nothing Then ldBlkLst.AddRange(blackLstClienteIds)

            ' This lookup always requires the DEVENGA PUNITORIOS feature and uses the configured
            ' minimum debt, even when the first search did not use the feature.
            Dim lstLd_Punitorios As List(Of libro_diario) = BuscarDevengamientosPunitorios(fechaVto, minAmount, fechaVto, True, ldBlkLst)

            If lstLd_Punitorios.Any Then
                lstResult.AddRange(lstLd_Punitorios)
            End If
        End If

        Return lstResult
    End Function

    ''' <summary>
    ''' Sends one reminder through the AVISO PRÓX. VENCIMIENTO template and returns whether it
    ''' succeeded. An omitted vencimientoDeuda is Date's default value and is still formatted into
    ''' the mail text.
    ''' </summary>
    Private Function EnviarMailRecordatorio(Cliente As entidad, Optional importeDeuda As Decimal = 0, Optional vencimientoDeuda As Date = Nothing) As Boolean
        Dim result As Boolean = False
        Dim retornoFmt As String = ""
        Dim strImporteDeuda As String = String.Format("{0:n2}", importeDeuda)
        Dim venimientoDeuda_string As String = vencimientoDeuda.ToString("dd/MM/yyyy")

        ' result starts False and is read after this call, which is the only place that can set
        ' it.
        modEntidad.ClsCampaniaComunicacion.EnviarPlantillaAvisoVencimiento(Cliente.id, "AVISO PRÓX. VENCIMIENTO", strImporteDeuda, venimientoDeuda_string, result, retornoFmt)

        Dim Limite As Integer = cfg_Configuracion.Param_LIMITE_ENVIO_MAILS_POR_HORA
        'Limite por hora

        If Limite > 0 Then
            ' Spaces sends evenly to stay under the hourly limit. Example: a limit of 120 gives
            ' 3600 / 120 = 30 seconds, so the thread sleeps 30000 ms after every attempt,
            ' successful or not. A limit of 0 or less means no pause.
            Dim tiempoPorAccionSeg As Double = 3600 / Limite
            Dim tiempoPorAccionMilisec As Double = tiempoPorAccionSeg * 1000
            Threading.Thread.Sleep(tiempoPorAccionMilisec)
        End If

        Dim logStr As String = String.Format(" {0} - email: {1}", Cliente.AyN, Cliente.v_FirstMail)

        If result Then
            GuardarLogAvisoVencimiento(String.Format("Se envío el mail correctamente a {0}", logStr), True)

            Return True
        Else
            ' A failure is logged only when the service returned a message; otherwise the caller
            ' just counts it.
            If Not String.IsNullOrWhiteSpace(retornoFmt) Then GuardarLogAvisoVencimiento(String.Format("{0} - cliente: {1}", retornoFmt, Cliente.AyN), True)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns the template's mail lines between the start of desde and the end of hasta. With
    ''' seEnvio it returns lines sent successfully in that span; otherwise it returns failed lines,
    ''' one per invoice, leaving out invoices that have a successful line in the same span.
    ''' </summary>
    Private Function lstMailsClientes(plantilla As salutacion, desde As DateTime, hasta As DateTime, seEnvio As Boolean) As List(Of salutacion_linea)
        Dim hoy_desde As DateTime = FechaHoraDesdeInicio(desde)
        Dim hoy_hasta As DateTime = FechaHoraHastaFin(hasta)
        Dim lstSalutacioneEnviadas As List(Of salutacion_linea) = salutacion_linea.FillListByFecha(getConn, hoy_desde, hoy_hasta, plantilla.id)
        ' Keeps the unfiltered list; Where below builds a new list, so this still holds every line
        ' for the success check in the loop.
        Dim lstMailNoEnviados As List(Of salutacion_linea) = lstSalutacioneEnviadas
        If seEnvio = True Then
            lstSalutacioneEnviadas = lstSalutacioneEnviadas.Where(Function(x) String.IsNullOrWhiteSpace(x.getAdicional("correo_no_enviado")) AndAlso x.vEnviado AndAlso x.fechahora_envio >= hoy_desde).ToList
            Return lstSalutacioneEnviadas

        Else
            lstSalutacioneEnviadas = lstSalutacioneEnviadas.Where(Function(x) Not String.IsNullOrWhiteSpace(x.getAdicional("correo_no_enviado")) AndAlso Not x.vEnviado AndAlso x.fecha_salutacion >= hoy_desde).ToList
            'Obtengo mail no enviados

            Dim lstNoEnviaronAhora As List(Of salutacion_linea) = New List(Of salutacion_linea)
            For Each item As salutacion_linea In lstSalutacioneEnviadas
                ' A failed line is kept only if no line of the same invoice was sent successfully
                ' and no failed line of that invoice has already been taken, so each invoice
                ' appears at most once.
                If Not lstMailNoEnviados.Exists(Function(x) x.factura_id = item.factura_id AndAlso (String.IsNullOrWhiteSpace(x.getAdicional("correo_no_enviado")) And x.vEnviado)) AndAlso Not lstNoEnviaronAhora.Exists(Function(x) x.factura_id = item.factura_id) Then
                    lstNoEnviaronAhora.Add(item)
                End If
            Next
            Return lstNoEnviaronAhora
        End If
    End Function

    ''' <summary>
    ''' Runs the whole debit process in console mode. It excludes clients with a punitive note in
    ''' the month of periodo, searches for debts due up to vencimiento, and generates the notes with
    ''' mailing and frequency control on. periodo is also the imputation date of every note.
    ''' </summary>
    Public Sub GenerarND(vencimiento As Date, periodo As Date)
        Console.WriteLine("")
        GuardarLog(vbCrLf & "Iniciando Proceso - Generar Nota de Debito a los Clientes:", True)

        Dim ErrMsg As String = ""

        Dim lstSer_Intereses As List(Of servicio) = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vAplicableA("CLIENTE") AndAlso x.vEsTipo("INTERES PUNITORIO")).ToList

        Dim Servicio As New servicio
        Dim error_Cliente_Fecha As String = ""
        Dim lstClientesDevengados As List(Of entidad) = getClientesDevengados(periodo, error_Cliente_Fecha)
        Dim lstClientesDevengadosIds As List(Of Integer) = lstClientesDevengados.Select(Function(x) x.id).Distinct.ToList

        ' Any error from getClientesDevengados (missing concept or payment form) stops the process
        ' before searching.
        If String.IsNullOrWhiteSpace(error_Cliente_Fecha) Then
            Dim lstCaracterisca As List(Of caracteristica) = caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", ClsVariablesSesion.Instancia.getConn)

            If lstCaracterisca.Where(Function(x) x.descripcion.ToUpper = "SI").Count > 0 Then
                Dim minAmount As Decimal = cfg_Configuracion.Param_DEUDA_MINIMA_PUNITORIOS
                ' Sets the shared list that GenerarNDebitoDevengamiento then iterates.
                lstLibroDiario = BuscarDevengamientosPunitorios(vencimiento, minAmount, periodo, True, lstClientesDevengadosIds)

            Else
                GuardarLog("- No se pudo realizar la búsqueda porque no se encontro la caracteristica CLIENTE.DEVENGA PUNITORIOS ", True)
                Exit Sub
            End If

            If lstLibroDiario.Any Then
                'buscar Ptovta por el tipo de comprobante - NOTA DE DEBITO
                Dim ptoVta As New pto_vta
                ' The first point of sale that is not conciliado and carries the COMPROBANTE =
                ' NOTA DE DEBITO setting is used for every note.
                Dim lstPuntosVta As List(Of pto_vta) = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(x) x.conciliado = False AndAlso x.hasAdicional("COMPROBANTE", "NOTA DE DEBITO")).ToList
                If lstPuntosVta.Any Then
                    ptoVta = lstPuntosVta.First

                    If lstSer_Intereses.Any Then
                        Servicio = lstSer_Intereses.First

                        ' Console output, mail and ND control are all on, so each client also goes
                        ' through verificarNDCliente and ControlarCtaCte.
                        GenerarNDebitoDevengamiento(periodo, Servicio, ptoVta, True, True, True)
                    Else
                        GuardarLog("- No se encontro un Concepto del tipo INTERES PUNITORIO, aplicable a CLIENTE para poder realizar esta operación.", True)
                    End If
                Else
                    GuardarLog("- No se encontro un Pto. Vta. aplicable para realizar esta operación (No Conciliado y COMPROBANTE=NOTA DE DEBITO).", True)
                End If

            Else
                GuardarLog("- No se encontraron clientes a los que se le deba generar intereses punitorios.", True)
            End If
        Else
            GuardarLog("- " & error_Cliente_Fecha, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the client may get a new note: when there is no punitive note in the last
    ''' 60 days, or when the first one returned is dated on or before today minus
    ''' DIAS_LIMITE_DEVENGAMIENTO_PUNITORIOS. Example: with a limit of 30, a note from 45 days ago
    ''' allows another, one from 10 days ago doesn't. With a limit above 60, any note found is newer
    ''' than the cutoff, so the result is False.
    ''' </summary>
    Private Function verificarNDCliente(Entidad As entidad, lstFP As List(Of forma_pago), lstServicios As List(Of servicio)) As Boolean
        Dim vuelveAGenerar As Boolean = False

        Dim lstEnt As New List(Of Integer)
        lstEnt.Add(Entidad.id)

        Dim hoy As Date = ClsMain.FechaHoy
        Dim majoraHoy As Date = hoy.AddDays(-60)

        Dim lstND_Cliente As List(Of factura) = factura.FillListByTipoFactura(getConn, lstEnt, lstFP.Select(Function(x) x.id).ToList, "NOTA DE DEBITO", lstServicios.Select(Function(X) X.id).ToList, Nothing, majoraHoy, hoy)

        If lstND_Cliente.Count = 0 Then
            vuelveAGenerar = True

        ElseIf lstND_Cliente.Count >= 1 Then
            'x dias maximos que se le va a generar una ND al cliente
            Dim dias As Integer = cfg_Configuracion.Param_DIAS_LIMITE_DEVENGAMIENTO_PUNITORIOS
            dias = dias * -1
            Dim fechaDesdeParam As Date = FechaHoraDesdeInicio(hoy.AddDays(dias))
            ' The note compared is the first one in the order the query returns; both dates are
            ' taken to the start of their day before comparing.
            Dim fechaAlta_FacturaDevengada As Date = FechaHoraDesdeInicio(lstND_Cliente.First.fecha)

            If fechaAlta_FacturaDevengada <= fechaDesdeParam Then
                vuelveAGenerar = True

            Else
                vuelveAGenerar = False
            End If
        End If

        Return vuelveAGenerar
    End Function

    ''' <summary>
    ''' Disables the client's current account (cupo set to 0) when the client has at least two
    ''' punitive notes and no receipts in the last 60 days and still has a cupo above 0. Returns
    ''' True only if the update committed.
    ''' </summary>
    Private Function ControlarCtaCte(Cliente As cliente, lstFP As List(Of forma_pago), lstServicios As List(Of servicio)) As Boolean
        Dim lstEnt As New List(Of Integer)
        lstEnt.Add(Cliente.id)

        Dim CtaCteDeshabilitada As Boolean = False

        Dim hoy As Date = ClsMain.FechaHoy
        Dim majoraHoy As Date = hoy.AddDays(-60)

        Dim lstND_Cliente As List(Of factura) = factura.FillListByTipoFactura(getConn, lstEnt, lstFP.Select(Function(x) x.id).ToList, "NOTA DE DEBITO", lstServicios.Select(Function(X) X.id).ToList, Nothing, majoraHoy, hoy)

        If lstND_Cliente.Count() >= 2 Then
            Dim lstPagos As List(Of recibo) = recibo.FillListByDateClientes(getConn, lstEnt, majoraHoy, hoy, Nothing)

            ' A client whose cupo is already 0 is left alone, so repeated runs don't disable it
            ' again or count it twice.
            If lstPagos.Count() = 0 And Cliente.cupo > 0 Then
                'inhabilitar cta cte
                Dim strMsj As String = ""
                CtaCteDeshabilitada = InhabilitarCtaCte(Cliente, strMsj)
                GuardarLog("- " & strMsj, True)
            End If
        End If

        Return CtaCteDeshabilitada
    End Function

    ''' <summary>
    ''' Sets cupo to 0 and saves the client in its own transaction; on failure it rolls back,
    ''' returns False and describes the error in strMsj, so callers can log it in either case.
    ''' </summary>
    Private Function InhabilitarCtaCte(Cliente As cliente, ByRef strMsj As String) As Boolean
        IniciarTrn()

        Try
            ' cupo is changed on the object before the update, so after a failed save the object
            ' in memory can still show 0.
            Cliente.cupo = 0
            Cliente.Update(getConn, gettrn)

            gettrn.Commit()

            strMsj = String.Format("La CTA. CTE. del cliente {0} ha sido inhabilitada.", Cliente.AyN)
            Return True

        Catch ex As Exception
            gettrn.Rollback()
            strMsj = String.Format("Ocurrio un error al intentar inhabilitar la CTA. CTE. del ciente {0}: ({1}).", Cliente.AyN, ex.Message)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Always writes to the daily debit-process log in the LOG Devengamiento Punitorios folder on
    ''' the Desktop; mostrarPorConsola only controls the copy to the console.
    ''' </summary>
    Private Sub GuardarLog(strLog As String, Optional mostrarPorConsola As Boolean = True)
        If mostrarPorConsola Then
            Console.WriteLine(strLog)
        End If

        Dim rutaArchivo As String = My.Computer.FileSystem.SpecialDirectories.Desktop & "\LOG Devengamiento Punitorios"
        Dim nomArchivo As String = String.Format("{0} log_devengamiento_punitorios.txt", ClsMain.FechaHoy.ToString("dd-MM-yyyy"))
        CrearArchivoTxt(False, "", rutaArchivo, String.Format("{0} {1}", strLog, vbCrLf), nomArchivo, ".txt", Nothing, False, True, "")
    End Sub

    ''' <summary>
    ''' Same as GuardarLog, but writes to the daily reminder log file in the same Desktop folder, so
    ''' the two processes keep separate files.
    ''' </summary>
    Private Sub GuardarLogAvisoVencimiento(strLog As String, Optional mostrarPorConsola As Boolean = True)
        If mostrarPorConsola Then
            Console.WriteLine(strLog)
        End If

        Dim rutaArchivo As String = My.Computer.FileSystem.SpecialDirectories.Desktop & "\LOG Devengamiento Punitorios"
        Dim nomArchivo As String = String.Format("{0} log_aviso_vencimiento_factura.txt", ClsMain.FechaHoy.ToString("dd-MM-yyyy"))
        CrearArchivoTxt(False, "", rutaArchivo, String.Format("{0} {1}", strLog, vbCrLf), nomArchivo, ".txt", Nothing, False, True, "")
    End Sub

#End Region

End Class
