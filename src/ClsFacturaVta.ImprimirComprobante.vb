' Builds the journal entries for a sales invoice and prints, shows or emails its voucher.
' NotaContable turns the Factura's payments into debit entries and its tax totals and lines into
' credit entries for one currency, saves them in one call, then links the saved entries back to
' the cheque movements. The printing methods either render a report built from Factura or, when
' the point of sale keeps an extra PDF copy, use that stored file. The main
' ImprimirReporteComprobanteVenta overload then sends the result to the screen, the ticket format
' or the customer's mail.
Option Compare Text

Imports modEntities
Imports MySql.Data.MySqlClient
Imports Telerik.Reporting
Imports modReportes
Imports modFunciones
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports modImagenes
Imports modCuentas
Imports modStock
Imports modEstilos
Imports modComunicacion
Imports modFiscal
Imports System.IO
Imports System.IO.Compression
Imports modTesoreria
Imports modEcom
Imports modEntidad
Imports modLogistica
Imports modTarjeta
Imports modServicios
Imports modProduccion
Imports Telerik.ReportViewer.WinForms

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain


    ''' <summary>
    ''' Posts the accounting entries of the current Factura for currency M only; payments and
    ''' amounts in other currencies are left for calls with those currencies. Every amount goes
    ''' through M.CotizarDePeso, so the entries are in M's units, not pesos.
    ''' </summary>
    Public Sub NotaContable(M As moneda, Optional credDebTipo As cred_deb_tipo = Nothing)
        Dim _asiento As New libro_diario
        Dim lstAsientos As New List(Of libro_diario)
        Dim totalDebe As Decimal = 0

        ' A blank cred_deb_tipo lets the line loop read cuenta_id and id as zero without a null
        ' check when no debit/credit type is passed.
        If credDebTipo Is Nothing Then
            credDebTipo = New cred_deb_tipo
        End If

        ' Each payment in this currency becomes one or more debit entries dated FechaHoy, with the
        ' invoice number set as comprobante.
        For Each _pago In Factura.lst_Pago.Where(Function(pg) pg.moneda_id = M.id).ToList()
            _asiento = New libro_diario(0, M.CotizarDePeso(_pago.ImportePesos), 0, Factura.conciliado, FechaHoy, Factura.proceso_id,
                                        Factura.entidad_id, M.id, True, "", 0, 0)
            With _asiento
                ' A bank account linked to the payment takes the account over the payment method's
                ' own account.
                If _pago.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
                    .cuenta_id = _pago.PagoCuenta.Banco_sucursal_cuenta.cuenta_id
                Else
                    .cuenta_id = _pago.Forma_pago.cuenta_id
                End If
                .comprobante = Factura.nro_factura
                totalDebe += .debe

                ' Card payments replace the account again with the card's account and use the card
                ' collection date as due date.
                If _pago.Forma_pago.tipo = "TARJETA" Then
                    .cuenta_id = _pago.PagoTarjeta.Tarjeta_Cobro.Tarjeta.cuenta_id
                    .vencimiento = _pago.PagoTarjeta.FechadeCobro
                    lstAsientos.Add(_asiento)
                ElseIf _pago.Forma_pago.tipo = "CHEQUE TERCERO" OrElse _pago.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO" Then
                    .vencimiento = _pago.ChequeMovimiento.Cheque.vencimiento
                    _pago.ChequeMovimiento.LibroDiario = _asiento
                    lstAsientos.Add(_asiento)
                ElseIf _pago.Forma_pago.tipo.ToLower().Contains("vale") Then
                    For Each _valeLinea In _pago.PagoVale.lstPagoValeLinea
                        .debe = M.CotizarDePeso(_valeLinea.importe)
                        .cuota = _valeLinea.cuota
                        .cuotas = _pago.PagoVale.cuotas
                        .vencimiento = _valeLinea.vencimiento
                        .entidad_id = _pago.PagoVale.entidad_id
                        lstAsientos.Add(_asiento.Clone())
                    Next
                ElseIf _pago.Forma_pago.tipo = "CTA CTE" Then
                    ' Current account payments add one clone per installment. With cuotas = 3,
                    ' entries get cuota 1, 2 and 3, the first amount from PrimerCuota and the
                    ' other two from v_importe_cuota. Their due dates are vencimiento, plus one
                    ' month and plus two months.
                    For nroCuota As Short = 1 To _pago.PagoCtaCte.cuotas
                        .debe = M.CotizarDePeso(_pago.v_importe_cuota)
                        If nroCuota = 1 Then
                            .debe = M.CotizarDePeso(_pago.PrimerCuota())
                        End If
                        .cuota = nroCuota
                        .cuotas = _pago.PagoCtaCte.cuotas
                        .vencimiento = _pago.PagoCtaCte.vencimiento.AddMonths(nroCuota - 1)
                        lstAsientos.Add(_asiento.Clone())
                    Next
                Else
                    lstAsientos.Add(_asiento)
                End If
            End With
        Next

        ' Tax credit entries are posted only for reconciled invoices, against the branch's entity
        ' rather than the customer.
        If Factura.conciliado Then
            ' Lines are grouped by IVA rate and their peso IVA summed, so lines at 21 and 10.5
            ' yield two entries, one per rate, each with the rate's own debit tax account.
            For Each _ivaAgrupado In Factura.lst_FacturaLinea.GroupBy(Function(l) l.iva, Function(iva, lineas) New With {iva, .Group = lineas}).
                                                         Select(Function(a) New With {.totiva = a.Group.Sum(Function(x) x.v_montoIvaPeso),
                                                                                      .iva = a.Group.First().iva}).ToList()
                If _ivaAgrupado.totiva <> 0 Then
                    _asiento = New libro_diario(0, 0, M.CotizarDePeso(_ivaAgrupado.totiva), Factura.conciliado, FechaHoy, Factura.proceso_id,
                                                ClsVariablesSesion.Instancia.Sucursal.entidad_id, M.id, True, "", 0, 0)
                    _asiento.cuenta_id = impuesto.getCuentaId("IVA", "DEBITO", _ivaAgrupado.iva)
                    _asiento.comprobante = Factura.nro_factura
                    lstAsientos.Add(_asiento)
                End If
            Next

            ' A nonzero luxury-tax total adds one more credit entry on the SUNTUARIO account.
            If Factura.v_TotalSuntuario <> 0 Then
                _asiento = New libro_diario(0, 0, M.CotizarDePeso(Factura.v_TotalSuntuario), Factura.conciliado, FechaHoy, Factura.proceso_id,
                                            ClsVariablesSesion.Instancia.Sucursal.entidad_id, M.id, True, "", 0, 0)
                _asiento.cuenta_id = impuesto.getCuentaId("SUNTUARIO", "DEBITO", 0)
                _asiento.comprobante = Factura.nro_factura
                lstAsientos.Add(_asiento)
            End If
        End If

        ' Each invoice line becomes one credit entry. Its account is the first found in this
        ' order: service, expense type, the passed debit/credit type, stock product rubro income,
        ' product rubro income. It stays 0 if none applies.
        For Each _linea In Factura.lst_FacturaLinea
            Dim cuentaId As Integer = 0

            ' Service lines fall back to the stock product, then to the product of the original
            ' line referenced by CredDeb, then to the account of a linked cheque.
            If _linea.servicio_id > 0 Then
                If _linea.Servicio.cuenta_id > 0 Then
                    cuentaId = _linea.Servicio.cuenta_id
                ElseIf _linea.producto_stk_id > 0 Then
                    _linea.Producto_stk = Nothing
                    cuentaId = _linea.Producto_stk.Rubro.Cuenta.ingreso
                ElseIf _linea.CredDeb.Factura_linea.producto_stk_id > 0 Or _linea.CredDeb.Factura_linea.producto_id > 0 Then
                    cuentaId = _linea.CredDeb.Factura_linea.Producto_stk.Rubro.Cuenta.ingreso
                ElseIf _linea.Cheque_Movimiento.Cheque.id > 0 Then
                    _linea.Cheque_Movimiento.LibroDiario = _asiento
                    ' Own cheques post to their bank account. Third-party cheques post to the
                    ' account of the first payment method of a cheque type.
                    If _linea.Cheque_Movimiento.Cheque.pertenece = "PROPIO" Then
                        cuentaId = _linea.Cheque_Movimiento.Cheque.Banco_Sucursal_Cuenta.cuenta_id
                    Else
                        Dim formaPago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CHEQUE TERCERO" OrElse x.tipo = "E-CHEQ CHEQUE TERCERO")
                        If formaPago IsNot Nothing Then
                            cuentaId = formaPago.cuenta_id
                        End If
                    End If
                End If
            ElseIf _linea.gasto_tipo_id > 0 Then
                cuentaId = _linea.Gasto_tipo.cuenta_id
            ElseIf credDebTipo.cuenta_id > 0 Then
                cuentaId = credDebTipo.cuenta_id
            ElseIf _linea.producto_stk_id > 0 Then
                cuentaId = _linea.Producto_stk.Rubro.Cuenta.ingreso
            ElseIf _linea.producto_id > 0 Then
                cuentaId = _linea.Producto.Rubro.Cuenta.ingreso
            End If

            ' The credit is the line subtotal minus its IVA and luxury tax, e.g. 121 - 21 - 0 =
            ' 100. Unlike payments, it is dated with the invoice date.
            _asiento = New libro_diario(cuentaId, 0, M.CotizarDePeso(_linea.v_Subtotal - _linea.v_montoIvaPeso - _linea.v_montoSuntuarioPeso),
                                        Factura.conciliado, Factura.fecha, Factura.proceso_id, ClsVariablesSesion.Instancia.Sucursal.entidad_id,
                                        M.id, True, Factura.nro_factura, 0, 0)

            If _linea.Cheque_Movimiento.Cheque.id > 0 Then
                _linea.Cheque_Movimiento.LibroDiario = _asiento
            End If

            ' For debit/credit notes with a cheque, the cheque's account replaces the one chosen
            ' above.
            If credDebTipo.id > 0 AndAlso _linea.Cheque_Movimiento.Cheque.id > 0 Then
                _linea.Cheque_Movimiento.LibroDiario = _asiento
                If _linea.Cheque_Movimiento.Cheque.pertenece = "PROPIO" Then
                    _asiento.cuenta_id = _linea.Cheque_Movimiento.Cheque.Banco_Sucursal_Cuenta.cuenta_id
                Else
                    Dim formaPago = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CHEQUE TERCERO" OrElse x.tipo = "E-CHEQ CHEQUE TERCERO")
                    If formaPago IsNot Nothing Then
                        _asiento.cuenta_id = formaPago.cuenta_id
                    End If
                End If
            End If

            lstAsientos.Add(_asiento)
        Next

        ' All entries are saved together on the session's connection and transaction, so this must
        ' run inside an open transaction.
        libro_diario.AsientoContable(lstAsientos, getConn, gettrn)

        ' Runs after AsientoContable so each cheque movement reads the id of the entry stored in
        ' its LibroDiario during the loops above.
        For Each _pago In Factura.lst_Pago.Where(Function(pg) pg.moneda_id = M.id AndAlso (pg.Forma_pago.tipo = "CHEQUE TERCERO" OrElse pg.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO")).ToList()
            _pago.ChequeMovimiento.libro_diario_id = _pago.ChequeMovimiento.LibroDiario.id
            _pago.ChequeMovimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        Next

        ' Same link for invoice lines that carry a cheque movement.
        For Each _linea In Factura.lst_FacturaLinea.Where(Function(l) l.Cheque_Movimiento.Cheque.id > 0).ToList()
            _linea.Cheque_Movimiento.libro_diario_id = _linea.Cheque_Movimiento.LibroDiario.id
            _linea.Cheque_Movimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        Next

    End Sub

    ''' <summary>
    ''' Shows the unofficial invoice report in a non-modal viewer, with an optional title such as
    ''' PEDIDO.
    ''' </summary>
    Public Sub ImprimirFacturaPrueba(Optional tituloComprobante As String = "")
        Dim _frm As New FrmConsultaReports
        Dim _rpt As New rptFacturaPrueba

        _rpt.CargarDatos(Me.Factura, tituloComprobante)
        _frm.ReportViewer1.Report = _rpt
        _frm.ReportViewer1.RefreshReport()
        _frm.Show()

    End Sub

    ''' <summary>
    ''' Same as ImprimirFacturaPrueba but with the ticket-style report and no title.
    ''' </summary>
    Public Sub ImprimirFacturaPruebaComanda()
        Dim _frm As New FrmConsultaReports
        Dim _rpt As New rptFacturaPruebaComanda

        _rpt.CargarDatos(Me.Factura)
        _frm.ReportViewer1.Report = _rpt
        _frm.ReportViewer1.RefreshReport()
        _frm.Show()

    End Sub

    ''' <summary>
    ''' Loads Factura from the pre-invoice before printing, so the report shows the pre-invoice data
    ''' under the title PEDIDO.
    ''' </summary>
    Public Sub ImprimirComprobantePrefactura()

        CargarFacturaFromPrefacturaBasico()
        Me.ImprimirFacturaPrueba("PEDIDO")

    End Sub

    ''' <summary>
    ''' Short overload that never asks for a signature and leaves the other options at their
    ''' defaults.
    ''' </summary>
    Public Sub ImprimirReporteComprobanteVenta(Optional enviarPorMail As Boolean = False, Optional ConsultarSiEstaSeguro As Boolean = True,
                                               Optional reimprimiendo As Boolean = False)


        Me.ImprimirReporteComprobanteVenta(enviarPorMail, ConsultarSiEstaSeguro, False, reimprimiendo)

    End Sub

    ''' <summary>
    ''' Chooses the report type, then obtains either a Telerik report (_rpt) or a stored PDF
    ''' (FotoPDFAdm), then prints or mails whichever is available. When mensajesPorConsola is True,
    ''' messages go to the console instead of dialogs. Mail failures are appended to msjError, which
    ''' is passed by reference so callers can collect them across invoices.
    ''' </summary>
    Public Sub ImprimirReporteComprobanteVenta(ByVal enviarPorMail As Boolean, ConsultarSiEstaSeguro As Boolean, cargarFirma As Boolean, reimprimiendo As Boolean,
                                          Optional mensajesPorConsola As Boolean = False, Optional permitirSeleccionarMailDest As Boolean = True,
                                          Optional ByRef msjError As String = "", Optional pedirObser As Boolean = True,
                                          Optional tipoReporteForzado As String = "")
        Dim _frm As New FrmConsultaReports
        Dim _rpt
        'Obtenemos tipoReporte
        Dim existeTipoForzado As Boolean = Not String.IsNullOrWhiteSpace(tipoReporteForzado)
        ' A forced report type skips the stored-PDF path below and always renders a fresh report.
        Dim tipoReporte = If(existeTipoForzado, tipoReporteForzado, Factura.Pto_vta.getTipoReporteFactura())

        Dim FotoPDFAdm As foto

        ' Points of sale that keep an extra PDF copy work from that file instead of rendering for
        ' display.
        If Factura.Pto_vta.vGuardaPDFAdic AndAlso Not existeTipoForzado Then

            'Limpiamos foto anterior adjunta (si existe) ante reimpresión. 
            'Reimprimiendo, se genera un nuevo reporte con fecha y hora actualizada, pero el numero del comp. sigue siendo el mismo
            'Al grabarlo de nuevo, el numero nuevo puede exceder la longitud del campo en la DB
            If Not reimprimiendo AndAlso IsNumeric(Factura.getAdicional("foto_id")) AndAlso CDbl(Factura.getAdicional("foto_id")) > 0 Then
                ' The stored file reference is cleared and saved before a new PDF is produced.
                Factura.setAdicional("foto_id", "")
                Factura.Update(getConn, gettrn)
            End If

            ' Signing applies only to sales invoices or to reprints.
            If cargarFirma And (Factura.tipo_factura = "VENTA" Or reimprimiendo) Then
                Dim SeCargoFirma = SolicitarFirma()

                'Si NO se cargó firma: Salimos si es reimpresion; si no, generamos igual el reporte
                If Not SeCargoFirma Then
                    'No se cargó firma
                    If Not reimprimiendo Then
                        '... pero el usuario quiere generar igual?
                    Else
                        ' A reprint without a signature stops here; a first print goes on and is
                        ' generated unsigned.
                        Exit Sub
                    End If
                End If
                If mensajesPorConsola Then

                    ' The report is rendered with reimprimiendo False and uploaded. Only in the
                    ' non-console case is it also kept in _rpt. In console mode _rpt stays empty,
                    ' so later steps use the uploaded file.
                    Dim _reporte = GenerarReporteFactura(tipoReporte, mensajesPorConsola, False)
                    FotoPDFAdm = SubirPDFFactura(mensajesPorConsola, _reporte)
                Else
                    Dim _reporte = GenerarReporteFactura(tipoReporte, mensajesPorConsola, False)
                    FotoPDFAdm = SubirPDFFactura(False, _reporte)

                    _rpt = _reporte

                End If
            Else
                FotoPDFAdm = ObtenerPDFFactura()

                ' A stored PDF is treated as missing when both its byte arrays are null or hold at
                ' most one byte.
                If FotoPDFAdm Is Nothing OrElse ((FotoPDFAdm.foto Is Nothing OrElse FotoPDFAdm.foto.Length <= 1) AndAlso
                                                 (FotoPDFAdm.fotoReal Is Nothing OrElse FotoPDFAdm.fotoReal.Length <= 1)) Then
                    If mensajesPorConsola Then
                        'Cuando viene de tareas programadas NO pregunto
                    Else
                        If MessageBox.Show("No se encontró el archivo en el servidor. ¿Desea cargar la firma y generar un nuevo comprobante?", "Archivo no encontrado",
                                MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                            ' Regenerates by calling this method again with signing and reprint
                            ' on. tipoReporteForzado and pedirObser fall back to their defaults in
                            ' that call.
                            ImprimirReporteComprobanteVenta(enviarPorMail, ConsultarSiEstaSeguro, True, True, mensajesPorConsola,
                                                        permitirSeleccionarMailDest, msjError)
                            Exit Sub
                        End If
                    End If
                    If mensajesPorConsola Then
                        Console.WriteLine(My.Resources.ERROR_ARCHIVO_NO_ENCONTRADO & vbCrLf &
                                          "Regeneración de archivo cancelada por el usuario.")
                    Else
                        MessageBox.Show(My.Resources.ERROR_ARCHIVO_NO_ENCONTRADO & vbCrLf &
                                        "Regeneración de archivo cancelada por el usuario.", "Operación cancelada",
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    ' Without a stored file and without regeneration there is nothing to print or
                    ' send, so the method ends.
                    Exit Sub
                End If

            End If

            Dim carpetaDestino As String
            carpetaDestino = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            ' Makes sure a FacturasElectronicas folder exists under the user's Documents before
            ' the copy is written.
            carpetaDestino = $"{carpetaDestino}\{System.IO.Directory.CreateDirectory(Path.Combine(carpetaDestino, "FacturasElectronicas")).ToString()}"

            Dim pdfName As String
            If reimprimiendo Then
                pdfName = $"{Factura.v_PrefijoTipoNro}_Reimpreso"
            Else
                pdfName = $"{Factura.v_PrefijoTipoNro}"
            End If

            ' The session time's ticks are appended, so each download gets its own file name and
            ' does not overwrite an earlier copy.
            pdfName = $"{pdfName}_{ClsVariablesSesion.Instancia.FechaHora.Ticks.ToString()}.pdf"

            If FotoPDFAdm IsNot Nothing Then
                ' The foto bytes are preferred; fotoReal is used only when foto is empty.
                If FotoPDFAdm.foto IsNot Nothing AndAlso FotoPDFAdm.foto.Length > 1 Then
                    DescargarPDF(FotoPDFAdm.foto, carpetaDestino, False, pdfName)
                ElseIf FotoPDFAdm.fotoReal IsNot Nothing AndAlso FotoPDFAdm.fotoReal.Length > 1 Then
                    DescargarPDF(FotoPDFAdm.fotoReal, carpetaDestino, False, pdfName)
                End If

            End If
        Else
            ' Without the extra PDF option the report is only rendered, never uploaded.
            _rpt = GenerarReporteFactura(tipoReporte, mensajesPorConsola, reimprimiendo)
        End If

        If Not enviarPorMail Then
            'No es envío por Mail
            If modEntities.pto_vta.EsTipoComanda(tipoReporte) Then

                ' Ticket formats go to the ticket printer routine even when _rpt is Nothing.
                ImprimirFormatoComanda(_rpt)

            ElseIf _rpt IsNot Nothing Then
                ' A reprint is logged in its own transaction. A logging failure is rolled back and
                ' reported, but the report is still shown.
                If reimprimiendo Then
                    'Saltea error: Se debe asignar trn a factura
                    IniciarTrn()
                    'Registramos la reimpresion a traves de un log:
                    Try
                        Dim log As New log("FACTURA REIMPRESA", "factura", Factura.id, "Reimpresion Factura " & Factura.v_PrefijoTipoNro &
                                           " - Fecha: " & ClsVariablesSesion.Instancia.FechaHora & " - Usuario: " & ClsVariablesSesion.Instancia.Usuario.ApeyNom)
                        log.setAdicional("id", CStr(Factura.id))
                        log.Insert(getConn, gettrn)
                        gettrn.Commit()
                    Catch ex As Exception

                        gettrn.Rollback()
                        If mensajesPorConsola Then
                            Console.WriteLine(My.Resources.ERROR_GUARDAR & vbCrLf & vbCrLf & ex.Message & vbCrLf)
                        Else
                            MessageBox.Show(My.Resources.ERROR_GUARDAR & vbCrLf & vbCrLf & ex.Message,
                        "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    End Try

                End If

                _frm.ReportViewer1.Report = _rpt
                _frm.ReportViewer1.RefreshReport()
                ' The viewer opens as a child of the main MDI window.
                _frm.MdiParent = ClsVariablesSesion.Instancia.GetMDI
                _frm.Show()
            ElseIf FotoPDFAdm IsNot Nothing Then
                ' Used when only the stored PDF exists, for example after the console upload path.
                If (FotoPDFAdm.foto IsNot Nothing AndAlso FotoPDFAdm.foto.Length > 1) OrElse (FotoPDFAdm.fotoReal IsNot Nothing AndAlso FotoPDFAdm.fotoReal.Length > 1) Then

                    MostrarPDFFactura(FotoPDFAdm)
                End If
            ElseIf mensajesPorConsola Then
                Console.WriteLine("No se pudo generar el reporte del comprobante." & vbCrLf)
            Else
                MessageBox.Show("No se pudo generar el reporte del comprobante.",
                    "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else

            ' The confirmation defaults to No, so pressing Enter cancels the mail.
            If ConsultarSiEstaSeguro Then
                If MessageBox.Show("¿Desea enviar el comprobante por mail?", "Atención", MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            Dim ok As Boolean = False

            ' A report book is first turned into PDF bytes and sent as one attached file using the
            ' name returned by the conversion.
            If _rpt IsNot Nothing AndAlso TypeOf (_rpt) Is ReportBook Then
                Dim pdfName = ""
                Dim pdfbytes = modReportes.ClsReportes.DocumentoToPDFBytes(_rpt, pdfName, False)
                Dim fotos As New List(Of foto)

                If pdfbytes IsNot Nothing Then
                    Dim pdf As New foto
                    pdf.fotoReal = pdfbytes
                    pdf.vAdicNombreArchivo = pdfName
                    fotos.Add(pdf)
                End If


                ' Reconciled invoices use the FACTURA CLIENTE template, others the FACTURA PRUEBA
                ' CLIENTE template. EnviarPlantilla reports success through ok.
                ClsCampaniaComunicacion.EnviarPlantilla(Factura.entidad_id, IIf(Factura.conciliado, "FACTURA CLIENTE", "FACTURA PRUEBA CLIENTE"),
                                                            Nothing, fotos, ok, permitirSeleccionarMailDest, Factura, False, 0)

            ElseIf _rpt IsNot Nothing Then
                ' A single report is passed as a report list so the mail sender renders it itself.
                Dim _list As New List(Of Telerik.Reporting.Report)
                _list.Add(_rpt)

                ClsCampaniaComunicacion.EnviarPlantilla(Factura.entidad_id, IIf(Factura.conciliado, "FACTURA CLIENTE", "FACTURA PRUEBA CLIENTE"),
                                                            _list, Nothing, ok, permitirSeleccionarMailDest, Factura, False, 0)

            ElseIf FotoPDFAdm IsNot Nothing Then
                ' Here a stored PDF counts as present when either byte array has any bytes at all.
                If (FotoPDFAdm.foto IsNot Nothing AndAlso FotoPDFAdm.foto.Count > 0) OrElse
                        (FotoPDFAdm.fotoReal IsNot Nothing AndAlso FotoPDFAdm.fotoReal.Count > 0) Then

                    Dim fotos As New List(Of foto)
                    fotos.Add(FotoPDFAdm)
                    ClsCampaniaComunicacion.EnviarPlantilla(Factura.entidad_id, IIf(Factura.conciliado, "FACTURA CLIENTE", "FACTURA PRUEBA CLIENTE"),
                                                            Nothing, fotos, ok, permitirSeleccionarMailDest, Factura, False, 0)
                End If
            Else

                ' With neither a report nor a file, the template is still sent, without
                ' attachments.
                ClsCampaniaComunicacion.EnviarPlantilla(Factura.entidad_id, IIf(Factura.conciliado, "FACTURA CLIENTE", "FACTURA PRUEBA CLIENTE"),
                                                            Nothing, Nothing, ok, permitirSeleccionarMailDest, Factura, False, 0)

            End If
            If Not ok Then
                If mensajesPorConsola Then
                    Console.WriteLine("No se pudo generar el reporte del comprobante para enviarlo por mail." & vbCrLf)
                Else
                    MessageBox.Show("No se pudo generar el reporte del comprobante para enviarlo por mail.",
                    "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

                ' The customer's name and first mail address are appended to msjError, each error
                ' ending in a line break.
                msjError = String.Concat(msjError, $"Error: No se pudo enviar la factura por mail - Cliente: {Factura.Cliente.ApeyNom} / {Factura.Cliente.v_FirstMail}", vbCrLf)
            Else
                ' Only a successful send records the mail delivery on the invoice; pedirObser
                ' decides whether an observation is asked for.
                ActualizarCaracteristicaEnvioMail(Factura.id, pedirObser)
            End If

        End If

    End Sub

End Class
