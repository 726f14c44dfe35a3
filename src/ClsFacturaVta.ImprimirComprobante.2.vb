' Posts the accounting entries of a sales invoice and produces its printed or mailed voucher, all
' working on the class's shared Factura. NotaContable turns each payment with a positive peso
' amount into debit entries and adds tax credit entries when the invoice is conciliado. It then
' adds one credit entry per invoice line, saves them all through libro_diario.AsientoContable, and
' only afterwards copies the entry ids back onto cheque movements. ImprimirReporteComprobanteVenta
' either renders a fresh report or, for points of sale that keep an extra PDF, uploads or
' downloads a signed PDF; it then shows it, prints it as a comanda or mails it. With Option
' Compare Text every = and <> between strings ignores case, so the payment type and invoice type
' checks match whatever the capitalisation.
Option Compare Text

Imports modEntidad
Imports modEntities
Imports modFunciones.FuncCsv
Imports modFunciones.FuncExportarDatos
Imports modFunciones.FuncString
Imports modFunciones.FuncUtiles
Imports modPermisos.ClsPermisos
Imports modProduccion
Imports modVentas.My.Resources
Imports modReportes
Imports modTarjeta
Imports modWebService
Imports Newtonsoft.Json
Imports Telerik.Reporting
Imports Telerik.WinControls.UI
Imports reportes = modReportes

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' credDebTipo defaults to an empty cred_deb_tipo so its cuenta_id and id can be tested without
    ''' null checks; a value with cuenta_id &gt; 0 takes priority for the account of every line that
    ''' is neither a service nor an expense type.
    ''' </summary>
    Public Sub NotaContable(M As moneda, Optional credDebTipo As cred_deb_tipo = Nothing)

        Dim LibroDiario As New libro_diario
        Dim lstLibroDiario As New List(Of libro_diario)
        Dim TotalPagos As Decimal = 0

        If credDebTipo Is Nothing Then
            credDebTipo = New cred_deb_tipo()
        End If

        ' Only payments with a positive peso amount are posted. Each starts as a debit (the amount
        ' passed second is the debe side) converted from pesos into currency M, dated today and
        ' booked to the customer entity.
        For Each pago As pago In Factura.lst_Pago.Where(Function(x) x.importePesos > 0).ToList

            LibroDiario = New libro_diario(0,
                                           M.CotizarDePeso(pago.importepesos), 0, Factura.conciliado,
                                            FechaHoy, Factura.proceso_id, Factura.entidad_id, M.id, True)
            With LibroDiario
                'Efectivo
                If pago.PagoCuenta.banco_sucursal_cuenta_id > 0 Then
                    .cuenta_id = pago.PagoCuenta.Banco_sucursal_cuenta.cuenta_id
                Else
                    .cuenta_id = pago.Forma_pago.cuenta_id
                End If
                .comprobante = Factura.nro_factura
                TotalPagos += .debe
                'Tarjetas
                If pago.Forma_pago.tipo = "TARJETA" Then
                    .cuenta_id = pago.PagoTarjeta.Tarjeta_Cobro.Tarjeta.cuenta_id
                    .vencimiento = pago.PagoTarjeta.FechadeCobro
                    lstLibroDiario.Add(LibroDiario)
                    'Cheques
                ElseIf pago.Forma_pago.tipo = "CHEQUE TERCERO" OrElse pago.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO" Then
                    .vencimiento = pago.ChequeMovimiento.Cheque.vencimiento
                    ' The cheque movement keeps a reference to this very entry object, not a
                    ' clone, which is how its libro_diario_id can be filled in once
                    ' AsientoContable has processed the list.
                    pago.ChequeMovimiento.LibroDiario = LibroDiario
                    lstLibroDiario.Add(LibroDiario)
                ElseIf pago.Forma_pago.tipo.ToLower.Contains("vale") Then 'Vales
                    ' One entry per voucher line: the shared entry object is mutated and then
                    ' cloned, so each clone keeps that line's amount, instalment and due date. An
                    ' empty line list posts nothing for this payment.
                    For Each vp In pago.PagoVale.lstPagoValeLinea
                        .debe = M.CotizarDePeso(vp.importe)
                        .cuota = vp.cuota
                        .cuotas = pago.PagoVale.cuotas
                        .vencimiento = vp.vencimiento
                        .entidad_id = pago.PagoVale.entidad_id 'El beneficiario es la entidad 
                        lstLibroDiario.Add(LibroDiario.Clone())
                    Next
                    'Cta.Cte
                ElseIf pago.Forma_pago.tipo = "CTA CTE" Then
                    Dim nroCuotas As Short = pago.PagoCtaCte.cuotas
                    ' Splits a current-account payment into monthly instalments. Example: 3
                    ' instalments with a first due date of 10 March give due dates of 10 March, 10
                    ' April and 10 May; instalment 1 takes PrimerCuota and the rest take
                    ' v_importe_cuota. Zero instalments post nothing for the payment.
                    For index = 1 To nroCuotas
                        .debe = M.CotizarDePeso(pago.v_importe_cuota)
                        If index = 1 Then
                            .debe = M.CotizarDePeso(pago.PrimerCuota)
                        End If
                        .cuota = index
                        .cuotas = pago.PagoCtaCte.cuotas
                        .vencimiento = pago.PagoCtaCte.vencimiento.AddMonths(index - 1)
                        lstLibroDiario.Add(LibroDiario.Clone())
                    Next
                Else
                    ' Any other payment type posts the single debit as built above.
                    lstLibroDiario.Add(LibroDiario)

                End If

            End With
        Next

        'El IVA 
        'Solo si está conciliado la idea es la que la nota de crédito me disminuye el impuesto

        If Factura.conciliado Then
            ' Lines are grouped by IVA rate and their peso IVA amounts summed, giving one credit
            ' per rate. Example: two 21% lines with IVA of 10 and 5 plus one 10.5% line with 2
            ' give credits of 15 and 2.
            For Each gr In (From l In Factura.lst_FacturaLinea
                            Group l By iva = l.iva Into Group).Select(Function(a) New With {.totiva = a.Group.Sum(Function(x) x.v_montoIvaPeso), .iva = a.Group.First.iva}).ToList
                ' Rates whose IVA totals zero produce no entry; these tax entries go to the
                ' branch's entity rather than the customer's.
                If gr.totiva <> 0 Then
                    LibroDiario = New libro_diario(0, 0, M.CotizarDePeso(gr.totiva), Factura.conciliado,
                                  FechaHoy, Factura.proceso_id, ClsVariablesSesion.Instancia.Sucursal.entidad_id, M.id, True)
                    With LibroDiario
                        'CUENTA IVA
                        .cuenta_id = impuesto.getCuentaId("IVA", "DEBITO", gr.iva)
                        .comprobante = Factura.nro_factura
                        lstLibroDiario.Add(LibroDiario)
                    End With
                End If
            Next
            ' A non-zero suntuario total gets one extra credit on its own tax account, looked up
            ' with rate argument 0.
            If Factura.v_TotalSuntuario <> 0 Then
                LibroDiario = New libro_diario(0, 0, M.CotizarDePeso(Factura.v_TotalSuntuario), Factura.conciliado,
                              FechaHoy, Factura.proceso_id, ClsVariablesSesion.Instancia.Sucursal.entidad_id, M.id, True)
                With LibroDiario
                    'CUENTA SUNTUARIO
                    .cuenta_id = impuesto.getCuentaId("SUNTUARIO", "DEBITO", 0)
                    .comprobante = Factura.nro_factura

                    lstLibroDiario.Add(LibroDiario)
                End With
            End If

        End If


        ' Each invoice line yields exactly one credit entry; the branches below only choose its
        ' account, and idCuenta stays 0 when none of them applies.
        For Each vta As factura_linea In Factura.lst_FacturaLinea
            Dim idCuenta = 0
            ' For service lines the service's account wins. Otherwise the account comes from the
            ' stock product's category, then from the product category of the original
            ' credited/debited line, and then, for a cheque sale, from the cheque.
            If vta.servicio_id > 0 Then
                If vta.Servicio.cuenta_id > 0 Then
                    idCuenta = vta.Servicio.cuenta_id
                ElseIf vta.producto_stk_id > 0 Then 'Stock
                    vta.Producto_stk = Nothing
                    idCuenta = vta.Producto_stk.Rubro.Cuenta.ingreso
                ElseIf (vta.CredDeb.Factura_linea.producto_stk_id > 0 Or vta.CredDeb.Factura_linea.producto_id > 0) Then
                    idCuenta = vta.CredDeb.Factura_linea.Producto_stk.Rubro.Cuenta.ingreso
                    'Si es cheque
                ElseIf vta.Cheque_Movimiento.Cheque.id > 0 Then
                    vta.Cheque_Movimiento.LibroDiario = LibroDiario

                    ' An own cheque posts to its bank account. A third-party cheque posts to the
                    ' account of the first payment form typed CHEQUE TERCERO or E-CHEQ CHEQUE
                    ' TERCERO, and idCuenta stays 0 if the catalogue has none.
                    If vta.Cheque_Movimiento.Cheque.pertenece = "PROPIO" Then
                        idCuenta = vta.Cheque_Movimiento.Cheque.Banco_Sucursal_Cuenta.cuenta_id
                    Else
                        Dim fp = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CHEQUE TERCERO" OrElse x.tipo = "E-CHEQ CHEQUE TERCERO")

                        If fp IsNot Nothing Then
                            idCuenta = fp.cuenta_id
                        End If

                    End If
                End If
            Else
                ' Non-service lines try the expense type's account first, then the credDebTipo
                ' account, then the stock product category, then the product category.
                If vta.gasto_tipo_id > 0 Then
                    idCuenta = vta.Gasto_tipo.cuenta_id
                Else
                    If credDebTipo.cuenta_id > 0 Then
                        idCuenta = credDebTipo.cuenta_id
                    ElseIf vta.producto_stk_id > 0 Then 'Stock
                        idCuenta = vta.Producto_stk.Rubro.Cuenta.ingreso
                    ElseIf vta.producto_id > 0 Then
                        idCuenta = vta.Producto.Rubro.Cuenta.ingreso
                    End If
                End If

            End If

            ' The credit is the line's net amount: subtotal minus IVA and suntuario, converted to
            ' currency M. Example: a subtotal of 121 with IVA 21 and suntuario 0 credits 100.
            ' Unlike the payment entries, these use the invoice date and the branch entity.
            LibroDiario = New libro_diario(idCuenta,
                                               0, M.CotizarDePeso(vta.v_Subtotal - vta.v_montoIvaPeso - vta.v_montoSuntuarioPeso),
                                               Factura.conciliado, Factura.fecha,
                                               Factura.proceso_id, ClsVariablesSesion.Instancia.Sucursal.entidad_id,
                                               M.id, True, Factura.nro_factura)

            'Si es cheque
            If vta.Cheque_Movimiento.Cheque.id > 0 Then
                ' Linking here replaces any earlier link, so the movement ends up pointing at this
                ' line's own entry, the object that is added to the list.
                vta.Cheque_Movimiento.LibroDiario = LibroDiario
            End If


            ' When a credit/debit note type is given, a cheque line's account is forced to the
            ' cheque's account even if an earlier branch chose another one.
            If credDebTipo.id > 0 Then
                'Si es cheque
                If vta.Cheque_Movimiento.Cheque.id > 0 Then
                    vta.Cheque_Movimiento.LibroDiario = LibroDiario


                    If vta.Cheque_Movimiento.Cheque.pertenece = "PROPIO" Then
                        LibroDiario.cuenta_id = vta.Cheque_Movimiento.Cheque.Banco_Sucursal_Cuenta.cuenta_id
                    Else
                        Dim fp = ClsEnumerados.Instancia.Formas_Pago.Find(Function(x) x.tipo = "CHEQUE TERCERO" OrElse x.tipo = "E-CHEQ CHEQUE TERCERO")

                        If fp IsNot Nothing Then
                            LibroDiario.cuenta_id = fp.cuenta_id
                        End If

                    End If
                End If
            End If

            lstLibroDiario.Add(LibroDiario)
        Next

        ' All entries are posted together on the class connection and transaction. The cheque
        ' updates below run afterwards so they read ids from the same entry objects that were
        ' linked above.
        libro_diario.AsientoContable(lstLibroDiario, getConn, gettrn)

        ' Each third-party cheque payment's movement stores the id of its linked entry and is
        ' saved on the session connection and transaction.
        For Each pago As pago In Factura.lst_Pago.Where(Function(pg) pg.Forma_pago.tipo = "CHEQUE TERCERO" OrElse pg.Forma_pago.tipo = "E-CHEQ CHEQUE TERCERO").ToList
            pago.ChequeMovimiento.libro_diario_id = pago.ChequeMovimiento.LibroDiario.id
            pago.ChequeMovimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        Next
        'Si se vende un cheque tercero
        For Each vta As factura_linea In Factura.lst_FacturaLinea.Where(Function(l) l.Cheque_Movimiento.Cheque.id > 0).ToList
            vta.Cheque_Movimiento.libro_diario_id = vta.Cheque_Movimiento.LibroDiario.id
            vta.Cheque_Movimiento.InsertUpdate(ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrn)
        Next

    End Sub

    ''' <summary>
    ''' Shows the test layout of the current invoice in a new non-modal report window, passing
    ''' tituloComprobante to the report.
    ''' </summary>
    Public Sub ImprimirFacturaPrueba(Optional tituloComprobante As String = "")
        Dim frmr As New FrmConsultaReports
        Dim rpt As New rptFacturaPrueba

        rpt.CargarDatos(Factura, tituloComprobante)
        frmr.ReportViewer1.Report = rpt
        frmr.ReportViewer1.RefreshReport()
        frmr.Show()
    End Sub

    ''' <summary>
    ''' Same flow with the comanda-style test layout and no title argument.
    ''' </summary>
    Public Sub ImprimirFacturaPruebaComanda()
        Dim frmr As New FrmConsultaReports
        Dim rpt As New rptFacturaPruebaComanda

        rpt.CargarDatos(Factura)
        frmr.ReportViewer1.Report = rpt
        frmr.ReportViewer1.RefreshReport()
        frmr.Show()
    End Sub

    ''' <summary>
    ''' Factura must be rebuilt from the pre-invoice data before printing, so this call order
    ''' matters; the result is printed with the title PEDIDO.
    ''' </summary>
    Public Sub ImprimirComprobantePrefactura()
        CargarFacturaFromPrefacturaBasico()
        ImprimirFacturaPrueba("PEDIDO")
    End Sub

    ''' <summary>
    ''' Generamos o re-imprimimos el reporte asociado a la factura
    ''' </summary>
    ''' <param name="enviarPorMail">Envía el comprobante generado por mail</param>
    ''' <param name="ConsultarSiEstaSeguro">Consultar si se está seg´ro al querer enviar el mail</param>
    Public Sub ImprimirReporteComprobanteVenta(Optional enviarPorMail As Boolean = False,
                                               Optional ConsultarSiEstaSeguro As Boolean = True,
                                               Optional reimprimiendo As Boolean = False)
        ' Delegates with cargarFirma always False, so this overload never captures a signature.
        Call ImprimirReporteComprobanteVenta(enviarPorMail, ConsultarSiEstaSeguro, False, reimprimiendo)
    End Sub

    ''' <summary>
    ''' Generamos o re-imprimimos el reporte asociado a la factura
    ''' </summary>
    ''' <param name="enviarPorMail">Envía el comprobante generado por mail</param>
    ''' <param name="ConsultarSiEstaSeguro">Consultar si se está seg´ro al querer enviar el mail</param>
    ''' <param name="mensajesPorConsola">Si es True, las impresiones de los mensajes se hacen por consola, sino por MessageBox.</param>
    Public Sub ImprimirReporteComprobanteVenta(enviarPorMail As Boolean, ConsultarSiEstaSeguro As Boolean,
                                               cargarFirma As Boolean, reimprimiendo As Boolean,
                                               Optional mensajesPorConsola As Boolean = False,
                                               Optional permitirSeleccionarMailDest As Boolean = True,
                                               Optional ByRef msjError As String = "", Optional pedirObser As Boolean = True,
                                               Optional tipoReporteForzado As String = "")
        'Crear y mostrar el reporte en una nueva ventana (Report Viewer)
        Dim frmr As New FrmConsultaReports
        Dim rpt As Object
        Dim f_pdf As foto
        ' A non-blank tipoReporteForzado overrides the point of sale's layout and also bypasses
        ' the stored-PDF path below.
        Dim forzandoTipoReporte As Boolean = Not String.IsNullOrWhiteSpace(tipoReporteForzado)
        Dim tipoReporte As String = If(forzandoTipoReporte, tipoReporteForzado, Factura.Pto_vta.getTipoReporteFactura())

        ' Points of sale that keep an extra PDF work with a stored, possibly signed, PDF held in a
        ' foto instead of only a rendered report.
        If (Factura.Pto_vta.vGuardaPDFAdic AndAlso Not forzandoTipoReporte) Then
            'El pdf que se envía por mail para Pedidos esta vacio al querer ser re-impreso, chequeamos que este en valor 0 para poder levantar el archivo con la firma
            If Not reimprimiendo AndAlso IsNumeric(Factura.getAdicional("foto_id")) AndAlso Factura.getAdicional("foto_id") > 0 Then
                Factura.setAdicional("foto_id", "")
                Factura.Update(getConn, gettrn)
            End If
            If (cargarFirma And ("VENTA" = Factura.tipo_factura OrElse reimprimiendo = True)) Then
                ' SolicitarFirma is called first in every case. A new print goes ahead even when
                ' it returns False, but a reprint stops. In console mode the report is only
                ' uploaded, so rpt stays Nothing and the uploaded PDF is what gets shown or
                ' mailed.
                If SolicitarFirma() OrElse Not reimprimiendo Then
                    'Generar el reporte con la firma que se procede a adicionar a la ficha de cliente:
                    Dim report As Object = GenerarReporteFactura(tipoReporte, mensajesPorConsola)
                    If mensajesPorConsola Then
                        f_pdf = SubirPDFFactura(mensajesPorConsola, report)
                    Else
                        f_pdf = SubirPDFFactura(False, report)
                        rpt = report
                    End If
                Else
                    'El usuario canceló la carga de imagen de la firma
                    Exit Sub
                End If
            Else
                'Descargar PDF con firma de la ficha de cliente:
                f_pdf = ObtenerPDFFactura()
                ' A PDF counts as missing when neither foto nor fotoReal holds more than one byte.
                If (f_pdf Is Nothing OrElse ((f_pdf.foto Is Nothing OrElse f_pdf.foto.Length <= 1) AndAlso (f_pdf.fotoReal Is Nothing OrElse Not f_pdf.fotoReal.Length > 1))) Then
                    ' Console mode chooses regeneration without asking. The recursive call forces
                    ' signature capture and reprint mode, while pedirObser and tipoReporteForzado
                    ' fall back to their defaults; either way this call then exits.
                    If (mensajesPorConsola OrElse MessageBox.Show("No se encontró el archivo en el servidor. ¿Desea cargar la firma y generar un nuevo comprobante?", "Archivo no encontrado", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes) Then
                        'Si no se encuentra el archivo, lanza la opción de regenerar el comprobante
                        ImprimirReporteComprobanteVenta(enviarPorMail, ConsultarSiEstaSeguro, True, True, mensajesPorConsola, permitirSeleccionarMailDest, msjError)
                    ElseIf mensajesPorConsola Then
                        Console.WriteLine("Regeneración de archivo cancelada por el usuario." & vbNewLine)
                    Else
                        MessageBox.Show("Regeneración de archivo cancelada por el usuario", "Operación cancelada", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If
            End If

            Dim pathDownload As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments
            ' Ensures a FacturasElectronicas folder exists under the user's Documents folder and
            ' targets downloads there.
            pathDownload = String.Format("{0}\{1}", pathDownload, IO.Directory.CreateDirectory(IO.Path.Combine(pathDownload, "FacturasElectronicas")).ToString)

            Dim fileName As String
            If reimprimiendo Then _
                fileName = String.Format("{0}_Reimpreso", Factura.v_PrefijoTipoNro) _
            Else _
                fileName = String.Format("{0}", Factura.v_PrefijoTipoNro)
            ' The ticks of the session date-time make the name differ per call, giving
            ' PrefijoTipoNro, optionally _Reimpreso, then _ticks.pdf.
            fileName = String.Format("{0}_{1}.pdf", fileName, ClsVariablesSesion.Instancia.FechaHora.Ticks.ToString)

            If Not f_pdf Is Nothing Then
                ' foto takes precedence over fotoReal when both hold data.
                If (Not f_pdf.foto Is Nothing AndAlso f_pdf.foto.Length > 1) Then
                    modFunciones.FuncUtiles.DescargarPDF(f_pdf.foto, pathDownload, False, fileName)
                ElseIf (Not f_pdf.fotoReal Is Nothing AndAlso f_pdf.fotoReal.Length > 1) Then
                    modFunciones.FuncUtiles.DescargarPDF(f_pdf.fotoReal, pathDownload, False, fileName)
                End If
            End If
        Else
            ' Without the extra-PDF setting, or with a forced layout, the report is rendered
            ' directly and f_pdf is never assigned.
            rpt = GenerarReporteFactura(tipoReporte, mensajesPorConsola, reimprimiendo)
        End If

        If Not enviarPorMail Then

            ' Comanda layouts go to the comanda printer instead of the viewer.
            If pto_vta.EsTipoComanda(tipoReporte) Then 'Imprimir a la comandera las comandas en caso que tenga servicios
                ImprimirFormatoComanda(rpt)
            ElseIf Not rpt Is Nothing Then
                ' A reprint is logged in its own transaction. A logging failure is rolled back and
                ' reported, but the report is still shown.
                If reimprimiendo Then
                    'Generar log
                    IniciarTrn()
                    Try
                        Dim lg As New log("FACTURA REIMPRESA", "factura", Factura.id,
                                          "Reimpresion Factura " & Factura.v_PrefijoTipoNro &
                                          " - Fecha: " & ClsVariablesSesion.Instancia.FechaHora &
                                          " - Usuario: " & ClsVariablesSesion.Instancia.Usuario.ApeyNom)

                        lg.setAdicional("id", Factura.id)
                        lg.Insert(getConn, gettrn)
                        gettrn.Commit()
                    Catch ex As Exception
                        gettrn.Rollback()
                        If mensajesPorConsola Then
                            Console.WriteLine(ERROR_GUARDAR & vbNewLine & vbNewLine & ex.Message & vbNewLine)
                        Else
                            MessageBox.Show(ERROR_GUARDAR & vbNewLine & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End Try
                End If


                frmr.ReportViewer1.Report = rpt
                frmr.ReportViewer1.RefreshReport()
                ' The viewer opens as a child of the session's MDI main form.
                Dim MDI As Form = ClsVariablesSesion.Instancia.GetMDI
                frmr.MdiParent = MDI
                frmr.Show()
            ElseIf Not f_pdf Is Nothing AndAlso ((Not f_pdf.foto Is Nothing AndAlso f_pdf.foto.Length > 1) OrElse Not f_pdf.fotoReal Is Nothing AndAlso f_pdf.fotoReal.Length > 1) Then
                MostrarPDFFactura(f_pdf)
            Else
                If mensajesPorConsola Then
                    Console.WriteLine("No se pudo generar el reporte del comprobante." & vbNewLine)
                Else
                    MessageBox.Show("No se pudo generar el reporte del comprobante.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If

        Else
            'Enviar el comprobante por mail

            If Not ConsultarSiEstaSeguro OrElse MessageBox.Show("¿Desea enviar el comprobante por mail?", "Atención",
                                                 MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ' Reached only when confirmation is skipped or answered Yes; the dialog's default
                ' button is No.
                Dim enviado As Boolean = False

                ' Attachments are chosen in order: the rendered report, else the stored PDF, else
                ' none. The template is FACTURA CLIENTE for reconciled invoices and FACTURA PRUEBA
                ' CLIENTE otherwise.
                If Not rpt Is Nothing Then
                    Dim lstRptas As New List(Of Telerik.Reporting.Report)
                    lstRptas.Add(rpt)
                    Call modEntidad.ClsCampaniaComunicacion.EnviarPlantilla(Factura.entidad_id,
                                                                            IIf(Factura.conciliado, "FACTURA CLIENTE", "FACTURA PRUEBA CLIENTE"),
                                                                            lstRptas, Nothing,
                                                                            enviado, permitirSeleccionarMailDest, Factura, False, 0)
                ElseIf Not f_pdf Is Nothing AndAlso ((Not f_pdf.foto Is Nothing AndAlso f_pdf.foto.Count > 0) OrElse (Not f_pdf.fotoReal Is Nothing AndAlso f_pdf.fotoReal.Count > 0)) Then
                    Dim lstFotos As New List(Of foto)
                    lstFotos.Add(f_pdf)
                    Call modEntidad.ClsCampaniaComunicacion.EnviarPlantilla(Factura.entidad_id,
                                                                            IIf(Factura.conciliado, "FACTURA CLIENTE", "FACTURA PRUEBA CLIENTE"),
                                                                            Nothing, lstFotos,
                                                                            enviado, permitirSeleccionarMailDest, Factura, False, 0)
                Else
                    Call modEntidad.ClsCampaniaComunicacion.EnviarPlantilla(Factura.entidad_id,
                                                                            IIf(Factura.conciliado, "FACTURA CLIENTE", "FACTURA PRUEBA CLIENTE"),
                                                                            Nothing, Nothing,
                                                                            enviado, permitirSeleccionarMailDest, Factura, False, 0)
                End If

                ' msjError is ByRef and appended to, so a caller looping over invoices collects
                ' one line per failed customer. On success the invoice's mail-sent characteristic
                ' is updated, with pedirObser passed along.
                If Not enviado Then
                    If mensajesPorConsola Then
                        Console.WriteLine("No se pudo generar el reporte del comprobante para enviarlo por mail." & vbNewLine)
                    Else
                        MessageBox.Show("No se pudo generar el reporte del comprobante para enviarlo por mail.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If

                    msjError &= $"Error: No se pudo enviar la factura por mail - Cliente: {Factura.Cliente.ApeyNom} / {Factura.Cliente.v_FirstMail} {vbNewLine}"
                Else
                    Call ActualizarCaracteristicaEnvioMail(Factura.id, pedirObser)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Renders the debit note with the point of sale's layout and mails it with the INTERESES
    ''' PUNITORIOS template. Nothing is shown on screen, and failures are only appended to msjError.
    ''' </summary>
    Public Sub GenerarComprobanteND(ByRef msjError As String)
        Dim rpt As Object

        Dim tipoReporte As String = Factura.Pto_vta.getTipoReporteFactura()
        rpt = GenerarReporteFactura(tipoReporte, False)

        Dim enviado As Boolean = False
        If Not rpt Is Nothing Then
            Dim lstRptas As New List(Of Telerik.Reporting.Report)
            lstRptas.Add(rpt)
            Call modEntidad.ClsCampaniaComunicacion.EnviarPlantillaDevengamientoInt(
                            Factura.entidad_id,
                            "INTERESES PUNITORIOS",
                            Factura,
                            lstRptas,
                            enviado, msjError)

            'Sleep para contemplar el límite de mails por hora que se pueden enviar, en base al parámetro LIMITE_ENVIO_MAILS_POR_HORA
            'Si no se respeta, no se envian los mails.
            Dim limite As Integer = cfg_Configuracion.Param_LIMITE_ENVIO_MAILS_POR_HORA()
            ' The pause spaces sends evenly across the hour: a limit of 120 gives 3600 / 120 *
            ' 1000 = 30000 ms. The limit must be positive; zero makes the division infinite, and
            ' converting it to Sleep's integer milliseconds fails.
            Dim sleep As Double = ((3600 / limite * 1000))
            Call System.Threading.Thread.Sleep(sleep)
        Else
            msjError &= $"No se pudo generar el reporte del comprobante para enviarlo por mail.{vbNewLine}"
        End If

        ' When the report could not be rendered, msjError receives both the generation message and
        ' this not-sent message.
        If Not enviado Then
            msjError &= $"Error: No se pudo enviar la ND por mail - Cliente: {Factura.Cliente.ApeyNom} / {Factura.Cliente.v_FirstMail} {vbNewLine}"
        End If
    End Sub


End Class
