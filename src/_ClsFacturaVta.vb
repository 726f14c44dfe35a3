' Turns the current invoice, Factura, into printed or stored output. GenerarReporteFactura maps a
' configured format name to a Telerik report loaded with the invoice, and ImprimirFormatoComanda
' either previews such a report or sends it straight to the comanda printer. SubirPDFFactura
' renders a PDF, stores it as a foto row inside a transaction and links it to the invoice through
' its "foto_id" extra; ObtenerPDFFactura follows that link back and MostrarPDFFactura displays the
' result. PrintDescripcionDeCompraGarsania prepares DocImprimir and opens a preview, which raises
' DocImprimir_PrintPage to draw the invoice with GDI+. Option Compare Text makes the "=" string
' tests in this file, such as the payment type checks, case-insensitive.
Option Compare Text

Imports System.Drawing
Imports System.Linq
Imports System.Collections.Generic

Imports MySql.Data.MySqlClient
Imports System.Windows
Imports modEntities
Imports modReportes
Imports modFunciones.FuncUtiles
Imports System
Imports System.Data

Partial Public Class ClsFacturaVta
    Inherits modEntities.ClsMain


    ''' <summary>
    ''' The format name is trimmed and uppercased before matching, so " fe a4" selects the "FE A4"
    ''' branch. No return type is declared, so the result is Object. An unknown name shows a message
    ''' on the console or in a box, then the function ends with no Return and yields Nothing.
    ''' Reimprimiendo reaches only the "FE A4" and "FACTURA DUPLICADO" reports.
    ''' </summary>
    Public Function GenerarReporteFactura(ByVal tipoComprobante As String, Optional ByVal mensajesPorConsola As Boolean = False, Optional ByVal Reimprimiendo As Boolean = False)

        Select Case tipoComprobante.Trim.ToUpper
            Case "FE A4"
                Dim rpt As New rptFEPadre
                rpt.CargarDatos(Factura, Reimprimiendo)
                Return rpt

            ' Uses the same report class as "FE A4", but always loads it with False in place of
            ' the Reimprimiendo flag.
            Case "FE CON TALON RETIRO"
                Dim rpt As New rptFEPadre
                rpt.CargarDatos(Factura, False)
                Return rpt

            Case "FE COMANDA"
                Dim rpt As New rptFacturaEComanda
                rpt.CargarDatos(Factura)
                Return rpt

            Case "REMITO"
                Dim rpt As New rptComprobanteVenta(modEntities.ClsVariablesSesion.Instancia)
                rpt.CargarDatos(Factura, False, Nothing)
                Return rpt

            Case "PROFORMA"
                Dim rpt As New rptFacturaPrueba
                rpt.CargarDatos(Factura, "")
                Return rpt

            Case "PROFORMA SIN GARANTIA"
                Dim rpt As New rptFacturaPruebaSinGarantia
                rpt.CargarDatos(Factura, "")
                Return rpt

            Case "PRUEBA COMANDA"
                Dim rpt As New rptFacturaPruebaComanda
                rpt.CargarDatos(Factura)
                Return rpt

            ' This report takes a list of invoices, so the single invoice is wrapped in a
            ' one-element list.
            Case "PRUEBA LOTE A5"
                Dim rpt As New rptFacturaNono
                Dim lstFacturas As New List(Of factura)

                lstFacturas.Add(Factura)

                rpt.CargarDatos(lstFacturas)
                Return rpt

            Case "PREIMPRESO PY"
                Dim rpt As New rptFacturaPreImpresoOyD
                rpt.CargarDatos(Factura, "PREIMPRESO PY")
                Return rpt

            ' Wraps the invoice in a one-element list like the batch format, and also passes the
            ' reprint flag.
            Case "FACTURA DUPLICADO"
                Dim rpt As New rptPedidoDuplicado
                Dim lstFacturas As New List(Of factura)

                lstFacturas.Add(Factura)

                rpt.CargarDatos(Nothing, lstFacturas, True, Reimprimiendo)
                Return rpt

            Case "FACTURA REMITO SALIDA"
                Dim rpt As New rptComprobanteExpediciones
                rpt.CargarDatos(Factura)
                Return rpt

            Case "PROFORMA CON TALON RETIRO"
                Dim rpt As New rptFacturaPruebaConTalonRetiro
                rpt.CargarDatos(Factura, "")
                Return rpt

            Case Else
                ' Callers running without a UI set mensajesPorConsola, which sends the message to
                ' the console instead of showing a message box.
                If mensajesPorConsola Then
                    Console.WriteLine(String.Format("No se encuentra bien configurado el formato de reporte a utilizar para el punto de venta {0} {1}.", Factura.Pto_vta.vNro, Factura.Pto_vta.descripcion))
                Else
                    MessageBox.Show(String.Format("No se encuentra bien configurado el formato de reporte a utilizar para el punto de venta {0} {1}.", Factura.Pto_vta.vNro, Factura.Pto_vta.descripcion))
                End If

        End Select

    End Function
    ''' <summary>
    ''' Only the literal value "1" of the preview parameter opens the viewer; any other value prints
    ''' directly to My.Settings.ImpresoraComanda.
    ''' </summary>
    Private Sub ImprimirFormatoComanda(ByVal rpt As Telerik.Reporting.Report)
        Dim mostrarComandaPorPantalla = modEntities.parametro.GetValor("PREVISUALIZAR IMPRESION COMANDA", "1", "1=Abre el preview de cómo se imprimirá la comanda; el usuario debe presionar el botón Imprimir. 0=No se previsualiza, se envía directo a imprimir.", ClsEnumerados.Acceso.Solo_Lectura_y_Escritura, "VENTA,REPORTES") = "1"

        If (mostrarComandaPorPantalla) Then
            Dim frm As New modReportes.FrmConsultaReports
            ' The preview opens as a non-modal MDI child of the session's main window, so this
            ' method returns before the user prints.
            frm.ReportViewer1.Report = rpt
            frm.MdiParent = modEntities.ClsVariablesSesion.Instancia.GetMDI
            frm.ReportViewer1.RefreshReport()
            frm.Show()
        Else
            'Impresión directa
            If String.IsNullOrWhiteSpace(My.Settings.ImpresoraComanda) Then
                Dim vta As New ClsVentaAgilProdCant
                vta.ConfigurarImpresoraDefectoComandas()
            End If

            Dim cantCopiasComanda = 1 'Por defecto se imprime una vez la comanda

            ' The copy count comes from the comanda type's recordatorio when that type has an id
            ' and a positive value. Otherwise it is the number of entries in the point of sale's
            ' vCopiasDefectoAdic, and 1 if that list is empty. Example: recordatorio 0 and two
            ' entries give 2 copies.
            If Factura.vCaracteristicaTipoComanda.id > 0 AndAlso Factura.vCaracteristicaTipoComanda.recordatorio > 0 Then
                cantCopiasComanda = Factura.vCaracteristicaTipoComanda.recordatorio
            Else
                If Factura.Pto_vta.vCopiasDefectoAdic.Count > 0 Then
                    cantCopiasComanda = Factura.Pto_vta.vCopiasDefectoAdic.Count
                End If
            End If

            ' A failed direct print is reduced to a message box; the exception is not passed to
            ' the caller.
            Try
                modReportes.ClsReportes.ImprimirDirecto(rpt, My.Settings.ImpresoraComanda, cantCopiasComanda)
            Catch ex As Exception
                MessageBox.Show("No se pudo realizar la impresión de la comanda.", "Atención", MessageBoxButtons.OK)
            End Try

        End If
    End Sub


    ''' <summary>
    ''' Opens a modal signature dialog. On OK, the image carried in the form's Tag and the typed
    ''' clarification are copied into Factura, and the function returns True. Any other result
    ''' leaves the invoice unchanged and returns False.
    ''' </summary>
    Private Function SolicitarFirma() As Boolean

        Using Frm As New modImagenes.FrmFirmaDigital
        Dim newImage As Image

        If Frm.ShowDialog = DialogResult.OK Then
            newImage = Frm.Tag
            Factura.vFirma = newImage
            Factura.vAclaracion = Frm.aclaracion
            Return True
        Else
            Return False
        End If
        End Using

    End Function

    ''' <summary>
    ''' Callers may pass an already loaded report; otherwise a default electronic-invoice report is
    ''' built from Factura.
    ''' </summary>
    Private Function SubirPDFFactura(Optional ByVal mensajesPorConsola As Boolean = False, Optional ByVal rpt As Telerik.Reporting.Report = Nothing) As modEntities.foto
        Dim reporte As Telerik.Reporting.Report = rpt

        If reporte Is Nothing Then
            reporte = New modReportes.rptFacturaElectronica()
            CType(reporte, modReportes.rptFacturaElectronica).CargarDatos(Factura)
        End If

        ' The PDF file name comes from the invoice's prefix, type and number, with ".pdf"
        ' appended.
        Dim nombreRpt As String = $"{Factura.v_PrefijoTipoNro}.pdf"
        Dim foto As New modEntities.foto
        Dim oImagen As New modImagenes.ClsImagenFoto

        With foto
            .EstadoFila = "N"c
            .setAdicional("NOMBRE", nombreRpt)
            .setAdicional("PATH", modImagenes.ClsImagenFoto.PathAUtilizar)
            ' Both branches pass the flag's current value, so the console setting reaches the PDF
            ' export unchanged.
            If mensajesPorConsola Then
                .vArchivoAGuardar = modReportes.ClsReportes.ReporteToPDFBytes(reporte, nombreRpt, mensajesPorConsola)
            Else
                .vArchivoAGuardar = modReportes.ClsReportes.ReporteToPDFBytes(reporte, nombreRpt, False)
            End If
            ' The foto keeps the same bytes in both vArchivoAGuardar and foto; the insert below
            ' relies on the foto field.
            .foto = .vArchivoAGuardar
        End With

        ' The previous link is kept so the in-memory invoice can be restored if the transaction
        ' fails.
        Dim fotoIdAnterior = Factura.getAdicional("foto_id")
        IniciarTrn()

        Try
            Dim archivoBytes = foto.foto

            ' When photos go through the web service, the bytes are cleared before the insert so
            ' the database row holds no content. They are then restored so SetWsFoto can send
            ' them.
            If oImagen.usaWSFotos() Then foto.foto = Nothing
            foto.Insert(getConn, gettrn)
            foto.foto = archivoBytes

            If (oImagen.usaWSFotos) Then
                modWebServices.ClsFoto.SetWsFoto(foto, "P")
            End If

            ' The new foto id is linked and the invoice updated inside the same transaction.
            ' Commit happens only after both succeed, so a stored foto is never left without its
            ' invoice link.
            Factura.setAdicional("foto_id", foto.id.ToString)
            Factura.Update(getConn, gettrn)
            gettrn.Commit()
        Catch ex As Exception
            ' Besides rolling back, the old "foto_id" is put back on the in-memory invoice so it
            ' matches the database again.
            gettrn.Rollback()
            Factura.setAdicional("foto_id", fotoIdAnterior)
            If mensajesPorConsola Then
                Console.WriteLine(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & vbNewLine & ex.Message & vbNewLine)
            Else
                MessageBox.Show(My.Resources.Resources.ERROR_GUARDAR & vbNewLine & vbNewLine & ex.Message, "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' An id of 0 is the only sign of failure a caller receives, since the exception is
            ' handled here.
            foto.id = 0
        End Try
        ' After a rollback the photo keeps its bytes but has no id, since no row was stored.
        Return foto
    End Function
    ''' <summary>
    ''' Returns Nothing unless the invoice's "foto_id" extra is a positive number. Example: "15"
    ''' loads foto 15, while an empty or non-numeric value returns Nothing at once.
    ''' </summary>
    Private Function ObtenerPDFFactura() As modEntities.foto


        Dim fotoIdStr = Factura.getAdicional("foto_id")

        If IsNumeric(fotoIdStr) AndAlso fotoIdStr > 0 Then
            Dim foto As New modEntities.foto
            foto.FillByfoto(CInt(fotoIdStr), getConn)

            ' The high-resolution fetch and the return happen only when the fill produced a
            ' positive id; otherwise the function falls through to Nothing.
            If foto.id > 0 Then
                'Buscar la foto de alta resolución
                modWebServices.ClsFoto.GetWsFotoReal(foto)
                Return foto
            End If

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Shows the single foto in a modal image viewer, passing it both as the one-element list and
    ''' as the selected item.
    ''' </summary>
    Private Sub MostrarPDFFactura(ByVal fot As modEntities.foto)
        Using Frm As New modImagenes.FrmImagen(New List(Of foto) From {fot}, fot, True, True)
        Frm.ShowDialog()
        End Using
    End Sub


    ''' <summary>
    ''' Unlike the comanda preview, this viewer is opened without an MDI parent and is not modal.
    ''' </summary>
    Public Sub ImprimirCopiaFacturaVenta()
        Dim frm As New FrmConsultaReports
        Dim reporte = New rptFacturaVentaCopia

        reporte.CargarDatos(Factura)
        frm.ReportViewer1.Report = reporte
        frm.ReportViewer1.RefreshReport()
        frm.Show()

    End Sub
    Public Sub PrintDescripcionDeCompraGarsania()

        Dim PrintDefault As New Drawing.Printing.PageSettings

        ' The parameter value, "LEGAL" by default, is compared with each paper kind's enum name in
        ' uppercase. Example: "legal" matches PaperKind.Legal. If nothing matches, the printer's
        ' default paper size stays in effect.
        Dim tamanioColumnaLegal = modEntities.parametro.GetValor("TAMANIO PAGINA DESCRIPCION COMPRA", "LEGAL", "Tamaño de página para la descripción de compra.")

        For i = 0 To PrintDefault.PrinterSettings.PaperSizes.Count - 1
            If PrintDefault.PrinterSettings.PaperSizes(i).Kind.ToString.ToUpper = tamanioColumnaLegal.ToUpper Then
                PrintDefault.PaperSize = PrintDefault.PrinterSettings.PaperSizes(i)

                Exit For
            End If
        Next

        ' Zero margins are used because DocImprimir_PrintPage places every string at absolute
        ' millimetre coordinates.
        PrintDefault.Margins = New System.Drawing.Printing.Margins(0, 0, 0, 0)
        DocImprimir.DefaultPageSettings = PrintDefault
        DocImprimir.DocumentName = "Descripcion de Compra"

        ' Showing the preview raises DocImprimir.PrintPage to render the pages.
        Using dlg As New PrintPreviewDialog()
        dlg.Document = DocImprimir

        dlg.ShowDialog()
        End Using
    End Sub
    Private Sub DocImprimir_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles DocImprimir.PrintPage
        Dim Fuente As Font
        Dim DesplazamientoX As Single
        Dim desplazamientoY As Single
        Dim linea As String
        Dim Nombre As String = ""
        Dim v_strF As New StringFormat()
        v_strF.Alignment = StringAlignment.Far


        ' Every x is drawn 27 mm further left than its literal value. desplazamientoY starts at 0
        ' and drops by 155 after each copy, so the second copy lands 155 mm lower on the same
        ' sheet.
        DesplazamientoX = 27
        desplazamientoY = 0

        Fuente = New Font("Courier New", 11)
        Dim Fuente8 As New Font("Courier New", 8)
        Dim Fuente9 As New Font("Courier New", 9)
        Dim Fuente12 As New Font("Courier New", 12)
        Dim Fuente12Negrita As New Font("Courier New", 12, FontStyle.Bold)
        e.Graphics.PageUnit = GraphicsUnit.Millimeter

        ' The document number and a dash are prefixed to the name only when that number is
        ' positive.
        If Factura.Entidad.nro_documento > 0 Then
            Nombre = CStr(Factura.Entidad.nro_documento) & " - "
        End If


        ' Draws up to two copies of the invoice on one page; a long item list ends the loop after
        ' the first copy.
        For pag As Int16 = 1 To 2
            With e.Graphics

                ''Encabezado
                .DrawString(CStr(Factura.fecha.Date), Fuente, Brushes.Black, 180 - DesplazamientoX, 11 - desplazamientoY)

                .DrawString(Nombre & Factura.Entidad.AyN, Fuente, Brushes.Black, 65 - DesplazamientoX, 34 - desplazamientoY)
                .DrawString(Factura.Entidad.domicilio & " Tel: " & Factura.Entidad.v_telefonosLinea, Fuente, Brushes.Black, 65 - DesplazamientoX, 41 - desplazamientoY)

                ' Credit and debit notes print their own type. Other invoices print "FACTURA CTA
                ' CTE" if any payment is current-account, and "FACTURA CONTADO" otherwise.
                If New String() {"NOTA DE CREDITO", "NOTA DE DEBITO"}.Contains(Factura.tipo_factura) Then
                    .DrawString(Factura.tipo_factura, Fuente, Brushes.Black, 44 - DesplazamientoX, 49 - desplazamientoY)

                Else
                    If Factura.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then
                        .DrawString("FACTURA CTA CTE", Fuente, Brushes.Black, 44 - DesplazamientoX, 49 - desplazamientoY)
                    Else
                        .DrawString("FACTURA CONTADO", Fuente, Brushes.Black, 44 - DesplazamientoX, 49 - desplazamientoY)
                    End If

                End If

                ''Renglones de la factura detallada
                Dim item As Object
                ' renglon is the running vertical offset in millimetres. It starts at 4 and grows
                ' by 4 before each item, so the first item row sits at 66 mm on the first copy.
                Dim renglon As UInt16 = 4
                Dim totalImporte As Decimal = 0
                Dim totalDesc As Decimal

                Dim varDetalle As String

                .DrawString("Articulo", Fuente, Brushes.Black, 42 - DesplazamientoX, 58 - desplazamientoY)
                .DrawString("Cantidad", Fuente, Brushes.Black, 64 - DesplazamientoX, 58 - desplazamientoY)
                .DrawString("Descripcion", Fuente, Brushes.Black, 90 - DesplazamientoX, 58 - desplazamientoY)
                .DrawString("Precio", Fuente, Brushes.Black, 170 - DesplazamientoX, 58 - desplazamientoY)
                .DrawString("Importe", Fuente, Brushes.Black, 198 - DesplazamientoX, 58 - desplazamientoY)

                ' The line items are typed Object, so members such as v_CodigoBarra and v_Subtotal
                ' are resolved at run time.
                For Each item In Factura.getSourceLineas
                    renglon += 4
                    .DrawString(item.v_CodigoBarra, Fuente9, Brushes.Black, 42 - DesplazamientoX, 58 - desplazamientoY + renglon)
                    .DrawString(item.cant, Fuente9, Brushes.Black, 67 - DesplazamientoX, 58 - desplazamientoY + renglon)

                    varDetalle = cutString(item.descrip, 38)
                    .DrawString(varDetalle, Fuente9, Brushes.Black, 90 - DesplazamientoX, 58 - desplazamientoY + renglon)

                    .DrawString(String.Format("{0:c}", item.v_PrecioBonificado), Fuente9, Brushes.Black, 170 - DesplazamientoX, 58 - desplazamientoY + renglon)

                    .DrawString(String.Format("{0:c}", item.v_Subtotal), Fuente9, Brushes.Black, 198 - DesplazamientoX, 58 - desplazamientoY + renglon)

                    totalImporte += item.v_Subtotal

                    ' Each piece beyond the first after splitting the cut description on the
                    ' newline adds 4 mm. Example: three pieces add 8 mm, so the next item starts
                    ' 12 mm lower.
                    Dim vLineas = varDetalle.Split(vbNewLine).Count() - 1

                    If vLineas > 0 Then
                        renglon += (vLineas * 4)
                    End If
                Next


                ' When any payment carries a surcharge, totalDesc is the payment total minus the
                ' line total. Example: payments of 1100 against lines of 1000 give 100.
                If Factura.lst_Pago.Where(Function(p) p.recargo > 0).Count > 0 Then
                    totalDesc = Factura.lst_Pago.Sum(Function(pa) pa.v_total) - totalImporte
                End If
                ''Datos de la factura
                Dim aux As Boolean = False
                ' renglon reaches 84 at twenty single-line items, 4 + 4 × 20. Past 80 the footer
                ' is shifted down by renglon and aux is set so that only one copy is drawn.
                If renglon > 80 Then

                    .DrawString(Factura.tipo_factura, Fuente12, Brushes.Black, 62 - DesplazamientoX, 115 - desplazamientoY + renglon)
                    .DrawString(Factura.tipo & " " & Factura.nro_factura, Fuente, Brushes.Black, 62 - DesplazamientoX, 120 - desplazamientoY + renglon)
                    .DrawString(Factura.ticket_proforma, Fuente12, Brushes.Black, 140 - DesplazamientoX, 125 - desplazamientoY + renglon)
                    ' v_strF right-aligns the total so its right edge sits at 203 mm.
                    .DrawString(String.Format("{0:c}", totalImporte), Fuente12Negrita, Brushes.Black, 230 - DesplazamientoX, 130 - desplazamientoY + renglon, v_strF)

                    .DrawString("Vddor: " & Factura.UsuarioNombre.ToUpper, Fuente9, Brushes.Black, 37 - DesplazamientoX, 135 - desplazamientoY + renglon)

                    aux = True
                Else
                    .DrawString(Factura.tipo_factura, Fuente12, Brushes.Black, 62 - DesplazamientoX, 115 - desplazamientoY)
                    .DrawString(Factura.tipo & " " & Factura.nro_factura, Fuente, Brushes.Black, 62 - DesplazamientoX, 120 - desplazamientoY)
                    .DrawString(Factura.ticket_proforma, Fuente12, Brushes.Black, 140 - DesplazamientoX, 120 - desplazamientoY)
                    .DrawString(String.Format("{0:c}", totalImporte), Fuente12Negrita, Brushes.Black, 230 - DesplazamientoX, 121 - desplazamientoY, v_strF)

                    ' The vendor line stays at 121 mm plus renglon even in the short layout,
                    ' unlike the other footer strings on this branch.
                    .DrawString("Vddor: " & Factura.UsuarioNombre.ToUpper, Fuente9, Brushes.Black, 37 - DesplazamientoX, 121 - desplazamientoY + renglon)
                End If


                Dim auxTarjeta As String = ""


                ' Card and cheque payments are listed by forma_pago_id, excluding cash and
                ' current-account payments. Each adds 4 mm on top of the item offset. The
                ' "Tjetas:" label is drawn only before the first card, while auxTarjeta is still
                ' empty.
                For Each itemPago As modEntities.pago In Factura.lst_Pago.Where(Function(p) p.Forma_pago.tipo <> "EFECTIVO" And p.Forma_pago.tipo <> "CTA CTE").OrderBy(Function(p) p.forma_pago_id).ToList
                    renglon += 4
                    If (itemPago.PagoTarjeta.id > 0) Then
                        If auxTarjeta = "" Then
                            .DrawString("Tjetas: ", Fuente8, Brushes.Black, 37 - DesplazamientoX, 121 - desplazamientoY + renglon)
                        End If
                        auxTarjeta = "$" & itemPago.PagoTarjeta.importe.ToString & " " & itemPago.PagoTarjeta.Tarjeta_Cobro.Tarjeta.nombre & " Lt:" & itemPago.PagoTarjeta.Lote_.nro_lote & " Cp:" & itemPago.PagoTarjeta.cupon
                        .DrawString(auxTarjeta, Fuente8, Brushes.Black, 49 - DesplazamientoX, 121 - desplazamientoY + renglon)
                    Else
                        If itemPago.ChequeMovimiento.id > 0 Then
                            Dim strCheque = itemPago.ChequeMovimiento.Cheque.vDetalle
                            .DrawString(strCheque, Fuente8, Brushes.Black, 37 - DesplazamientoX, 121 - desplazamientoY + renglon)
                        End If


                    End If


                Next

                If Factura.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then

                    ' renglon is reset to 8, so the current-account block always starts at 129 mm
                    ' in the right-hand column, whatever the item count.
                    renglon = 8

                    Dim linea2 As String = "Entrega: "

                    ' The down payment is the sum of ImportePesos over every non-current-account
                    ' payment, formatted as currency for the current culture. Example: cash 200
                    ' and card 300 print "Entrega" with 500.
                    linea = linea2 & String.Format("{0:c}", (Factura.lst_Pago.FindAll(Function(p) p.Forma_pago.tipo <> "CTA CTE").Sum(Function(p) p.ImportePesos)))

                    .DrawString(linea, Fuente8, Brushes.Black, 195 - DesplazamientoX, 121 - desplazamientoY + (renglon))


                    For Each itemPago As modEntities.pago In Factura.lst_Pago.Where(Function(p) p.Forma_pago.tipo = "CTA CTE").ToList()
                        renglon += 4
                        Dim dosdecimales As String = "Cuotas (" & itemPago.PagoCtaCte.cuotas & "): "
                        Dim impcuotas As String = String.Format("{0:c}", itemPago.v_importe_cuota)

                        linea = dosdecimales & impcuotas
                        .DrawString(linea, Fuente8, Brushes.Black, 195 - DesplazamientoX, 121 - desplazamientoY + (renglon))

                    Next
                End If
                ' aux is set only by the long layout, so a long invoice stops after its first
                ' copy.
                If aux Then
                    Exit For
                End If

            End With
            desplazamientoY -= 155
        Next pag

        ' Everything fits on a single sheet, so no further PrintPage call is requested.
        e.HasMorePages = False
        Fuente.Dispose()
        Fuente8.Dispose()
        Fuente9.Dispose()
        Fuente12.Dispose()
        Fuente12Negrita.Dispose()
    End Sub

End Class
