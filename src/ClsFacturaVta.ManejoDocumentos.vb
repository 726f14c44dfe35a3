' Prints a sales invoice onto a pre-printed form, records that an invoice's voucher was emailed,
' and loads a client's most recent invoices and pre-invoices along with their product photos. The
' print handler reads the shared Factura and draws the header, item rows, totals and payment
' details in millimetres. It makes up to two passes on one page, with the second drawn 155 mm
' lower. The two loaders query by Cliente.id, keep the newest records up to a limit, load
' relations, and then attach photos from a web service when a parameter is "1". cutString inserts
' the line breaks the print handler counts to advance rows.
Option Compare Text
Imports System.Drawing.Printing
Imports modEntities
Imports modFunciones
Imports MySql.Data.MySqlClient
Imports modFiscal
Imports modServicios
Imports modComunicacion
Imports modEstilos
Imports modStock
Imports modWebServices

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "Manejo de Documentos"
    ''' <summary>
    ''' Draws every element at fixed coordinates. X positions are offset by PosActualCen and Y
    ''' positions by PosActualVer, so one pair of variables moves the whole layout.
    ''' </summary>
    Private Sub DocImprimir_PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs) Handles DocImprimir.PrintPage

        Dim OFont As Font
        Dim PosActualCen As Single
        Dim PosActualVer As Single
        Dim x_RazonSocial As String = ""
        Dim prmLineaFact As New StringFormat()


        prmLineaFact.Alignment = StringAlignment.Far
        ' Subtracting 27 from every X shifts the layout 27 mm left. PosActualVer starts at 0 and
        ' becomes -155 for the second pass, so 11 - (-155) puts the date at 166 mm.
        PosActualCen = 27
        PosActualVer = 0
        OFont = New Font("Courier New", 11)
        Dim OFont8 As New Font("Courier New", 8)
        Dim OFont9 As New Font("Courier New", 9)
        Dim OFont12 As New Font("Courier New", 12)
        Dim OFont12B As New Font("Courier New", 12, FontStyle.Bold)


        ' All coordinates below are millimetres because of this unit.
        e.Graphics.PageUnit = System.Drawing.GraphicsUnit.Millimeter

        ' The document number and a dash are prefixed only when it is positive, for example "12345
        ' - " followed by the name.
        If Factura.Entidad.nro_documento > 0 Then
            x_RazonSocial = Factura.Entidad.nro_documento & " - "
        End If

        ' Two passes print two copies on the same page. The first pass exits early when x_Finaliza
        ' is set.
        For x_vueltas As Integer = 1 To 2

            'CABECERA
            With e.Graphics
                .DrawString(Factura.fecha.Date, OFont, Brushes.Black, 180 - PosActualCen, 11 - PosActualVer)
                .DrawString(x_RazonSocial & Factura.Entidad.AyN, OFont, Brushes.Black, 65 - PosActualCen, 34 - PosActualVer)
                .DrawString(Factura.Entidad.domicilio & " Tel: " & Factura.Entidad.v_telefonosLinea, OFont, Brushes.Black, 65 - PosActualCen, 41 - PosActualVer)
                ' Credit and debit notes print their own type. Other invoices are titled by
                ' whether any payment is on current account.
                If New String() {"NOTA DE CREDITO", "NOTA DE DEBITO"}.Contains(Factura.tipo_factura) Then
                    .DrawString(Factura.tipo_factura, OFont, Brushes.Black, 44 - PosActualCen, 49 - PosActualVer)
                Else
                    ' Under Option Compare Text this "=" comparison ignores case.
                    If Factura.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then
                        .DrawString("FACTURA CTA CTE", OFont, Brushes.Black, 44 - PosActualCen, 49 - PosActualVer)
                    Else
                        .DrawString("FACTURA CONTADO", OFont, Brushes.Black, 44 - PosActualCen, 49 - PosActualVer)
                    End If
                End If

                ' pos is the row offset in mm added to the header's Y of 58. It is raised to 8
                ' before the first row is drawn, so that row lands at 66 mm.
                Dim pos As UInt16 = 4
                Dim x_Subtotal As Decimal = 0
                Dim x_cantLineas As Int32
                .DrawString("Articulo", OFont, Brushes.Black, 42 - PosActualCen, 58 - PosActualVer)
                .DrawString("Cantidad", OFont, Brushes.Black, 64 - PosActualCen, 58 - PosActualVer)
                .DrawString("Descripcion", OFont, Brushes.Black, 90 - PosActualCen, 58 - PosActualVer)
                .DrawString("Precio", OFont, Brushes.Black, 170 - PosActualCen, 58 - PosActualVer)
                .DrawString("Importe", OFont, Brushes.Black, 198 - PosActualCen, 58 - PosActualVer)

                For Each renglon In Factura.getSourceLineas
                    pos = pos + 4
                    .DrawString(renglon.v_CodigoBarra, OFont9, Brushes.Black, 42 - PosActualCen, 58 - PosActualVer + pos)
                    .DrawString(renglon.cant, OFont9, Brushes.Black, 67 - PosActualCen, 58 - PosActualVer + pos)
                    ' Breaks descriptions longer than 38 characters into several lines.
                    Dim x_Descripcion As String = cutString(renglon.descrip, 38)    'Permite mandar la descripcion con saltos de linea para que en la impresión sea mas claro
                    .DrawString(x_Descripcion, OFont9, Brushes.Black, 90 - PosActualCen, 58 - PosActualVer + pos)
                    .DrawString(String.Format("{0:c}", renglon.v_PrecioBonificado), OFont9, Brushes.Black, 170 - PosActualCen, 58 - PosActualVer + pos)
                    .DrawString(String.Format("{0:c}", renglon.v_Subtotal), OFont9, Brushes.Black, 198 - PosActualCen, 58 - PosActualVer + pos)
                    x_Subtotal += renglon.v_Subtotal
                    ' Each CR in the broken description marks an extra printed line. A
                    ' 90-character description becomes 3 pieces with 2 breaks, so pos advances a
                    ' further 8 mm.
                    x_cantLineas = x_Descripcion.Split(Chr(13)).Count - 1
                    If x_cantLineas > 0 Then
                        pos = pos + (4 * x_cantLineas)
                    End If
                Next

                If Factura.lst_Pago.Where(Function(p) p.recargo > 0).Count > 0 Then
                    Dim x_subtotal_ As Decimal = Factura.lst_Pago.Sum(Function(pa) pa.v_total) - x_Subtotal
                End If

                Dim x_Finaliza As Boolean = False

                ' Twenty single-line items give pos = 4 + 20 × 4 = 84, which is over 80. The
                ' totals block is then pushed below the rows, and the second copy is skipped.
                If pos > 80 Then
                    'Si tiene más de 20 renglones, acá la última hoja junta las pre factura                    
                    .DrawString(Factura.tipo_factura, OFont12, Brushes.Black, 62 - PosActualCen, 115 - PosActualVer + pos)
                    .DrawString(Factura.tipo & " " & Factura.nro_factura, OFont, Brushes.Black, 62 - PosActualCen, 120 - PosActualVer + pos)
                    .DrawString(Factura.ticket_proforma, OFont12, Brushes.Black, 140 - PosActualCen, 125 - PosActualVer + pos)
                    .DrawString(String.Format("{0:c}", x_Subtotal), OFont12B, Brushes.Black, 230 - PosActualCen, 130 - PosActualVer + pos, prmLineaFact)
                    .DrawString("Vddor: " & Factura.UsuarioNombre.ToUpper, OFont9, Brushes.Black, 37 - PosActualCen, 135 - PosActualVer + pos)
                    x_Finaliza = True
                Else
                    ' Short invoices keep the totals at fixed heights. The seller line still moves
                    ' with pos.
                    .DrawString(Factura.tipo_factura, OFont12, Brushes.Black, 62 - PosActualCen, 115 - PosActualVer)
                    .DrawString(Factura.tipo & " " & Factura.nro_factura, OFont, Brushes.Black, 62 - PosActualCen, 120 - PosActualVer)
                    .DrawString(Factura.ticket_proforma, OFont12, Brushes.Black, 140 - PosActualCen, 120 - PosActualVer)
                    ' prmLineaFact right-aligns the total so its right edge sits at 230 - 27 = 203
                    ' mm.
                    .DrawString(String.Format("{0:c}", x_Subtotal), OFont12B, Brushes.Black, 230 - PosActualCen, 121 - PosActualVer, prmLineaFact)
                    .DrawString("Vddor: " & Factura.UsuarioNombre.ToUpper, OFont9, Brushes.Black, 37 - PosActualCen, 121 - PosActualVer + pos)
                End If

                ' LineaTarjeta stays empty until the first card payment, so the "Tjetas:" label is
                ' drawn once.
                Dim LineaTarjeta As String = ""
                ' Lists payments that are neither cash nor current account, in forma_pago_id
                ' order. Each one advances pos by 4 mm, even when it is neither a card nor a
                ' cheque.
                For Each pa In Factura.lst_Pago.Where(Function(p) p.Forma_pago.tipo <> "EFECTIVO" And p.Forma_pago.tipo <> "CTA CTE").OrderBy(Function(p) p.forma_pago_id).ToList
                    pos = pos + 4
                    If pa.PagoTarjeta.id > 0 Then
                        If LineaTarjeta = "" Then
                            .DrawString("Tjetas: ", OFont8, Brushes.Black, 37 - PosActualCen, 121 - PosActualVer + pos)
                        End If

                        LineaTarjeta = "$" & pa.PagoTarjeta.importe.ToString & " " & pa.PagoTarjeta.Tarjeta_Cobro.Tarjeta.nombre & " Lt:" & pa.PagoTarjeta.Lote_.nro_lote & " Cp:" & pa.PagoTarjeta.cupon
                        .DrawString(LineaTarjeta, OFont8, Brushes.Black, 49 - PosActualCen, 121 - PosActualVer + pos)
                    ElseIf pa.ChequeMovimiento.id > 0 Then
                        Dim x_Texto As String = pa.ChequeMovimiento.Cheque.vDetalle
                        .DrawString(x_Texto, OFont8, Brushes.Black, 37 - PosActualCen, 121 - PosActualVer + pos)
                    End If
                Next
                If Factura.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then
                    ' Resetting pos to 8 starts the current-account column at 129 mm, whatever the
                    ' number of rows. Entrega sums ImportePesos over every payment other than
                    ' current account.
                    pos = 8

                    .DrawString("Entrega: " & String.Format("{0:c}", Factura.lst_Pago.FindAll(Function(p) p.Forma_pago.tipo <> "CTA CTE").Sum(Function(p) p.ImportePesos)), OFont8, Brushes.Black, 195 - PosActualCen, 121 - PosActualVer + pos)
                    ' One line is printed per current-account payment, showing its instalment
                    ' count and instalment amount.
                    For Each pa In Factura.lst_Pago.Where(Function(p) p.Forma_pago.tipo = "CTA CTE").ToList
                        pos = pos + 4
                        Dim lineaCuotas As String = "Cuotas (" & pa.PagoCtaCte.cuotas & "): " & String.Format("{0:c}", pa.v_importe_cuota)
                        .DrawString(lineaCuotas, OFont8, Brushes.Black, 195 - PosActualCen, 121 - PosActualVer + pos)
                    Next
                End If

                ' A long invoice fills the page, so the second copy is not printed.
                If x_Finaliza Then
                    Exit For
                End If

            End With

            ' Moves the second copy 155 mm down the page.
            PosActualVer = PosActualVer - 155
        Next

        ' The whole output fits on one page.
        e.HasMorePages = False

        ' Disposes the fonts this handler created.
        OFont.Dispose()
        OFont8.Dispose()
        OFont9.Dispose()
        OFont12.Dispose()
        OFont12B.Dispose()

    End Sub

