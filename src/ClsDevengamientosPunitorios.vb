' Charges penalty interest to customers with overdue current-account debt by issuing one debit
' note per debt row, and emails reminders for invoices about to fall due. The accrual path runs
' DevengamientoIntPunitorios, then GenerarND, which excludes customers already charged this month
' through getClientesDevengados, fills lstLibroDiario with BuscarDevengamientosPunitorios and
' hands it to GenerarNDebitoDevengamiento. That method builds, persists and optionally mails each
' note in its own transaction and may disable the customer's credit. The reminder path runs
' EnviarAvisoVencimientoFactura, CorrerMailRecordatorioPoxVencimiento, ObtenerProximosVencimientos
' and then EnviarMailRecordatorio, which waits between sends. Both paths write dated text logs
' into a desktop folder.
Option Compare Text
Imports modEntidad
Imports modEntities
Imports modServicios
Imports modFunciones
Imports MySql.Data.MySqlClient
Imports System.Windows.Forms


''' <summary>
''' Its only instance state is lstLibroDiario, the rows to charge. GenerarNDebitoDevengamiento reads
''' it, so it must be set, as GenerarND does, before that method runs.
''' </summary>
Public Class ClsDevengamientosPunitorios
    Inherits ClsMain

#Region "PROPIEDADES"

    ''' <summary>
    ''' Backing field for lstLibroDiario; it stays Nothing until the property is first read or set.
    ''' </summary>
    Private _lstLibroDiario As List(Of libro_diario)
    Public Property lstLibroDiario() As List(Of libro_diario)
        Get
            ' Lazy creation means the getter never returns Nothing. Assigning Nothing through the
            ' setter just yields a fresh empty list on the next read.
            If _lstLibroDiario Is Nothing Then _lstLibroDiario = New List(Of libro_diario)
            Return _lstLibroDiario
        End Get
        Set(ByVal value As List(Of libro_diario))
            _lstLibroDiario = value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Finds the customers whose current-account debt qualifies for penalty interest. It gathers
    ''' three inputs and delegates the query to libro_diario.FillListDevengamientoIntereses: the
    ''' parent account ids of customer CTA CTE payment methods, the ids of customer penalty-interest
    ''' services and, optionally, the id of the "SI" value of the CLIENTE.DEVENGA PUNITORIOS
    ''' characteristic. blacklistClientesIds passes straight through, which is how callers drop
    ''' customers already charged or already reminded.
    ''' </summary>
    Public Function BuscarDevengamientosPunitorios(ByRef vencimiento As Date, ByVal importeMin As Decimal, _
                                                   ByVal fechaImputacion As Date, _
                                                   Optional ByVal usarCaracteristicaCliente As Boolean = True, _
                                                   Optional ByVal blacklistClientesIds As List(Of Integer) = Nothing) As List(Of libro_diario)
        Dim ltsDev As New List(Of libro_diario)

        ' With Option Compare Text in effect, the tipo = "CTA CTE" test ignores case. No branch or
        ' currency filter is applied here, unlike the payment-method lists built for issuing
        ' notes.
        Dim lstFormasPagoBase As List(Of forma_pago) = ClsEnumerados.Instancia.Formas_Pago.FindAll(Function(x) x.aplicable.ToUpper.Contains("CLIENTE") AndAlso x.tipo = "CTA CTE")
        ' Distinct collapses payment methods that share a parent account, so each parent id is
        ' passed once.
        Dim lstParentsFPCta As List(Of Integer) = lstFormasPagoBase.Select(Function(x) x.Cuenta.madre_id).Distinct.ToList
        ' These are the same service filters as getListaServiciosPunitorios, rebuilt here from the
        ' cached enumerations.
        Dim lstServiciosPunitorios As List(Of servicio) = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vAplicableA("CLIENTE") AndAlso x.vEsTipo("INTERES PUNITORIO")).ToList
        ' Stays 0 when usarCaracteristicaCliente is False or when no characteristic value reads
        ' "SI". In both cases 0 is what reaches the query.
        Dim ServInteresPunitorioId As Integer = 0
        If usarCaracteristicaCliente Then
            Dim lstcaracteristicas As List(Of caracteristica) = caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", getConn)
            ' The characteristic list is fetched a second time to take the id of the first value
            ' whose description is "SI".
            If lstcaracteristicas.Where(Function(x) x.descripcion.ToUpper = "SI").Count > 0 Then ServInteresPunitorioId = caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", getConn).Where(Function(x) x.descripcion.ToUpper = "SI").First.id
        End If


        ' The Nothing arguments and the literal False are passed positionally. vencimiento and
        ' fechaImputacion go through unchanged, together with the minimum amount and the list of
        ' penalty service ids.
        ltsDev = libro_diario.FillListDevengamientoIntereses(getConn, lstParentsFPCta,
                                                             Nothing, vencimiento,
                                                             importeMin,
                                                             ServInteresPunitorioId, _
                                                             lstServiciosPunitorios.Select(Function(x) x.id).ToList, _
                                                             Nothing, fechaImputacion, False, blacklistClientesIds)

        Return ltsDev
    End Function

    ''' <summary>
    ''' Issues one type B debit note for each row in lstLibroDiario, which must already be filled.
    ''' mostrarPorConsola switches between a progress window with message boxes and console output
    ''' with log files. controlarND turns on the repeat-charge check and the credit disabling.
    ''' enviarMail only takes effect inside the controlarND branch, after a successful commit.
    ''' </summary>
    Public Sub GenerarNDebitoDevengamiento(ByVal fechaImputacion As Date, _
                                           ByVal Concepto As servicio, _
                                           ByVal PtoVta As pto_vta, _
                                           Optional mostrarPorConsola As Boolean = False, _
                                           Optional enviarMail As Boolean = False, _
                                           Optional controlarND As Boolean = False)
        ' Holds the entities whose current account ControlarCtaCte disabled. Only its count is
        ' used, in the console summary.
        Dim lstLDEntidadesUnicas As New List(Of entidad)
        Dim lstLDConError As New List(Of libro_diario)
        Dim lstLDGenerados As New List(Of libro_diario)

        ' Keeps only customer CTA CTE payment methods enabled for the session's branch and in the
        ' same currency as the concept's account, so the note's payment matches its line. The
        ' plain And operators evaluate every condition.
        Dim lstFormaPagoCta As List(Of forma_pago) = ClsEnumerados.Instancia.Formas_Pago.Where(Function(f) f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) _
                                                    And f.aplicable.ToUpper.Contains("CLIENTE") And f.tipo = "CTA CTE" And f.moneda_id = Concepto.Cuenta.moneda_id).ToList
        ' With no matching payment method, nothing is issued and only a message is shown or
        ' logged.
        If lstFormaPagoCta.Any Then
            ' The form, bar and label are created in both modes but only shown outside console
            ' mode. In console mode they stay unused.
            Dim FrmPb As New Form
            Dim pb As New ProgressBar
            Dim lblProgreso As New Label

            If Not mostrarPorConsola Then
                FrmPb = FormularioProgreso(pb, lblProgreso)
                ' The bar's maximum is the row count. Only rows with a positive amount advance it,
                ' so skipped zero-amount rows leave it short of the maximum.
                pb.Maximum = lstLibroDiario.Count
                FrmPb.Show()
            End If

            ' The first matching payment method is used for every note in the run.
            Dim FormaPago As forma_pago = lstFormaPagoCta.First
            ' The loop runs only if a customer penalty-interest service exists; otherwise the
            ' message at the end of this branch is reported.
            Dim lstServiciosPunitorios As List(Of servicio) = getListaServiciosPunitorios()

            If lstServiciosPunitorios.Any Then
                For Each LD As libro_diario In lstLibroDiario
                    ' Concepto.importe acts as a percentage of the row's debt in pesos, rounded to
                    ' cents. A rate of 3 on a debt of 12345.67 gives 370.3701, which rounds to
                    ' 370.37. Math.Round defaults to rounding half to even, so 0.125 becomes 0.12.
                    Dim ImportePunitorio As Decimal = Math.Round(((Concepto.importe * LD.v_ImportePeso) / 100), 2)
                    ' Amounts of zero or less, for example a zero rate or a rounding result of
                    ' 0.00, go to the error list in the Else branch instead of producing a note.
                    If ImportePunitorio > 0 Then
                        Dim ClienteNotaDebito As entidad = LD.Entidad
                        Dim nrofac As String
                        Dim FNC As New ClsFacturaVta
                        FNC.Factura = Nothing
                        With FNC.Factura
                            'Datos Generales Factura / NC / ND
                            .tipo_factura = "NOTA DE DEBITO"
                            ' The number comes from ReturnLastNro for the session branch, letter B
                            ' and this point of sale, left-padded with zeros to 8 digits.
                            nrofac = CerosAIzq(FNC.Factura.ReturnLastNro(ClsVariablesSesion.Instancia.Sucursal.id, "B", False, PtoVta.id), 8, "0", True)
                            .fecha = fechaImputacion
                            .vencimiento = fechaImputacion
                            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
                            .Entidad = ClienteNotaDebito
                            .entidad_id = ClienteNotaDebito.id
                            .Usuario = ClsVariablesSesion.Instancia.Usuario
                            .usuario_id = ClsVariablesSesion.Instancia.Usuario.id
                            .tipo = "B"
                            ' The padded number is parsed back to an integer and padded again,
                            ' then prefixed with the point of sale. A value of 124 becomes
                            ' "<vNro>-00000124".
                            .nro_factura = PtoVta.vNro & "-" & CerosAIzq(CInt(nrofac), 8, 0, True)
                            .pto_vta_id = PtoVta.id
                            .lst_FacturaLinea = Nothing

                            ' Single line, quantity 1, priced at the computed interest and in the
                            ' currency of the concept's account.
                            Dim FL As New factura_linea

                            FL.descripcion = String.Format("{0}", Concepto.descripcion)
                            FL.precio = ImportePunitorio
                            FL.servicio_id = Concepto.id
                            FL.moneda_id = Concepto.Cuenta.moneda_id
                            FL.cantidad = 1

                            ' group_concat_id holds the row's record ids separated by commas. An
                            ' empty or non-numeric entry makes CInt throw, and because this runs
                            ' before the Try below, that exception is not handled per row.
                            Dim listaFacturasIds As List(Of Integer) = LD.group_concat_id.Split(",").Select(Function(p) CInt(p)).ToList

                            ' Of the records for those ids, only sale invoices are kept as
                            ' candidates for linking the note.
                            Dim lstFacturas As List(Of factura) = factura.FillListByProcesoIds(listaFacturasIds, getConn).FindAll(Function(x) x.tipo_factura = "VENTA").ToList

                            ' Fallback order when the row links no sale: the customer's latest
                            ' sale with these payment methods as of fechaImputacion, then the
                            ' latest debit note.
                            If lstFacturas.Count = 0 Then
                                lstFacturas = factura.FillListUltimaFactura(getConn, New List(Of Integer) From {LD.entidad_id}, lstFormaPagoCta.Select(Function(x) x.id).ToList, fechaImputacion, "VENTA")

                                If lstFacturas.Count = 0 Then
                                    lstFacturas = factura.FillListUltimaFactura(getConn, New List(Of Integer) From {LD.entidad_id}, lstFormaPagoCta.Select(Function(x) x.id).ToList, fechaImputacion, "NOTA DE DEBITO")
                                End If
                            End If

                            If Not lstFacturas Is Nothing AndAlso lstFacturas.Any Then
                                ' OrderByDescending is stable, so among invoices on the same date
                                ' the earliest one in the returned list counts as the latest.
                                lstFacturas = lstFacturas.OrderByDescending(Function(fln) fln.fecha).ToList
                                Dim ultimaFactura As Integer = lstFacturas.First.id
                                ' The note is linked to the first line of the newest candidate
                                ' invoice.
                                Dim lstFL As List(Of factura_linea) = factura_linea.FillListByFactura(ultimaFactura, getConn)
                                ' Only Nothing is checked here. An empty line list would make
                                ' First throw, outside the Try.
                                If Not lstFL Is Nothing Then
                                    ' The cred_deb record and the new line reference each other,
                                    ' tying the debit note line to the original invoice line.
                                    Dim CD As New cred_deb
                                    CD.factura_linea_id = lstFL.First.id
                                    CD.Cred_Deb_Linea = FL
                                    FL.CredDeb = CD
                                End If
                            End If

                            .lst_FacturaLinea.Add(FL)
                            ' The whole amount is charged to the account as one installment due on
                            ' the imputation date, with no surcharge.
                            With FNC.Pago
                                .importe = FL.precio
                                .recargo = 0
                                .Forma_pago = FormaPago
                                .forma_pago_id = FormaPago.id
                                .PagoCtaCte.Pago = FNC.Pago
                                .PagoCtaCte.pago_id = FNC.Pago.id
                                .PagoCtaCte.cuotas = 1
                                .PagoCtaCte.vencimiento = fechaImputacion
                            End With
                            ' The payment and the invoice are linked both ways before the payment
                            ' is added to the invoice's payment list.
                            FNC.Pago.Factura = FNC.Factura
                            FNC.Factura.lst_Pago.Add(FNC.Pago)
                        End With

                        ' Each note gets its own transaction, so a failure on one row does not
                        ' undo the notes already committed.
                        IniciarTrn()
                        ' Set only after a commit, so the Catch below does not roll back a
                        ' transaction that is already committed.
                        Dim confirmado As Boolean = False
                        Try
                            If controlarND Then
                                ' If the customer was charged too recently, the transaction is
                                ' rolled back. The row then counts neither as generated nor as an
                                ' error, and nothing is logged for it.
                                If verificarNDCliente(LD.Entidad, lstFormaPagoCta, lstServiciosPunitorios) Then
                                    FNC.PersistirNotaCredDeb(Nothing, "")
                                    gettrn.Commit()
                                    confirmado = True
                                    lstLDGenerados.Add(LD)
                                    If mostrarPorConsola Then GuardarLog($"- Se ha generado correctamente la ND {FNC.Factura.nro_factura} correspondiente a {LD.vEntidadAyN}.")
                                    ' The receipt is generated and mailed only after the commit,
                                    ' so a mailing failure is logged and never undoes the note.
                                    If enviarMail Then
                                        Dim strError As String = ""
                                        FNC.GenerarComprobanteND(strError)
                                        If Not String.IsNullOrEmpty(strError) Then
                                            GuardarLog("- " & strError)
                                        End If
                                    End If
                                    ' After the note is saved, the customer's credit may be set to
                                    ' zero in a separate transaction. Only a successful disabling
                                    ' is recorded.
                                    If ControlarCtaCte(LD.Entidad.Cliente, lstFormaPagoCta, lstServiciosPunitorios) Then
                                        lstLDEntidadesUnicas.Add(LD.Entidad)
                                    End If
                                Else
                                    gettrn.Rollback()
                                End If
                            Else
                                ' Without controlarND there is no repeat check, mail or credit
                                ' control; the note is simply saved and counted.
                                FNC.PersistirNotaCredDeb(Nothing, "")
                                gettrn.Commit()
                                lstLDGenerados.Add(LD)
                            End If

                        Catch ex As Exception
                            If Not confirmado Then gettrn.Rollback()
                            ' An error after the commit is only logged; the note stays counted as
                            ' generated. In screen mode, errors go to the desktop file with the
                            ' exception text. In console mode only the customer is logged, without
                            ' ex.Message, and the row is added to lstLDConError.
                            If confirmado Then
                                GuardarLog($"- Error posterior a la ND del cliente {LD.vEntidadAyN}: {ex.Message}")
                            ElseIf Not mostrarPorConsola Then
                                lstLDConError.Add(LD)
                                ' Passing the running error count as the line number makes the
                                ' first error, count 1, write the file header.
                                GuardarMsjError(LD, lstLDConError.Count, ex.Message, fechaImputacion, Concepto)
                            Else
                                lstLDConError.Add(LD)
                                GuardarLog($"Error: no se pudo generar la ND para el cliente {LD.vEntidadAyN}")
                            End If
                        End Try
                        ' DoEvents lets the progress window repaint while this loop holds the UI
                        ' thread.
                        If Not mostrarPorConsola Then
                            pb.Value += 1
                            lblProgreso.Text = "Guardando Registros: " & pb.Value & " de " & pb.Maximum
                            Application.DoEvents()
                        End If
                    Else
                        ' Zero-amount rows count as errors and are reported with the customer's
                        ' name.
                        lstLDConError.Add(LD)
                        Dim strError As String = $"No se puede generar la ND por un importe de $ 0.00 para el cliente {LD.vEntidadAyN}"
                        If Not mostrarPorConsola Then
                            GuardarMsjError(LD, lstLDConError.Count, strError, fechaImputacion, Concepto)
                        Else
                            GuardarLog(strError)
                        End If
                    End If
                Next

                ' Closed only in screen mode, because that is the only mode where the form was
                ' shown.
                If Not mostrarPorConsola Then FrmPb.Close()

                Dim mensaje As String = ""
                ' Only non-empty counts are added. In screen mode, a run with neither successes
                ' nor errors shows an empty message box.
                If lstLDGenerados.Count > 0 Then mensaje += $"- {lstLDGenerados.Count} Nota/s de Debito se han guardado con éxito." & vbCrLf
                If lstLDConError.Count > 0 Then mensaje += $"- {lstLDConError.Count} Nota/s de Debito no se han podido guardar.{vbCrLf}Se genero un archivo en el Escritorio con más detalles sobre este error."

                If Not mostrarPorConsola Then
                    MessageBox.Show(mensaje, My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' In console mode an empty run is reported explicitly, and disabled accounts
                    ' are counted.
                    If lstLDGenerados.Count = 0 AndAlso lstLDConError.Count = 0 Then mensaje = "- No se encontraron clientes a los que se le deba generar intereses punitorios."
                    GuardarLog($"{vbCrLf} {mensaje}")
                    If lstLDEntidadesUnicas.Count > 0 Then
                        GuardarLog($"- CTA. CTE. Inhabilitadas: {lstLDEntidadesUnicas.Count}")
                    End If
                End If
            Else

                ' Reached when no customer penalty-interest service exists, even though a payment
                ' method was found.
                Dim strMsj$ = "No se ha encontrado un Concepto de tipo INTERES PUNITORIO, aplicable a CLIENTE para poder realizar esta operación."
                If Not mostrarPorConsola Then
                    MessageBox.Show(strMsj, My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    GuardarLog(strMsj)
                End If
            End If
        Else
            ' Reached when the session branch has no customer CTA CTE payment method in the
            ' concept's currency.
            Dim strMsj As String = "No se ha encontrado una forma de pago de tipo CTA. CTE., aplicable a CLIENTE para realizar esta operación."
            If Not mostrarPorConsola Then
                MessageBox.Show(strMsj, My.Resources.Resources.ATENCION, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                GuardarLog(strMsj)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the customers that already have a penalty debit note in the calendar month of
    ''' periodo, so GenerarND can exclude them. On any configuration problem it fills strError and
    ''' returns an empty list.
    ''' </summary>
    Public Function getClientesDevengados(ByVal periodo As Date, Optional ByRef strError As String = "") As List(Of entidad)
        Dim Desde As Date = DateSerial(periodo.Year, periodo.Month, 1)
        ' Day 0 of the next month is the last day of this month. For December, month 13 rolls over
        ' into the next year and day 0 gives December 31. In a leap-year February it gives the
        ' 29th.
        Dim Hasta As Date = DateSerial(periodo.Year, periodo.Month + 1, 0)

        'Busco los clientes a los que ya se le devengo interes punitorio en el periodo seleccionado
        Dim lstEntidades As New List(Of entidad)

        Dim lstServicios As List(Of servicio) = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vAplicableA("CLIENTE") AndAlso x.vEsTipo("INTERES PUNITORIO")).ToList

        Dim servicio As New servicio
        ' The first penalty service's account currency decides which payment methods are searched,
        ' while every penalty service id is used as a filter.
        If lstServicios.Any Then
            servicio = lstServicios.First
            Dim lstFormasPagoNDebito As List(Of forma_pago) = ClsEnumerados.Instancia.Formas_Pago.Where(Function(f) f.lst_forma_pago_sucursal.Exists(Function(x) x.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id) _
                                                                                   And f.aplicable.ToUpper.Contains("CLIENTE") And f.tipo = "CTA CTE" And f.moneda_id = lstServicios.First.Cuenta.moneda_id).ToList
            If lstFormasPagoNDebito.Any Then
                ' Passing Nothing for the customer list searches debit notes for all customers
                ' within Desde to Hasta.
                Dim facturasPunitorios As List(Of factura) = factura.FillListByTipoFactura(getConn, _
                                                                                           Nothing, _
                                                                                           lstFormasPagoNDebito.Select(Function(x) x.id).ToList, _
                                                                                           "NOTA DE DEBITO", _
                                                                                           lstServicios.Select(Function(X) X.id).ToList, _
                                                                                           Nothing, _
                                                                                           Desde, Hasta)
                ' One entity per note, so a customer charged twice appears twice. GenerarND
                ' removes duplicates by id.
                lstEntidades = facturasPunitorios.Select(Function(x) x.Entidad).ToList()
            Else
                ' strError is the only failure signal. Callers must check it, because the empty
                ' list alone does not tell failure from no charges.
                strError = "No se encontro una forma de pago de tipo CTA. CTE., aplicable a CLIENTE para realizar esta operación."
            End If
        Else
            strError = "No se encontro un Concepto del tipo INTERES PUNITORIO, aplicable a CLIENTE para poder realizar esta operación."
        End If

        Return lstEntidades


    End Function

    ''' <summary>
    ''' Adds one entry to the desktop error file. Only the first error of a run, nroError 1, carries
    ''' the header with the concept and imputation date. The "hh" format is a 12-hour clock with no
    ''' AM/PM, so 13:05 prints as 01:05.
    ''' </summary>
    Private Sub GuardarMsjError(ByVal ld As libro_diario, ByVal nroError As Integer, ByVal strError As String, ByVal fechaImputacion As Date, Concepto As servicio)

        Dim strEncabezado As String = ""
        If nroError = 1 Then
            strEncabezado = $"LISTADO DE NOTAS DE DEBITO QUE NO SE HAN PODIDO GENERAR - FECHA: {FechaHora.ToString("dd-MM-yyyy hh:mm")}" & vbCrLf
            strEncabezado += $"No se pudo generar las siguientes NOTA/S DE DEBITO en concepto de {Concepto.descripcion} con Fecha de Imputación del {fechaImputacion.ToString("dd/MM/yyyy")}: {vbCrLf}"
            GenerarMsjError(ld, nroError, strError, True, strEncabezado)
        Else
            GenerarMsjError(ld, nroError, strError)
        End If

    End Sub

    ''' <summary>
    ''' Both branches write the same entry: line number, customer, debt and error text. The first
    ''' call also carries the header. The file name depends only on today's date, so every run on
    ''' one day targets the same file. nroLinea is a String and receives the integer count by
    ''' implicit conversion.
    ''' </summary>
    Private Sub GenerarMsjError(ByVal ld As libro_diario, ByVal nroLinea As String, ByVal strError As String, Optional ByVal crearArchivo As Boolean = False, Optional ByVal strEncabezado As String = "")
        Dim strArchivo As String = ""
        Dim nomArchivo As String = $"{FechaHoy.ToString("dd-MM-yyyy")}_ListadoND_NoGeneradas.txt"

        If crearArchivo Then
            strArchivo = strEncabezado & vbCrLf
            ' {0:C2} formats the debt as currency with two decimals under the current culture.
            strArchivo += $"{nroLinea}- {ld.vEntidadAyN} -Deuda: {String.Format("{0:C2}", ld.v_ImportePeso)} -Error: "
            strArchivo += My.Resources.Resources.ERROR_GUARDAR & " (" & strError & ")" & vbCrLf
            CrearArchivoTxt(False, "", My.Computer.FileSystem.SpecialDirectories.Desktop, strArchivo, nomArchivo, ".txt", Nothing, False, True, "")
        Else
            strArchivo += $"{nroLinea}- {ld.vEntidadAyN} -Deuda: {String.Format("{0:C2}", ld.v_ImportePeso)} -Error: "
            strArchivo += My.Resources.Resources.ERROR_GUARDAR & " (" & strError & ")" & vbCrLf
            CrearArchivoTxt(False, "", My.Computer.FileSystem.SpecialDirectories.Desktop, strArchivo, nomArchivo, ".txt", Nothing, False, True, "")
        End If

    End Sub

    ''' <summary>
    ''' Customer penalty-interest services from the cached enumerations. An empty result stops
    ''' GenerarNDebitoDevengamiento from issuing notes.
    ''' </summary>
    Private Function getListaServiciosPunitorios() As List(Of servicio)
        Dim lstServPunitorios As New List(Of servicio)
        Return ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vAplicableA("CLIENTE") AndAlso x.vEsTipo("INTERES PUNITORIO")).ToList
    End Function

    ''' <summary>
    ''' Returns fixed HTML help text for the accrual screen, with accents written as HTML entities.
    ''' </summary>
    Public Function getInfoHtml() As String
        Dim resultado = " <p><strong>DEVENGAMIENTO DE INTERESES PUNITORIOS</strong></p>" & vbCrLf & _
            "            <p><strong>Aclaraci&oacute;n:</strong>Todos los clientes a los que desea hacer un devengamieto de intereses punitorios deben contar con la caracter&iacute;" & _
            "stica <strong>DEVENGA PUNITORIOS</strong>.</p>" & vbCrLf & _
            "            <p>1- Realice la busqueda de los clientes a los que desea devengar con los siguientes filtros:</p>" & vbCrLf & _
            "            <ul>" & vbCrLf & _
            "            <li><strong>Deuda Vencida</strong>: busca los clientes&nbsp;que tengan una deuda en CTA CTE cuya fecha de vencimiento sea menor o igual" & _
            " a la fecha especificada.</li>" & vbCrLf & _
            "            <li><strong>Per&iacute;odo de Imputacion</strong>:&nbsp;Periodo en el que se va a realizar la imputaci&oacute;n, excluye a aquellos clientes a los qu" & _
            "e ya se le raliz&oacute; una Nota de Debito por devengamiento de intereses durante el per&iacute;odo seleccionado.</li>" & vbCrLf & _
            "            <li><strong>Importe M&iacute;nino:&nbsp;</strong>excluye a aquellos clientes en los que su deuda sea menor al importe m&iacute;nimo que se indico.</" & _
            "li>" & vbCrLf & _
            "            </ul>" & vbCrLf & _
            "            <p>2- Luego de realizar la b&uacute;squeda, si se encontraron resultados, en la grilla podra ver un listado de los clientes a los que puede devengar.</p>" & vbCrLf & _
            "            <p>3- Puede quitar un cliente de este listado haciendo clic derecho -&gt; <strong>Quitar</strong>.</p>" & vbCrLf & _
            "            <p>4- A la derecha de la grilla seleccione el<strong> Punto de Venta, el d&iacute;a de imputaci&oacute;n y el concepto</strong> por el cual se realizara la Not" & _
            "a de Debito.</p>" & vbCrLf & _
            "            <p>5- Puede exportar a excel los datos que se muestan en la grilla, haciendo clic en el boton <strong>Exportar</strong>.</p>" & vbCrLf & _
            "            <p>6- Haga clic en en boton Confirmar, se le preguntar&aacute; si desea realizar la operaci&oacute;n. Una vez confirmada,<strong> se realizara una Not" & _
            "a de Debito por cada cliente que figure en la grilla con los datos antes especificados.</strong></p>"
        Return resultado
    End Function

    ' RECORDATORIO DEVENGAMIENTO DE INTERESES PUNITORIOS 
    Public Sub DevengamientoIntPunitorios()
        ' The header line goes only to the log file, because False suppresses console output.
        GuardarLog($"RESULTADOS DE LA EJECUCIÓN DEL PROCESO: DEVENGAMIENTO INTERESES PUNITORIOS - FECHA: {FechaHora.ToString("dd-MM-yyyy hh:mm")}", False)
        ' Today serves both as the due-date cutoff and as the period used for the month exclusion
        ' and the imputation date.
        Dim vencimiento As Date = FechaHoy
        Dim Periodo As Date = FechaHoy
        GenerarND(vencimiento, Periodo)
        GuardarLog($"{vbCrLf}", True)
    End Sub

    ' RECORDATORIO PRÓXIMO VENCIMIENTO DE LA FACTURA
    Public Sub EnviarAvisoVencimientoFactura(Optional ByVal verificarCaracteristicaPunitorios As Boolean = False)
        GuardarLogAvisoVencimiento($"RESULTADOS DE LA EJECUCIÓN DEL PROCESO: AVISO VENCIMIENTO FACTURA - FECHA: {FechaHora.ToString("dd-MM-yyyy hh:mm")}", False)
        ' A value of zero or less is treated as not configured, and the run is only logged.
        Dim diasAntes As Integer = cfg_Configuracion.Param_AVISO_VENCIMIENTO_FACTURA
        If diasAntes > 0 Then
            CorrerMailRecordatorioPoxVencimiento(diasAntes, verificarCaracteristicaPunitorios)
        Else
            GuardarLogAvisoVencimiento("No se pudo ejecutar el proceso: Enviar Recordatorio del Próximo Vencimiento de la Factura. (El parametro AVISO VENCIMIENTO FACTURA no esta configurado).", True)
        End If

        GuardarLogAvisoVencimiento($"{vbCrLf}", True)
    End Sub

    ''' <summary>
    ''' Emails a due-date reminder to customers with debt falling due diasAntes days ahead. It skips
    ''' customers who already received this template successfully today. It then logs how many sends
    ''' failed and how many succeeded.
    ''' </summary>
    Public Sub CorrerMailRecordatorioPoxVencimiento(ByVal diasAntes As Integer, Optional ByVal verificarCaracteristicaPunitorios As Boolean = False)
        Dim mailsNoEnviados As New List(Of libro_diario)
        Dim LDProximosVencer As List(Of libro_diario)
        Console.WriteLine($"")
        GuardarLogAvisoVencimiento($"{vbCrLf}Iniciando Proceso - Enviar Recordatorio del Próximo Vencimiento de la Factura:", True)

        ' Without a template for AVISO PRÓX. VENCIMIENTO that has a positive id, no search or
        ' mailing happens.
        Dim pl As salutacion = salutacion.getPlantilla("AVISO PRÓX. VENCIMIENTO") ' Busco plantilla
        If Not pl Is Nothing AndAlso pl.id > 0 Then
            ' Buscar mails que se enviaron en el proceso de Salutaciones de hoy, control para enviar mail a un mismo cliente
            Dim periodo As Date = FechaHoy
            ' With seEnvio True, only lines actually sent today without a correo_no_enviado mark
            ' are returned.
            Dim lstMailsEnviados As List(Of salutacion_linea) = lstMailsClientes(pl, periodo, periodo, True)

            ' Busco clientes a los que tengan factura proximas a vencer y no se les envío el mail en el proceso de Salutaciones Automaticas
            Dim lstClientesIdsMailEnviado = lstMailsEnviados.Select(Function(x) x.cliente_id).Distinct.ToList()
            ' verificarCaracteristicaPunitorios becomes usarCaracteristicaCliente, so the default
            ' False from EnviarAvisoVencimientoFactura skips the characteristic filter in the
            ' first query.
            LDProximosVencer = ObtenerProximosVencimientos(diasAntes, lstClientesIdsMailEnviado, verificarCaracteristicaPunitorios)
            ' Envio de mails a clientes 
            If LDProximosVencer.Any Then
                GuardarLogAvisoVencimiento($"- Se encontraron {LDProximosVencer.Count} cliente/s con facturas prox. a vencer.", True)
                GuardarLogAvisoVencimiento($"- Enviando mails:", True)
                For Each LD As libro_diario In LDProximosVencer
                    ' Each row gets one send attempt, and EnviarMailRecordatorio waits after each
                    ' attempt. The loop's length therefore grows with the number of rows.
                    Dim resultado As Boolean = EnviarMailRecordatorio(LD.Entidad, LD.v_ImportePeso, LD.vVencimiento)
                    If Not resultado Then
                        mailsNoEnviados.Add(LD)
                    End If

                Next
                Console.WriteLine("")
                If mailsNoEnviados.Any Then
                    GuardarLogAvisoVencimiento($"- Cant. mails que no se pudieron enviar: {mailsNoEnviados.Count}.", True)
                    ' Success is logged only when some sends worked: 10 rows with 3 failures logs
                    ' 3 failed and 7 sent.
                    If mailsNoEnviados.Count < LDProximosVencer.Count Then
                        GuardarLogAvisoVencimiento($"- Cant. mails enviados con éxito: {LDProximosVencer.Count - mailsNoEnviados.Count}.", True)
                    End If
                Else
                    GuardarLogAvisoVencimiento($"- Cant. mails enviados con éxito: {LDProximosVencer.Count}.", True)
                End If
            Else
                GuardarLogAvisoVencimiento($"- No se encontraron clientes con facturas próx. a vencer.", True)
            End If
        Else
            GuardarLogAvisoVencimiento(String.Format("- Error: No se encontro una plantilla de tipo: {0} para realizar esta operación.", "AVISO PRÓX. VENCIMIENTO"), True)
        End If

    End Sub

    ''' <summary>
    ''' Finds the debt rows to remind about. First it takes debts queried with today plus
    ''' diasPrevios as both date arguments. On the configured accrual day it also adds customers who
    ''' would be charged interest. When the characteristic is required but missing, it logs and
    ''' returns an empty list.
    ''' </summary>
    Public Function ObtenerProximosVencimientos(ByVal diasPrevios As Integer, _
                                                Optional ByVal blackLstClienteIds As List(Of Integer) = Nothing, _
                                                Optional ByVal usarCaracteristicaCliente As Boolean = True) As List(Of libro_diario)
        Dim LDProximosVencer As New List(Of libro_diario)
        Dim H As Date = FechaHoy
        ' With diasPrevios 5, HX is five days after today.
        Dim HX As Date = H.AddDays(CInt(diasPrevios))

        Dim lstFormasPagoBase As List(Of forma_pago) = ClsEnumerados.Instancia.Formas_Pago.FindAll(Function(x) x.aplicable.ToUpper.Contains("CLIENTE") AndAlso x.tipo = "CTA CTE")
        ' These are the same parent account ids that BuscarDevengamientosPunitorios builds.
        Dim lstParentsFPCta As List(Of Integer) = lstFormasPagoBase.Select(Function(x) x.Cuenta.madre_id).Distinct.ToList
        Dim ServCaractPunitoriosId As Integer = 0

        If usarCaracteristicaCliente Then
            Dim lstcaracteristicas As List(Of caracteristica) = caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", getConn)
            If lstcaracteristicas.Where(Function(x) x.descripcion.ToUpper = "SI").Count > 0 Then
                ' The characteristic list is fetched again to take the id of the first "SI" value.
                ' That id then filters the debt query.
                ServCaractPunitoriosId = caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", getConn).Where(Function(x) x.descripcion.ToUpper = "SI").First.id
            Else
                GuardarLogAvisoVencimiento(String.Format("Atención: No se pudo realizar la busqueda porque no se encontro la Caracteristica CLIENTE.DEVENGA PUNITORIOS"), True)
                Return LDProximosVencer
            End If
        End If

        LDProximosVencer = libro_diario.FillListByDeudas(getConn, _
                                                        lstParentsFPCta, _
                                                        HX, HX, 0, Nothing, ServCaractPunitoriosId, blackLstClienteIds)

        ' On the configured accrual day of the month, customers whose overdue debt would be
        ' charged on HX are added too, excluding those already found or in blackLstClienteIds, so
        ' nobody gets two reminders. With the parameter at 10 and diasPrevios at 5, this happens on runs where
        ' today plus 5 days lands on the 10th.
        If cfg_Configuracion.Param_DIA_VENCIMIENTO_DEVENGAMIENTO_PUNITORIOS = HX.Day Then

            ' The configured minimum debt keeps small debts out of the added accrual reminders.
            Dim importe As Decimal = cfg_Configuracion.Param_DEUDA_MINIMA_PUNITORIOS
            ' HX serves both as the due-date cutoff and as the imputation date. If() replaces a
            ' missing blacklist with an empty list before the ids already found are added to it.
            ' This call always requires the characteristic, whatever usarCaracteristicaCliente
            ' says.
            Dim lstNuevasDeudas As List(Of libro_diario) = BuscarDevengamientosPunitorios(HX, importe, HX, True, LDProximosVencer.Select(Function(l) l.entidad_id).Concat(If(blackLstClienteIds, New List(Of Integer))).ToList)
            If lstNuevasDeudas.Any Then
                LDProximosVencer.AddRange(lstNuevasDeudas)
            End If
        End If

        Return LDProximosVencer
    End Function

    ''' <summary>
    ''' Sends the reminder template to one customer, waits according to the hourly limit and logs
    ''' the outcome. It returns True only if seEnvio comes back True.
    ''' </summary>
    Private Function EnviarMailRecordatorio(ByVal Cliente As entidad, Optional importeDeuda As Decimal = 0, Optional vencimientoDeuda As Date = Nothing) As Boolean
        Dim resultado As Boolean

        ' seEnvio starts False, so unless the send call sets it, the attempt counts as failed.
        Dim seEnvio As Boolean = False
        Dim strError As String = ""
        ' n2 uses the current culture's separators. When vencimientoDeuda is omitted, the default
        ' Date value is formatted.
        Dim deuda As String = $"{String.Format("{0:n2}", importeDeuda)}"
        Dim vencimiento As String = $"{vencimientoDeuda.ToString("dd/MM/yyyy")}"
        ClsCampaniaComunicacion.EnviarPlantillaAvisoVencimiento(Cliente.id, "AVISO PRÓX. VENCIMIENTO", deuda, vencimiento, seEnvio, strError)

        ' Se hace una espera para que no sature el servidor de mails con muchas peticiones de envio de mails en un corto periodo de tiempo
        Dim cant_envios_por_hora As Integer = cfg_Configuracion.Param_LIMITE_ENVIO_MAILS_POR_HORA
        ' The pause is 3600 divided by the hourly limit, in milliseconds, and it is taken after
        ' every attempt, sent or not. A limit of 120 waits 30 s per customer, so 40 customers take
        ' 20 minutes. A limit of zero or less takes no pause.
        If cant_envios_por_hora > 0 Then Threading.Thread.Sleep(CInt((3600 / cant_envios_por_hora) * 1000))

        ' The log shows the customer's name and first email address.
        Dim strMail As String = $" {Cliente.AyN} - email: {Cliente.v_FirstMail}"

        If seEnvio Then
            GuardarLogAvisoVencimiento($"Se envío el mail correctamente a {strMail}", True)
            resultado = True
        Else
            ' A failure with an empty error text is counted by the caller but not logged here.
            If Not String.IsNullOrWhiteSpace(strError) Then
                GuardarLogAvisoVencimiento($"{strError} - cliente: {Cliente.AyN}", True)
            End If
            resultado = False
        End If

        Return resultado
    End Function

    ''' <summary>
    ''' Reads the template's mail lines for whole days from desde to hasta. seEnvio True keeps lines
    ''' sent successfully. False keeps unsent lines flagged correo_no_enviado, one per invoice, and
    ''' skips invoices that also have a successful line.
    ''' </summary>
    Private Function lstMailsClientes(ByVal plantilla As salutacion, ByVal desde As Date, ByVal hasta As Date, ByVal seEnvio As Boolean) As List(Of salutacion_linea)
        Dim Desde2 As DateTime = FechaHoraDesdeInicio(desde)
        Dim Hasta2 As DateTime = FechaHoraHastaFin(hasta)

        Dim lstMails1 = salutacion_linea.FillListByFecha(getConn, Desde2, Hasta2, plantilla.id) ' Trae a todos los clientes que se les envio mail
        ' lstMails1 is reassigned below to new lists, so lstMails2 still holds every line fetched
        ' for the range.
        Dim lstMails2 = lstMails1

        If seEnvio Then
            ' List de clientes que se les envió el mail y se hizo el Seguimiento automatico
            lstMails1 = lstMails1.Where(Function(x) String.IsNullOrWhiteSpace(x.getAdicional("correo_no_enviado")) AndAlso x.vEnviado AndAlso x.fechahora_envio >= Desde2).ToList
        Else

            lstMails1 = lstMails1.Where(Function(x) Not String.IsNullOrWhiteSpace(x.getAdicional("correo_no_enviado")) AndAlso Not x.vEnviado AndAlso x.fecha_salutacion >= Desde2).ToList
            Dim lstSEnviado As New List(Of salutacion_linea)
            ' List de clientes que no se les envió el mail: 
            ' - porque la fecha de Seguimiento que figura en la salutacion_linea (fecha_salutacion) es inferior a la fecha de salutación automatica (cuando no esta configurado que se envie mails el dia del cumpleaños = false)
            ' - porque el bot no pudo enviar el mail y por ese motivo es que queda asignada la fecha de Seguimiento
            For Each item In lstMails1
                ' The first line found for each invoice is kept. Invoices with any successful line
                ' in the full list are skipped.
                If Not lstMails2.Exists(Function(x) x.factura_id = item.factura_id AndAlso (String.IsNullOrWhiteSpace(x.getAdicional("correo_no_enviado")) And x.vEnviado)) AndAlso
                            Not lstSEnviado.Exists(Function(x) x.factura_id = item.factura_id) Then
                    lstSEnviado.Add(item)
                End If
            Next
            lstMails1 = lstSEnviado
        End If

        Return lstMails1
    End Function

    ''' <summary>
    ''' Runs the automatic accrual. It excludes customers already charged in periodo's month,
    ''' requires the characteristic, loads the qualifying rows into lstLibroDiario and issues the
    ''' notes in console mode, with mail and with repeat control. Each missing prerequisite is
    ''' logged and ends the run.
    ''' </summary>
    Public Sub GenerarND(ByVal vencimiento As Date, ByVal periodo As Date)
        Console.WriteLine($"")
        GuardarLog($"{vbCrLf}Iniciando Proceso - Generar Nota de Debito a los Clientes:", True)
        ' DEVENGAMIENTO INTERESES PUNITORIOS 
        ' Busco servicios a facturar punitorios
        Dim lstServiciosPunitorios As List(Of servicio) = ClsEnumerados.Instancia.lstServicio.FindAll(Function(x) x.vAplicableA("CLIENTE") AndAlso x.vEsTipo("INTERES PUNITORIO")).ToList
        Dim servicio As New servicio

        Dim strError As String = ""
        Dim lstClientes = getClientesDevengados(periodo, strError)
        ' Distinct is needed because a customer with several notes this month appears once per
        ' note.
        Dim clientesIds As List(Of Integer) = lstClientes.Select(Function(x) x.id).Distinct.ToList()

        If String.IsNullOrWhiteSpace(strError) Then
            ' busco e imputo solo a los clientes cuyas facturas demoden
            Dim blstCaracteristica As Boolean = caracteristica.FillListByTipo("CLIENTE.DEVENGA PUNITORIOS", ClsVariablesSesion.Instancia.getConn).Where(Function(x) x.descripcion.ToUpper = "SI").Count > 0
            If blstCaracteristica Then
                Dim Importe As Decimal = cfg_Configuracion.Param_DEUDA_MINIMA_PUNITORIOS
                ' Setting the shared property is how the rows reach GenerarNDebitoDevengamiento.
                lstLibroDiario = BuscarDevengamientosPunitorios(vencimiento, Importe, periodo, True, clientesIds)
            Else
                GuardarLog($"- No se pudo realizar la búsqueda porque no se encontro la caracteristica CLIENTE.DEVENGA PUNITORIOS ")
                Return
            End If

            If lstLibroDiario.Any Then

                Dim PtoVta As New pto_vta

                ' Uses the first point of sale from the cached list that is not conciliado and has
                ' COMPROBANTE set to NOTA DE DEBITO.
                Dim PtosVta As List(Of pto_vta) = ClsEnumerados.Instancia.lstPtoVtaSucursal.Where(Function(x) Not x.conciliado AndAlso x.hasAdicional("COMPROBANTE", "NOTA DE DEBITO")).ToList()
                If PtosVta.Any Then
                    PtoVta = PtosVta.First
                    If lstServiciosPunitorios.Any Then
                        servicio = lstServiciosPunitorios.First
                        ' periodo becomes the imputation and due date of every note. The first
                        ' penalty service supplies both the rate and the currency that picks the
                        ' payment method.
                        GenerarNDebitoDevengamiento(periodo, servicio, PtoVta, True, True, True)
                    Else
                        GuardarLog($"- No se encontro un Concepto del tipo INTERES PUNITORIO, aplicable a CLIENTE para poder realizar esta operación.", True)
                    End If

                Else
                    GuardarLog($"- No se encontro un Pto. Vta. aplicable para realizar esta operación (No Conciliado y COMPROBANTE=NOTA DE DEBITO).")
                End If
            Else
                GuardarLog($"- No se encontraron clientes a los que se le deba generar intereses punitorios.", True)
            End If
        Else
            GuardarLog($"- {strError}")
        End If
    End Sub

    ''' <summary>
    ''' Decides whether the customer may be charged again. It looks at the customer's penalty debit
    ''' notes from the last 60 days. With none, it returns True. Otherwise the first note returned
    ''' must be dated on or before the start of the day that lies the configured number of days
    ''' before today.
    ''' </summary>
    Private Function verificarNDCliente(ByVal Entidad As entidad, ByVal lstFP As List(Of forma_pago), lstServicios As List(Of servicio)) As Boolean
        Dim resultado As Boolean = False
        Dim lstEntidadesIds As New List(Of Integer)
        lstEntidadesIds.Add(Entidad.id)
        Dim lstFC As List(Of factura)
        Dim H As Date = FechaHoy()
        Dim HX As Date = H.AddDays(-60)

        lstFC = factura.FillListByTipoFactura(getConn,
                                 lstEntidadesIds,
                                 lstFP.Select(Function(x) x.id).ToList(),
                                 "NOTA DE DEBITO",
                                 lstServicios.Select(Function(X) X.id).ToList,
                                 Nothing,
                                 HX, H)

        If lstFC.Count = 0 Then
            resultado = True
        ElseIf lstFC.Count >= 1 Then

            ' En caso de que se le genere la nota de debito el ultimo dia permitido para devengar (dia 1 de cada mes) para que se tenga en cuenta en el proximo devengamiento.
            Dim DiasConfigurados As Integer = cfg_Configuracion.Param_DIAS_LIMITE_DEVENGAMIENTO_PUNITORIOS ' Cantidad de dias que no se puede volver a hacer un devengamiento a un mismo cliente
            DiasConfigurados = DiasConfigurados * -1
            ' With the parameter at 25, the limit is the start of the day 25 days ago. A note
            ' dated 30 days ago allows a new charge, one dated 10 days ago blocks it. A parameter
            ' above 60 blocks any customer with a note in the window.
            Dim diasLimite As Date = FechaHoraDesdeInicio(H.AddDays(DiasConfigurados))
            If CDate(FechaHoraDesdeInicio(lstFC.First.fecha)) <= diasLimite Then
                resultado = True
            Else
                resultado = False
            End If
        End If

        Return resultado
    End Function

    ''' <summary>
    ''' Sets the customer's credit limit to zero only when there are at least two penalty debit
    ''' notes in the last 60 days, no receipts in that window and a credit limit above zero. It
    ''' returns True only when that update commits.
    ''' </summary>
    Private Function ControlarCtaCte(ByVal Cliente As cliente, ByVal lstFP As List(Of forma_pago), lstServicios As List(Of servicio)) As Boolean

        Dim lstEntidadesIds As New List(Of Integer)
        lstEntidadesIds.Add(Cliente.id)
        Dim resultado As Boolean = False
        Dim lstFC As List(Of factura) = Nothing
        Dim H As Date = FechaHoy()
        Dim HX As Date = H.AddDays(-60)

        lstFC = factura.FillListByTipoFactura(getConn,
                                 lstEntidadesIds,
                                 lstFP.Select(Function(x) x.id).ToList(),
                                 "NOTA DE DEBITO",
                                 lstServicios.Select(Function(X) X.id).ToList,
                                 Nothing,
                                 HX, H)

        ' Verifico si tiene mas de una nd con un interes punitorio en los ultimos 60 dias
        If lstFC.Count >= 2 Then
            ' Verifico que no tenga un recibo en el mismo periodo
            If recibo.FillListByDateClientes(getConn, lstEntidadesIds, HX, H, Nothing).Count = 0 And Cliente.cupo > 0 Then
                Dim msjInhabilitado As String = ""
                resultado = InhabilitarCtaCte(Cliente, msjInhabilitado)
                GuardarLog($"- {msjInhabilitado}")
            End If
        End If
        Return resultado
    End Function

    ''' <summary>
    ''' Zeroes cupo and saves it in a transaction of its own, separate from the note's. After a
    ''' rollback, the in-memory Cliente.cupo stays at zero.
    ''' </summary>
    Private Function InhabilitarCtaCte(ByVal Cliente As cliente, ByRef strMsj As String) As Boolean
        IniciarTrn()
        Try

            Cliente.cupo = 0
            Cliente.Update(getConn, gettrn)
            gettrn.Commit()
            strMsj = $"La CTA. CTE. del cliente {Cliente.AyN} ha sido inhabilitada."
            Return True
        Catch ex As Exception
            gettrn.Rollback()
            strMsj = $"Ocurrio un error al intentar inhabilitar la CTA. CTE. del ciente {Cliente.AyN}: ({ex.Message})."
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Appends to the day's accrual log in a desktop folder. The default prints to the console too,
    ''' so calls without the second argument echo to the console even in screen mode.
    ''' </summary>
    Private Sub GuardarLog(ByVal strLog As String, Optional ByVal mostrarPorConsola As Boolean = True)
        If mostrarPorConsola Then
            Console.WriteLine($"{strLog}")
        End If
        Dim directorio As String = My.Computer.FileSystem.SpecialDirectories.Desktop & "\LOG Devengamiento Punitorios"
        Dim nomArchivo As String = $"{FechaHoy.ToString("dd-MM-yyyy")} log_devengamiento_punitorios.txt"
        CrearArchivoTxt(False, "", directorio, $"{strLog} {vbCrLf}", nomArchivo, ".txt", Nothing, False, True, "")
    End Sub

    ''' <summary>
    ''' Same folder as GuardarLog, but a separate daily file for due-date reminders.
    ''' </summary>
    Private Sub GuardarLogAvisoVencimiento(ByVal strLog As String, Optional ByVal mostrarPorConsola As Boolean = True)
        If mostrarPorConsola Then
            Console.WriteLine($"{strLog}")
        End If
        Dim directorio As String = My.Computer.FileSystem.SpecialDirectories.Desktop & "\LOG Devengamiento Punitorios"
        Dim nomArchivo As String = $"{FechaHoy.ToString("dd-MM-yyyy")} log_aviso_vencimiento_factura.txt"
        CrearArchivoTxt(False, "", directorio, $"{strLog} {vbCrLf}", nomArchivo, ".txt", Nothing, False, True, "")
    End Sub

End Class
