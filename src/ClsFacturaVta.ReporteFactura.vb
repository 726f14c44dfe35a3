' Builds the printable documents for the class's current Factura and delivers them by mail,
' screen, printer or a stored PDF. GenerarReporteFactura turns a format name into a loaded report
' and returns it as Object, or Nothing for an unknown name. GenerarComprobanteND feeds it the
' point of sale's own format, mails the result as a penalty-interest debit note and then pauses to
' respect an hourly mail limit. The other members print a comanda, capture a signature, save the
' invoice PDF as a photo row linked to the invoice in one transaction, reload and show that PDF,
' and preview a copy or a purchase description. Option Compare Text makes the string comparisons
' below case-insensitive.
Option Compare Text

Imports modEntidad
Imports modEntities
Imports modFunciones
Imports modPermisos
Imports modReportes
Imports modStock
Imports modWebServices

Partial Public Class ClsFacturaVta : Inherits modEntities.ClsMain

#Region "env. mails facturas con interesesPunitorios"

    ''' <summary>
    ''' msjError is only ever appended to, so the caller receives every message from this run. When
    ''' no report is built, both the report message and the mail failure message are added, because
    ''' PudoEnviarMail is still False.
    ''' </summary>
    Public Sub GenerarComprobanteND(ByRef msjError As String)
        Dim rpt As Object
        Dim TipoReporteSalida As String = Factura.Pto_vta.getTipoReporteFactura()
        rpt = GenerarReporteFactura(TipoReporteSalida)
        Dim PudoEnviarMail As Boolean = False
        If Not rpt Is Nothing Then
            ' The mail template call takes a list of reports, so the single report is wrapped in a
            ' one-item list.
            Dim rptComp As New List(Of Telerik.Reporting.Report) From {DirectCast(rpt, Telerik.Reporting.Report)}
            ' PudoEnviarMail starts False and is read again below. Unless this call sets it to
            ' True, a failure line naming the client and their first mail address is appended.
            ClsCampaniaComunicacion.EnviarPlantillaDevengamientoInt(Factura.entidad_id, "INTERESES PUNITORIOS", Factura, rptComp, PudoEnviarMail, msjError, "", "")
            Dim cantidadMailsPorHora As Integer = modEntities.cfg_Configuracion.Param_LIMITE_ENVIO_MAILS_POR_HORA
            ' The pause spreads sends evenly across the hour. For example, a limit of 120 gives
            ' 3600 / 120 * 1000 = 30000 ms, and a limit of 7 gives about 514285.7, which CInt
            ' rounds to 514286 ms. A zero or negative limit skips the pause, and the sleep blocks
            ' the calling thread.
            If cantidadMailsPorHora > 0 Then Threading.Thread.Sleep(CInt(3600 / cantidadMailsPorHora * 1000))
        Else
            msjError = msjError + String.Format("No se pudo generar el reporte del comprobante para enviarlo por mail.{0}", vbNewLine)
        End If

        If Not PudoEnviarMail Then
            msjError = msjError + String.Format("Error: No se pudo enviar la ND por mail - Cliente: {0} / {1} {2}", Factura.Cliente.ApeyNom, Factura.Cliente.v_FirstMail, vbNewLine)
        End If
    End Sub

#End Region

#Region "   REPORTES DE FACTURAS RECIBOS"


    ''' <summary>
    ''' The format name is trimmed and upper-cased before matching, so " fe a4 " selects the first
    ''' case. Reimprimiendo reaches only the "FE A4" and "FACTURA DUPLICADO" reports.
    ''' mensajesPorConsola only decides where the unknown-format message goes. The result is Object,
    ''' so callers must cast it themselves.
    ''' </summary>
    Public Function GenerarReporteFactura(tipoComprobante As String, Optional mensajesPorConsola As Boolean = False, Optional ByVal Reimprimiendo As Boolean = False) As Object
        Dim rptComp As Object = Nothing
        Select Case tipoComprobante.Trim.ToUpper
            ' "FE A4" and both "PROFORMA" names go through rptComprobanteConAdjuntos.Armar. Every
            ' other format returns its report object directly.
            Case "FE A4"
                Dim rptFePadrePic As New rptFEPadre
                rptFePadrePic.CargarDatos(Factura, Reimprimiendo)
                rptComp = rptComprobanteConAdjuntos.Armar(rptFePadrePic, Factura)
            ' Uses the same report as "FE A4" but always loads it as a first print, ignoring
            ' Reimprimiendo.
            Case "FE CON TALON RETIRO"
                Dim rptFePadrePic As New rptFEPadre
                rptFePadrePic.CargarDatos(Factura, False)
                rptComp = rptComprobanteConAdjuntos.Armar(rptFePadrePic, Factura)
            Case "FE COMANDA"
                Dim rptComanda As New rptFacturaEComanda
                rptComanda.CargarDatos(Factura)
                rptComp = rptComanda
            Case "REMITO"
                Dim rptComanda As New rptComprobanteVenta(ClsVariablesSesion.Instancia)
                rptComanda.CargarDatos(Factura, False, Nothing)
                rptComp = rptComanda
            Case "PROFORMA"
                Dim rptFacturaPrueba As New rptFacturaPrueba
                rptFacturaPrueba.CargarDatos(Factura, "")
                rptComp = rptComprobanteConAdjuntos.Armar(rptFacturaPrueba, Factura)
            Case "PROFORMA SIN GARANTIA"
                Dim rptFacturaPruebaSinGarantia As New rptFacturaPruebaSinGarantia
                rptFacturaPruebaSinGarantia.CargarDatos(Factura, "")
                rptComp = rptFacturaPruebaSinGarantia
            Case "PRUEBA COMANDA"
                Dim rptFacturaPruebaComanda As New rptFacturaPruebaComanda
                rptFacturaPruebaComanda.CargarDatos(Factura)
                rptComp = rptFacturaPruebaComanda
            Case "PRUEBA LOTE A5"
                Dim rptFacturaPruebaLoteA5 As New rptFacturaNono
                ' This report loads a list of invoices, so the current invoice is wrapped in a
                ' one-item list.
                Dim vFact As New List(Of factura) From {Factura}
                rptFacturaPruebaLoteA5.CargarDatos(vFact)
                rptComp = rptFacturaPruebaLoteA5
            Case "PREIMPRESO PY"
                Dim rptFacturaPreImpresoOyD As New rptFacturaPreImpresoOyD
                rptFacturaPreImpresoOyD.CargarDatos(Factura, "PREIMPRESO PY")
                rptComp = rptFacturaPreImpresoOyD
            Case "FACTURA DUPLICADO"
                Dim rpPed As New rptPedidoDuplicado
                Dim vFact As New List(Of factura) From {Factura}
                ' The first argument is Nothing, and the invoice goes in as a one-item list.
                rpPed.CargarDatos(Nothing, vFact, True, Reimprimiendo)
                rptComp = rpPed
            Case "FACTURA REMITO SALIDA"
                Dim rptComanda As New rptComprobanteExpediciones
                rptComanda.CargarDatos(Factura)
                rptComp = rptComanda
            Case "PROFORMA CON TALON RETIRO"
                Dim rptFacturaPruebaConTalonRetiro As New rptFacturaPruebaConTalonRetiro
                rptFacturaPruebaConTalonRetiro.CargarDatos(Factura, "")
                rptComp = rptFacturaPruebaConTalonRetiro

            ' Any unmatched name, including an empty one, lands here and produces a message naming
            ' the point of sale plus a Nothing result.
            Case Else
                If mensajesPorConsola Then
                    Console.WriteLine(String.Format("No se encuentra bien configurado el formato de reporte a utilizar para el punto de venta {0} {1}.", Factura.Pto_vta.vNro, Factura.Pto_vta.descripcion))
                Else
                    MessageBox.Show(String.Format("No se encuentra bien configurado el formato de reporte a utilizar para el punto de venta {0} {1}.", Factura.Pto_vta.vNro, Factura.Pto_vta.descripcion))
                End If

                rptComp = Nothing
        End Select

        Return rptComp
    End Function


    ''' <summary>
    ''' The preview parameter defaults to "1", so a new installation previews the comanda. Any other
    ''' value sends it straight to the configured comanda printer.
    ''' </summary>
    Private Sub ImprimirFormatoComanda(rpt As Telerik.Reporting.Report)
        If modEntities.parametro.GetValor("PREVISUALIZAR IMPRESION COMANDA", "1", "1=Abre el preview de cómo se imprimirá la comanda; el usuario debe presionar el botón Imprimir. 0=No se previsualiza, se envía directo a imprimir.", ClsEnumerados.Acceso.Solo_Lectura_y_Escritura, "VENTA,REPORTES") = "1" Then
            Dim FrmRep As New FrmConsultaReports
            FrmRep.ReportViewer1.Report = rpt
            FrmRep.MdiParent = ClsVariablesSesion.Instancia.GetMDI()
            FrmRep.ReportViewer1.RefreshReport()
            FrmRep.Show()
        Else
            ' With no comanda printer saved in settings, a default one is configured before
            ' printing.
            If String.IsNullOrWhiteSpace(My.Settings.ImpresoraComanda) Then
                Dim vAgil As New ClsVentaAgilProdCant
                vAgil.ConfigurarImpresoraDefectoComandas()
            End If

            Dim cantCopiasComanda As Int32 = 1
            ' Copy count precedence works as follows. A comanda type with a positive id and a
            ' positive recordatorio wins, so recordatorio 3 gives 3 copies. Otherwise the count of
            ' the point of sale's extra default copies is used, and failing both, 1 copy.
            If Factura.vCaracteristicaTipoComanda.id > 0 AndAlso Factura.vCaracteristicaTipoComanda.recordatorio > 0 Then
                cantCopiasComanda = Factura.vCaracteristicaTipoComanda.recordatorio
            ElseIf Factura.Pto_vta.vCopiasDefectoAdic.Count > 0 Then
                cantCopiasComanda = Factura.Pto_vta.vCopiasDefectoAdic.Count
            End If

            Try
                ClsReportes.ImprimirDirecto(rpt, My.Settings.ImpresoraComanda, cantCopiasComanda)
            Catch ex As Exception
                MessageBox.Show("No se pudo realizar la impresión de la comanda.", "Atención", MessageBoxButtons.OK)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' On OK, the signature image taken from the form's Tag and the clarification text are stored
    ''' on the invoice. On cancel, the invoice is left unchanged and False is returned.
    ''' </summary>
    Private Function SolicitarFirma() As Boolean
        Using frm As New modImagenes.FrmFirmaDigital
            If frm.ShowDialog = DialogResult.OK Then
                Factura.vFirma = DirectCast(frm.Tag, Image)
                Factura.vAclaracion = frm.aclaracion
                Return True
            Else
                Return False
            End If
        End Using
    End Function

    ''' <summary>
    ''' Uses the supplied document when given; otherwise it renders rptFacturaElectronica for the
    ''' invoice. The file is named after the invoice's prefix-type-number plus ".pdf".
    ''' </summary>
    Private Function SubirPDFFactura(Optional mensajesPorConsola As Boolean = False, Optional rpt As Telerik.Reporting.IReportDocument = Nothing) As modEntities.foto
        Dim rptDoc As Telerik.Reporting.IReportDocument = rpt
        If rptDoc Is Nothing Then
            Dim rptPdf = New rptFacturaElectronica
            rptPdf.CargarDatos(Factura)
            rptDoc = DirectCast(rptPdf, Telerik.Reporting.IReportDocument)
        End If

        Dim nombre As String = String.Format("{0}.pdf", Factura.v_PrefijoTipoNro)
        Dim vFoto As New modEntities.foto
        With vFoto
            ' "N" marks the photo as a new row to insert.
            .EstadoFila = "N"
            .setadicional("NOMBRE", nombre)
            .setadicional("PATH", modImagenes.ClsImagenFoto.PathAUtilizar)
            If mensajesPorConsola Then
                .vArchivoAGuardar = modReportes.ClsReportes.DocumentoToPDFBytes(rptDoc, nombre, mensajesPorConsola)
            Else
                .vArchivoAGuardar = modReportes.ClsReportes.DocumentoToPDFBytes(rptDoc, nombre)
            End If

            ' Both fields hold the same PDF bytes.
            .foto = .vArchivoAGuardar
        End With

        Dim fotoAux As Byte()
        Dim objFoto As New modImagenes.ClsImagenFoto
        ' The previous link is kept so it can be restored if saving fails.
        Dim fotoIdAnterior = Factura.getAdicional("foto_id")
        Me.IniciarTrn()
        Try
            'guardo local el archivo y obtengo su id
            fotoAux = vFoto.foto
            ' When photos go through the web service, the row is inserted without bytes. The bytes
            ' are then restored and uploaded by SetWsFoto.
            If objFoto.usaWSFotos Then
                vFoto.foto = Nothing
            End If
            vFoto.Insert(getConn, gettrn)
            vFoto.foto = fotoAux

            If objFoto.usaWSFotos Then
                ClsFoto.SetWsFoto(vFoto, "P")
            End If

            'finalmente vinculo la factura y su comprobante
            Factura.setadicional("foto_id", vFoto.id.ToString)
            ' The invoice update shares the transaction with the photo insert, so the photo row
            ' and its link commit or roll back together.
            Factura.Update(getConn, gettrn)

            gettrn.Commit()

        Catch ex As Exception
            ' On rollback, the invoice link returns to its earlier value and the id is zeroed to
            ' match the discarded row.
            gettrn.Rollback()
            Factura.setadicional("foto_id", fotoIdAnterior)
            vFoto.id = 0
            If mensajesPorConsola Then
                Console.WriteLine(My.Resources.ERROR_GUARDAR & vbNewLine & vbNewLine & ex.Message & vbNewLine)
            Else
                MessageBox.Show(My.Resources.ERROR_GUARDAR & vbNewLine & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try

        ' The photo is returned even when saving failed, with its bytes but, after a rollback, no
        ' id, since no row was stored. The error is only shown, never thrown.
        Return vFoto
    End Function

    ''' <summary>
    ''' foto_id must be numeric and above zero, so "12" loads photo 12. A missing, non-numeric or
    ''' zero value returns Nothing, and only a loaded row with a positive id is returned.
    ''' </summary>
    Private Function ObtenerPDFFactura() As foto
        Dim vIdFoto As String = Factura.getAdicional("foto_id")
        If IsNumeric(vIdFoto) AndAlso CDbl(vIdFoto) > 0 Then
            Dim foto As New modEntities.foto
            foto.FillByfoto(CInt(vIdFoto), getConn)
            If foto.id > 0 Then
                ' Fills in the real file content from the photo web service before returning.
                modWebServices.ClsFoto.GetWsFotoReal(foto)
                Return foto
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Shows the single PDF in a modal viewer and disposes of the form on close.
    ''' </summary>
    Private Sub MostrarPDFFactura(fot As modEntities.foto)
        Dim vFot As New List(Of modEntities.foto) From {fot}
        Using frm As New modImagenes.FrmImagen(vFot, fot, True, True)
            frm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Opens a non-modal preview of a copy of the current invoice.
    ''' </summary>
    Public Sub ImprimirCopiaFacturaVenta()
        Dim frm As New FrmConsultaReports
        Dim rpt As New rptFacturaVentaCopia
        rpt.CargarDatos(Factura)
        frm.ReportViewer1.Report = rpt
        frm.ReportViewer1.RefreshReport()
        frm.Show()
    End Sub

    ''' <summary>
    ''' Picks the default printer's paper size whose kind name matches the parameter, which defaults
    ''' to "LEGAL", ignoring case. With no match, the printer's default size stays. Margins are then
    ''' set to zero before the preview opens.
    ''' </summary>
    Public Sub PrintDescripcionDeCompraGarsania()
        Dim pagesettings As New Printing.PageSettings
        'Lo tomamos del parametro
        Dim tamanioPagina As String = modEntities.parametro.GetValor("TAMANIO PAGINA DESCRIPCION COMPRA", "LEGAL", "Tamaño de página para la descripción de compra.")
        For x As Integer = 0 To pagesettings.PrinterSettings.PaperSizes.Count - 1
            If pagesettings.PrinterSettings.PaperSizes.Item(x).Kind.ToString.ToUpper = tamanioPagina.ToUpper Then
                pagesettings.PaperSize = pagesettings.PrinterSettings.PaperSizes.Item(x)
                Exit For
            End If
        Next
        pagesettings.Margins = New Printing.Margins(0, 0, 0, 0)
        ' DocImprimir is assigned these settings so that its pages use the chosen size and the
        ' zero margins.
        DocImprimir.DefaultPageSettings = pagesettings 'Asigno pagesetting por default al DocImprimir para que tome los margenes
        DocImprimir.DocumentName = "Descripcion de Compra"
        Using printerpreview As New PrintPreviewDialog
            printerpreview.Document = DocImprimir
            printerpreview.ShowDialog()
        End Using
    End Sub

#End Region

End Class