#End Region


#Region "Enviar por Email"

    ''' <summary>
    ''' Does nothing when no characteristic has tipo "FACTURA.COMPROBANTE_ENVIADO". The observation
    ''' prompt appears only when pedirObser is true and the characteristic asks for observations.
    ''' </summary>
    Protected Sub ActualizarCaracteristicaEnvioMail(FacturaId As Integer, Optional pedirObser As Boolean = True)
        Dim caracteristica_MAIL_ENVIADO As caracteristica = ClsEnumerados.Instancia.lstCaracteristica.Find(Function(x) x.tipo = "FACTURA.COMPROBANTE_ENVIADO")
        If Not caracteristica_MAIL_ENVIADO Is Nothing Then
            Dim fc As New factura_caracteristica
            If pedirObser Then
                If caracteristica_MAIL_ENVIADO.vAdicPedirObservaciones Then
                    Dim frm As Form = New FrmIngresar("Mail Enviado: ", "Obs.", "", "V"c, 0, True, True)
                    modEstilos.ClsEstilo.AplicarEstilo(frm, ClsVariablesSesion.Instancia)
                    If frm.ShowDialog = DialogResult.OK Then
                        ' The dialog's Tag text is stored as both the start and the end
                        ' observation. On cancel, both stay unset.
                        fc.observacion_inicio = frm.Tag
                        fc.observacion_fin = frm.Tag
                    End If
                End If
            End If
            ' Start and end get the same timestamp and user, so the record marks a single instant.
            fc.inicio = FechaHora
            fc.caracteristica_id = caracteristica_MAIL_ENVIADO.id
            fc.usuario_inicio_id = ClsVariablesSesion.Instancia.Usuario.id
            fc.fin = FechaHora
            fc.usuario_fin_id = ClsVariablesSesion.Instancia.Usuario.id
            fc.factura_id = FacturaId
            ' Inserts using the class's current connection and transaction.
            fc.Insert(getConn, gettrn)
        End If

    End Sub
#End Region
#Region "OtrasFunciones"
    Public Sub CargarFacturasDeEntidad(desde As Date, hasta As Date, sucursal_id As Integer, limite As Integer, Optional caja_operacion_id As Integer = 0, Optional filtrarPorFechaCreacion As Boolean = False)
        ' Fetches the client's invoices. The flag built from sucursal_id is True only when
        ' sucursal_id is 0 or less.
        lstFactura = factura.FillListByParameters(getConn, "", desde, hasta, Cliente.id, IIf(sucursal_id > 0, False, True), "CLIENTE", 0, "AMBOS", True, sucursal_id, 0, Nothing, 0, 0, filtrarPorFechaCreacion, 0, caja_operacion_id, Nothing, 0, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        lstFactura = lstFactura.OrderByDescending(Function(x) x.id).ToList
        ' After sorting newest id first, keeps at most limite records. With 50 found and limite
        ' 10, GetRange(0, 10) is taken. A negative limite makes GetRange throw.
        lstFactura = lstFactura.GetRange(0, IIf(lstFactura.Count > limite, limite, lstFactura.Count))
        ' Relations are loaded only for the kept invoices. The photo step below relies on
        ' lst_FacturaLinea and Producto being filled here.
        lstFactura = factura.CargarRelaciones(lstFactura, Nothing, True)
        'CARGA LAS FOTOS DE LOS PRODUCTOS
        If "1" = parametro.GetValor("USA WEBSERVICE FOTOS", "0", "Si las fotos se guardan en un webservice en vez de la BD.", ClsEnumerados.Acceso.Administrador, "IMAGENES") Then
            Dim lstProductos As New List(Of producto)
            For Each fc As factura In lstFactura
                lstProductos.AddRange(fc.lst_FacturaLinea.FindAll(Function(x) x.producto_id > 0).Select(Function(x) x.Producto))
            Next
            ' Distinct ids mean each product's photos are queried once, even if it appears on many
            ' lines.
            Dim lstIds As List(Of Integer) = lstProductos.Select(Function(x) x.id).Distinct.ToList
            Dim lstFotos As List(Of foto) = foto.FillListByProductoIds(lstIds, getConn(), Date.MinValue)

            'BUSCA LAS FOTOS EN EL WEB SERVICE
            modWebServices.ClsFoto.GetWsFotos(lstFotos, True)

            'ASIGNA LAS FOTOS A LOS PRODUCTOS
            For Each x_SC As factura In lstFactura
                For Each lineaf As factura_linea In x_SC.lst_FacturaLinea
                    If lineaf.producto_id > 0 Then
                        ' Each line's product gets only the photos whose producto_id matches.
                        ' Lines without a product are skipped.
                        lineaf.Producto.lst_Foto = lstFotos.FindAll(Function(x) x.producto_id = lineaf.producto_id)
                    End If
                Next
            Next
        End If
    End Sub


    Public Sub CargarPrefacturasDeEntidad(desde As Date, hasta As Date, sucursal_id As Integer, limite As Integer, Optional caja_operacion_id As Integer = 0)
        ' Same sequence as CargarFacturasDeEntidad: filter by the client, sort newest first, trim
        ' to limite, load relations, then attach photos.
        LstPreFacturas = prefactura.FillListByParameters(desde, hasta, "", Nothing, 0, sucursal_id, Cliente.id, Nothing, Nothing, 0, 0, 0, getConn())
        LstPreFacturas = LstPreFacturas.OrderByDescending(Function(x) x.id).ToList
        LstPreFacturas = LstPreFacturas.GetRange(0, IIf(LstPreFacturas.Count > limite, limite, LstPreFacturas.Count))
        LstPreFacturas = prefactura.CargarRelaciones(LstPreFacturas, Nothing)
        'CARGA LAS FOTOS DE LOS PRODUCTOS
        If "1" = parametro.GetValor("USA WEBSERVICE FOTOS", "0", "Si las fotos se guardan en un webservice en vez de la BD.", ClsEnumerados.Acceso.Administrador, "IMAGENES") Then
            Dim lstProductos As New List(Of producto)
            For Each pf As prefactura In LstPreFacturas
                ' Only lines with a positive producto_id contribute products.
                lstProductos.AddRange(pf.lst_PrefacturaLinea.FindAll(Function(x) x.producto_id > 0).Select(Function(x) x.Producto))
            Next
            Dim lstIds As List(Of Integer) = lstProductos.Select(Function(x) x.id).Distinct.ToList
            Dim lstFotos As List(Of foto) = foto.FillListByProductoIds(lstIds, getConn(), Date.MinValue)

            'BUSCA LAS FOTOS EN EL WEB SERVICE
            modWebServices.ClsFoto.GetWsFotos(lstFotos, True)

            'ASIGNA LAS FOTOS A LOS PRODUCTOS
            For Each x_PF As prefactura In LstPreFacturas
                For Each lineaf As prefactura_linea In x_PF.lst_PrefacturaLinea
                    If lineaf.producto_id > 0 Then
                        ' Assigns each product the photos matching its line's producto_id.
                        lineaf.Producto.lst_Foto = lstFotos.FindAll(Function(x) x.producto_id = lineaf.producto_id)
                    End If
                Next
            Next
        End If
    End Sub
#End Region


    ''' <summary>Breaks a text into lines of at most largo characters, so a long description prints on several lines.</summary>
    Private Function cutString(texto As String, largo As Integer) As String
        ' Null, empty, or short text is returned unchanged, so the print handler counts zero extra
        ' lines.
        If String.IsNullOrEmpty(texto) OrElse texto.Length <= largo Then Return texto
        Dim lineas As New List(Of String)
        For i = 0 To texto.Length - 1 Step largo
            ' Pieces are taken every largo characters, and the last one holds the remainder. With
            ' 90 characters and largo 38, the pieces are 38, 38 and 14.
            lineas.Add(texto.Substring(i, Math.Min(largo, texto.Length - i)))
        Next
        ' Each CRLF adds one CR, which is what the print handler counts to advance pos.
        Return String.Join(vbCrLf, lineas)
    End Function

End Class
