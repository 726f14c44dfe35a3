' Prints the current Factura and builds credit and debit notes from an existing invoice. Two
' PrintPage handlers draw the invoice in millimetres with a fixed left offset: one on a plain A4
' page, the other on a pre-printed form. ArmarImpresionTicket sends the same data to a ticket
' printer through ClsCrearTicket. NotaFromFactura clones a source invoice into Me.Factura, clears
' it, and rebuilds its lines, extras and current-account payments with their signs set for the
' note; the AdecuarImporte helpers apply the same sign rules to lines and payments edited later.
' UpdateCampo and PersistirComunicacion write through getConn and gettrn. With Option Compare
' Text, string comparisons such as tipo = "NC" or "CTA CTE" match any letter case.
Option Compare Text
Option Strict Off
Imports modEntities
Imports modFunciones
Imports System.Windows.Forms

Partial Public Class ClsFacturaVta
    Inherits ClsMain

    ''' <summary>
    ''' Draws two copies of the invoice on one page. Every x is shifted left by izq (27 mm), so
    ''' column 65 prints at 38 mm. Every y has arriba subtracted, which places the second copy below
    ''' the first.
    ''' </summary>
    Private Sub ArmarImpresionA4(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        Dim fuente As Font
        Dim nombre As String = ""
        Dim izq As Single = 27
        Dim arriba As Single = 0
        fuente = New Font("Courier New", 11)
        Dim fuenteDet As New Font("Courier New", 9)
        e.Graphics.PageUnit = GraphicsUnit.Millimeter
        ' The document number is prefixed only when it is positive, producing text like "123 - "
        ' followed by AyN.
        If Factura.Entidad.nro_documento > 0 Then
            nombre = Factura.Entidad.nro_documento & " - "
        End If
        ' After the first pass arriba becomes -155, so on the second pass the date at 11 - arriba
        ' lands at 166 mm, 155 mm below the first copy.
        For copia As Int16 = 1 To 2
            With e.Graphics
                .DrawString(CStr(Factura.fecha.Date), fuente, Brushes.Black, 180 - izq, 11 - arriba)
                .DrawString(Factura.nro_factura, New Font("Courier New", 12), Brushes.Black, 65 - izq, 13 - arriba)
                .DrawString(nombre & Factura.Entidad.AyN, fuente, Brushes.Black, 65 - izq, 34 - arriba)
                .DrawString(Factura.Entidad.domicilio & " " & Factura.Entidad.v_telefonos, fuente, Brushes.Black, 65 - izq, 41 - arriba)
                If Factura.tipo = "NC" Then
                    .DrawString("NOTA DE CREDITO", fuente, Brushes.Black, 44 - izq, 49 - arriba)
                Else
                    .DrawString("DESCRIPCION DE COMPRA", fuente, Brushes.Black, 44 - izq, 49 - arriba)
                End If
                ' reglon starts at 4 and grows by 4 before each row, so the first detail row sits
                ' at 58 + 8 = 66 mm and later rows follow 4 mm apart.
                Dim reglon As UShort = 4
                Dim total As Decimal = 0
                .DrawString("Artículo", fuente, Brushes.Black, 42 - izq, 58 - arriba)
                .DrawString("Cant.", fuente, Brushes.Black, 72 - izq, 58 - arriba)
                .DrawString("Descripción", fuente, Brushes.Black, 90 - izq, 58 - arriba)
                .DrawString("Precio", fuente, Brushes.Black, 170 - izq, 58 - arriba)
                .DrawString("Importe", fuente, Brushes.Black, 198 - izq, 58 - arriba)
                For Each UnDet As factura_linea In Factura.lst_FacturaLinea
                    Dim des As String
                    reglon += 4
                    .DrawString(UnDet.cod_bar, fuenteDet, Brushes.Black, 42 - izq, 58 - arriba + reglon)
                    .DrawString(UnDet.cantidad, fuenteDet, Brushes.Black, 75 - izq, 58 - arriba + reglon)
                    des = UnDet.descripcion
                    ' Descriptions longer than 39 characters are cut to their first 38 characters
                    ' to fit before the price column.
                    If des.Length > 39 Then
                        des = des.Substring(0, 38)
                    End If
                    .DrawString(des, fuenteDet, Brushes.Black, 90 - izq, 58 - arriba + reglon)
                    .DrawString(String.Format("{0:c}", UnDet.precio), fuenteDet, Brushes.Black, 170 - izq, 58 - arriba + reglon)
                    .DrawString(String.Format("{0:c}", UnDet.v_Subtotal), fuenteDet, Brushes.Black, 198 - izq, 58 - arriba + reglon)
                    ' The printed total is the sum of the line subtotals drawn above. It is not
                    ' read from the invoice's own total.
                    total += UnDet.v_Subtotal
                Next
                .DrawString(String.Format("{0:c}", total), New Font("Courier New", 12, FontStyle.Bold), Brushes.Black, 200 - izq, 121 - arriba)

                ' The seller line is placed at 117 + reglon, so it moves down as detail rows are
                ' added.
                .DrawString("Vddor: " & Factura.UsuarioNombre.ToUpper, New Font("Courier New", 9), Brushes.Black, 38 - izq, 117 - arriba + reglon)
                Dim cadTarjetas As String
                cadTarjetas = ""
                ' Lists only non-cash, non-current-account payments, sorted by forma_pago_id.
                ' reglon continues from the detail rows and advances 4 mm per payment, even when
                ' that payment prints nothing.
                For Each unPago As pago In (From p1 As pago In Factura.lst_Pago Where p1.Forma_pago.tipo <> "EFECTIVO" And p1.Forma_pago.tipo <> "CTA CTE" Order By p1.forma_pago_id).ToList
                    reglon += 4
                    ' A card payment (PagoTarjeta.id > 0) takes precedence. A cheque is printed
                    ' only when there is no card, and a payment with neither leaves a blank row.
                    If unPago.PagoTarjeta.id > 0 Then
                        ' An empty cadTarjetas marks the first card, so the "Tjetas:" label is
                        ' drawn once, ahead of the first card's details.
                        If cadTarjetas = "" Then
                            .DrawString("Tjetas: ", New Font("Courier New", 8), Brushes.Black, 37 - izq, 121 - arriba + reglon)
                        End If
                        cadTarjetas = "$" & unPago.PagoTarjeta.importe.ToString & " " & unPago.PagoTarjeta.Tarjeta_Cobro.Tarjeta.nombre & " Lt:" & unPago.PagoTarjeta.Lote_.nro_lote & " Cp:" & unPago.PagoTarjeta.cupon
                        .DrawString(cadTarjetas, New Font("Courier New", 8), Brushes.Black, 49 - izq, 121 - arriba + reglon)
                    ElseIf unPago.ChequeMovimiento.id > 0 Then
                        Dim vDetalleCheque As String
                        vDetalleCheque = unPago.ChequeMovimiento.Cheque.vDetalle
                        .DrawString(vDetalleCheque, New Font("Courier New", 8), Brushes.Black, 37 - izq, 121 - arriba + reglon)
                    End If
                Next

                ' The current-account block is drawn in the right-hand column. Resetting reglon to
                ' 8 makes it start at 129 mm regardless of how many detail or payment rows were
                ' printed.
                If Factura.lst_Pago.Exists(Function(p) p.Forma_pago.tipo = "CTA CTE") Then

                    reglon = 8
                    ' Entrega is the sum of ImportePesos over every payment that is not current
                    ' account. For example, 300 in cash plus 200 by card prints 500.
                    Dim cadCtaCte As String = "Entrega: " & String.Format("{0:c}", Factura.lst_Pago.FindAll(Function(p) p.Forma_pago.tipo <> "CTA CTE").Sum(Function(p) p.ImportePesos))
                    .DrawString(cadCtaCte, New Font("Courier New", 8), Brushes.Black, 195 - izq, 121 - arriba + reglon)

                    ' Each current-account payment adds one 4 mm row showing its number of cuotas
                    ' and the per-quota amount.
                    For Each unPago As pago In Factura.lst_Pago.Where(Function(p) p.Forma_pago.tipo = "CTA CTE").ToList
                        reglon += 4
                        cadCtaCte = "Cuotas (" & unPago.PagoCtaCte.cuotas & "): " & String.Format("{0:c}", unPago.v_importe_cuota)
                        .DrawString(cadCtaCte, New Font("Courier New", 8), Brushes.Black, 195 - izq, 121 - arriba + reglon)
                    Next
                End If
            End With
            arriba = arriba - 155
        Next
        fuenteDet.Dispose()
    End Sub

    ''' <summary>
    ''' Positions the invoice fields for a pre-printed form. The layout uses the same millimetre
    ''' units and 27 mm left offset as the A4 handler.
    ''' </summary>
    Private Sub ArmarImpresionFacturaPreImpresa(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
        Dim izq As Single = 27
        Dim arriba As Single = 0
        Dim Legales As String = "NO SE ACEPTAN CAMBIOS NI DEVOLUCIONES SIN EXCEPCION. RECLAMOS AL 555-0100."
        Dim fuente As Font
        fuente = New Font("Courier New", 11)

        e.Graphics.PageUnit = GraphicsUnit.Millimeter
        For p As Int16 = 1 To 2
            With e.Graphics
                .DrawString(Factura.nro_factura, New Font("Courier New", 12), Brushes.Black, 180 - izq, 0 - arriba)
                .DrawString(CStr(Factura.fecha.Date), fuente, Brushes.Black, 180 - izq, 10 - arriba)

                ' The name, legajo, IVA condition and CUIL come from Factura.Cliente, while the
                ' address is taken from Factura.Entidad.
                .DrawString(Factura.Cliente.ApeyNom & " ", fuente, Brushes.Black, 45 - izq, 26 - arriba)
                Dim dom As String = Factura.Entidad.domicilio
                ' Addresses longer than 40 characters are cut to 39.
                If dom.Length > 40 Then
                    dom = dom.Substring(0, 39)
                End If
                .DrawString(dom, fuente, Brushes.Black, 48 - izq, 30 - arriba)
                .DrawString(Factura.Cliente.legajo, fuente, Brushes.Black, 173 - izq, 30 - arriba)
                .DrawString(Factura.Cliente.iva, fuente, Brushes.Black, 43 - izq, 35 - arriba)
                .DrawString(Factura.Cliente.cuil, fuente, Brushes.Black, 142 - izq, 35 - arriba)
                Dim reg As UShort = 4

                For Each FacLin As factura_linea In Factura.lst_FacturaLinea
                    reg += 4
                    .DrawString(FacLin.cantidad, New Font("Courier New", 9), Brushes.Black, 47 - izq, 53 - arriba + reg)

                    Dim des As String = FacLin.descripcion
                    If des.Length > 50 Then
                        des = des.Substring(0, 49)
                    End If
                    .DrawString(des, New Font("Courier New", 9), Brushes.Black, 75 - izq, 53 - arriba + reg)
                    ' For tipo A or M, each line shows its price without IVA and a net amount
                    ' equal to v_Subtotal minus v_montoIvaPeso. A subtotal of 121 with 21 of IVA
                    ' therefore prints 100. Other types print the price and subtotal as stored.
                    If Factura.tipo = "A" Or Factura.tipo = "M" Then
                        .DrawString(String.Format("{0:c}", FacLin.v_PrecioSinIva), New Font("Courier New", 9), Brushes.Black, 173 - izq, 53 - arriba + reg)
                        .DrawString(String.Format("{0:c}", FacLin.v_Subtotal - FacLin.v_montoIvaPeso), New Font("Courier New", 9), Brushes.Black, 208 - izq, 53 - arriba + reg)
                    Else
                        .DrawString(String.Format("{0:c}", FacLin.precio), New Font("Courier New", 9), Brushes.Black, 173 - izq, 53 - arriba + reg)
                        .DrawString(String.Format("{0:c}", FacLin.v_Subtotal), New Font("Courier New", 9), Brushes.Black, 208 - izq, 53 - arriba + reg)
                    End If
                Next
                .DrawString(Legales, New Font("Courier New", 9), Brushes.Black, 30 - izq, 163 - arriba)
                ' Writes the invoice total in words with Numero2Letras and uppercases it for the
                ' "TOTAL: PESOS" line.
                .DrawString("TOTAL: PESOS " & FuncUtiles.Numero2Letras(Factura.v_TotalFactura.ToString).ToUpper, New Font("Courier New", 9), Brushes.Black, 30 - izq, 166 - arriba)
                .DrawString("EXPEDIENTE Nº: " & Factura.ticket_proforma, New Font("Courier New", 9), Brushes.Black, 30 - izq, 169 - arriba)
                Dim observ As String = Factura.observacion
                ' Observations longer than 80 characters are cut to 79.
                If observ.Length > 80 Then
                    observ = observ.Substring(0, 79)
                End If
                .DrawString(observ, New Font("Courier New", 9), Brushes.Black, 35 - izq, 171 - arriba)

                ' Only tipo A and M get the breakdown: net (total minus IVA, rounded to 2
                ' decimals), other taxes, and IVA. Every tipo gets the total.
                If Factura.tipo = "A" Or Factura.tipo = "M" Then
                    .DrawString(String.Format("{0:c}", Math.Round(Factura.v_TotalFactura - Factura.v_TotalIva, 2)), New Font("Courier New", 9), Brushes.Black, 33 - izq, 188 - arriba)
                    .DrawString(Factura.v_TotalImpuestos, New Font("Courier New", 9), Brushes.Black, 67 - izq, 188 - arriba)
                    .DrawString(Math.Round(Factura.v_TotalIva, 2), New Font("Courier New", 9), Brushes.Black, 120 - izq, 188 - arriba)
                End If
                .DrawString(String.Format("{0:c}", Factura.v_TotalFactura), New Font("Courier New", 9), Brushes.Black, 203 - izq, 188 - arriba)
            End With
            If p > 1 Then
                e.HasMorePages = False
            Else
                e.HasMorePages = True
            End If
        Next

    End Sub
    ''' <summary>
    ''' Builds a ticket for the named printer. The heading is ND for a debit note, NC for any
    ''' tipo_factura other than "VENTA", and TICKET otherwise.
    ''' </summary>
    Protected Sub ArmarImpresionTicket(impresora As String)
        Dim tk = New ClsCrearTicket
        tk.impresora = impresora
        tk.TextoIzquierda(Factura.UsuarioNombre)
        tk.TextoDerecha(factura.Sucursal.nombre)
        ' A debit note gets the ND heading; any other tipo_factura than "VENTA" is printed with the NC heading.
        If factura.tipo_factura = "NOTA DE DEBITO" Then
            tk.TextoCentro("ND:  " & Factura.nro_factura)
        ElseIf factura.tipo_factura <> "VENTA" Then
            tk.TextoCentro("NC:  " & Factura.nro_factura)
        Else
            tk.TextoCentro("TICKET " & Factura.nro_factura)
        End If

        ' The date is day/month/two-digit year without zero padding. The entity name is printed at
        ' the opposite end of the same line.
        tk.TextoExtremos(Factura.fecha.Day & "/" & Factura.fecha.Month & "/" & Factura.fecha.Year.ToString.Substring(2, 2), Factura.AyNentidad)
        tk.EncabezadoVenta()
        tk.LineasGuion()

        ' Each line passes description, quantity and unit price. The total afterwards comes from
        ' v_TotalFactura, not from summing these lines.
        For Each det As factura_linea In factura.lst_FacturaLinea
            tk.AgregaArticulo(det.descripcion, det.cantidad, det.precio)
        Next
        tk.LineasTotales()
        tk.AgregaTotales("Total", factura.v_TotalFactura)

        tk.CortaTicket()
    End Sub
    Public Sub ImprimirPrefactura()
        ArmarImpresion(False)
    End Sub

    ''' <summary>
    ''' Sets Factura.marcado to valor whatever campo is named, then persists the field inside its
    ''' own transaction and commits. On failure it rolls back and throws a new Exception carrying
    ''' only the original message, so the original exception type and stack trace are not kept.
    ''' </summary>
    Public Sub UpdateCampo(campo As String, valor As Boolean)
        Try
            IniciarTrn()
            Factura.marcado = valor

            Factura.UpdateCampo(campo, valor, getConn, gettrn)

            gettrn.Commit()
        Catch ex As Exception
            gettrn.Rollback()
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Created on first read, so Get never returns Nothing. Assigning Nothing makes the next Get
    ''' create a fresh cred_deb_tipo.
    ''' </summary>
    Public Overloads Property CredDebTipo() As cred_deb_tipo
        Get
            If _CredDebTipo Is Nothing Then
                _CredDebTipo = New cred_deb_tipo
            End If
            Return _CredDebTipo
        End Get
        Set(value As cred_deb_tipo)
            _CredDebTipo = value
        End Set
    End Property
    ''' <summary>
    ''' Turns a source invoice into a credit or debit note. The source is kept in FacturaDeNota, and
    ''' all edits go to the Clone result held in Me.Factura. With cargarLineas False, the note keeps
    ''' only the cleared header.
    ''' </summary>
    Public Sub NotaFromFactura(tipoNota As String, factura As factura, conciliado As Boolean?, Optional cargarLineas As Boolean = True)
        FacturaDeNota = factura
        Me.Factura = factura.Clone
        With Me.Factura
            ' With no conciliado value the note gets tipo "X". Otherwise tipo "T" becomes "B" and
            ' any other tipo is kept.
            If conciliado Is Nothing Then
                .tipo = "X"
            Else
                If .tipo = "T" Then
                    .tipo = "B"
                End If
            End If
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            If Not conciliado Is Nothing Then
                .conciliado = conciliado
            Else
                .conciliado = False
            End If
            ' tipoNota must be "credito" or "debito" (any case) for the "NOTA DE CREDITO" and
            ' "NOTA DE DEBITO" checks below to match.
            .tipo_factura = "NOTA DE " & tipoNota.ToUpper
            .usuario_id = factura.usuario_id
            ' Electronic-invoice request, response and CAE are emptied so that none of the source
            ' invoice's values carry over to the note.
            .fe_request = ""
            .fe_response = ""
            .v_CAE = ""
            ' Marking the communication "U" makes PersistirComunicacion update it rather than
            ' insert a new one.
            .Comunicacion_linea.Comunicacion.EstadoFila = "U"
            ' The cloned lists are emptied so that only the entries rebuilt below end up on the
            ' note.
            .lst_FacturaLinea.Clear()
            .lst_FacturaExtra.Clear()
            .lst_Pago.Clear()
            .cliente_sucursal_id = .cliente_sucursal_id
            If cargarLineas Then
                Me.CargarPrefacturasPendientes(False)

                For Each unFact As factura_linea In factura.lst_FacturaLinea
                    ' Skips lines where a seña was applied, and lines whose service is "INTERES
                    ' TARJETA".
                    If Not EsSeniaUtilizada(unFact) Then
                        If unFact.servicio_id <= 0 OrElse unFact.Servicio.tipo.Trim.ToUpper <> "INTERES TARJETA" Then
                            ' For credit notes, lines whose seña is not available or that were
                            ' already returned are also left out. Debit notes keep every remaining
                            ' line.
                            If .tipo_factura <> "NOTA DE CREDITO" OrElse (Not EsSeniaNoDisponible(unFact, False, 0) And Not unFact.vFueDevuelta) Then
                                Dim factLinea As New factura_linea
                                ' A stock item is resolved to its base producto_id through
                                ' Producto_stk.
                                If unFact.producto_stk_id > 0 Then
                                    factLinea.producto_id = unFact.Producto_stk.producto_id
                                Else
                                    factLinea.producto_id = unFact.producto_id
                                End If
                                factLinea.cantidad = unFact.cantidad
                                factLinea.descripcion = unFact.descripcion
                                factLinea.cod_bar = unFact.cod_bar
                                factLinea.moneda_id = unFact.moneda_id
                                factLinea.promocion_linea_id = unFact.promocion_linea_id
                                If .tipo_factura = "NOTA DE CREDITO" Then factLinea.deposito_id = unFact.deposito_id

                                ' The unit price is net of the unit discount plus the unit
                                ' interest. For example, 100 - 10 + 5 = 95.
                                factLinea.precio = unFact.precio - unFact.vBonificacionUnitaria + unFact.vInteresUnitario
                                ' IVA and suntuario are copied for reconciled notes and for a
                                ' pre-note (no conciliado given), which keeps the invoice's lines;
                                ' other notes keep the new line's defaults.
                                If .conciliado OrElse conciliado Is Nothing Then
                                    factLinea.iva = unFact.iva
                                    factLinea.suntuario = unFact.suntuario
                                End If
                                factLinea.Factura = Me.Factura

                                Dim var As Decimal
                                'se convierten a negativos los importes en las NC
                                If .tipo_factura = "NOTA DE CREDITO" OrElse (.tipo_factura = "NOTA DE DEBITO" AndAlso factLinea.precio < 0) Then
                                    factLinea.precio *= -1
                                    factLinea.setAdicional(factura_linea.vNombreAdicPorcPromocion, 0)


                                    var = unFact.vAdicImporteFinanciado / unFact.cantidad * unFact.cantidad
                                    factLinea.setAdicional(factura_linea.vNombreAdicImporteFinanciado, var * -1)
                                    ' The parameter defaults to "1". With "1" the line's interest
                                    ' is returned as a negative amount; any other value zeroes the
                                    ' interest and its percentage.
                                    Dim intNC_ND As String = parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", ClsEnumerados.Acceso.Administrador, "CONTABLE, VENTA")

                                    If intNC_ND = "1" Then
                                        Dim varInt As Decimal
                                        varInt = (unFact.interes / unFact.cantidad) * unFact.cantidad
                                        factLinea.interes = varInt * -1
                                    Else
                                        factLinea.interes = 0
                                        factLinea.setAdicional(factura_linea.vNombreAdicPorcInteres, 0)
                                    End If
                                End If
                                ' Each note line points back to the invoice line it came from
                                ' through CredDeb.
                                factLinea.CredDeb.Factura_linea = unFact
                                factLinea.CredDeb.factura_linea_id = unFact.id
                                .lst_FacturaLinea.Add(factLinea)
                            End If
                        End If 'End If EsInteresTarjeta
                    End If 'End If EsSeniaUtilizada
                Next


                For Each unFactExtra As factura_extra In factura.lst_FacturaExtra
                    Dim FactExtra As factura_extra = unFactExtra.Clone
                    ' Credit-note extras end up zero or negative and debit-note extras end up zero
                    ' or positive. Only amounts with the wrong sign are flipped.
                    If (.tipo_factura = "NOTA DE CREDITO" And FactExtra.importe > 0) Or
                        (.tipo_factura = "NOTA DE DEBITO" And FactExtra.importe < 0) Then
                        FactExtra.importe *= -1
                    End If
                    .lst_FacturaExtra.Add(FactExtra)
                Next 'FacturaExtra

                ' Only credit notes copy payments, and only non-deleted current-account ones. Each
                ' copy has recargo and interest set to zero, a single cuota, and factura_id 0, and
                ' it is linked to the note instead of the source invoice. ActualizarPagosCredito
                ' runs after all copies are in the list.
                If .tipo_factura = "NOTA DE CREDITO" Then
                    For Each unpago As pago In factura.lst_Pago.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper.Trim = "CTA CTE")
                        Dim newPago As pago = unpago.Clone
                        newPago.recargo = 0
                        newPago.PagoCtaCte.interes = 0
                        newPago.PagoCtaCte.cuotas = 1
                        newPago.factura_id = 0
                        newPago.Factura = Me.Factura
                        .lst_Pago.Add(newPago)
                    Next
                    ActualizarPagosCredito()
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' True only for a line of the seña service with a negative price, meaning a seña that was
    ''' applied. When ServicioSenia.id is 0 no line matches.
    ''' </summary>
    Public Function EsSeniaUtilizada(fl As factura_linea) As Boolean
        If fl.servicio_id > 0 AndAlso ServicioSenia.id > 0 AndAlso fl.servicio_id = ServicioSenia.id AndAlso fl.precio < 0 Then
            Return True
        End If
        Return False
    End Function
    <Obsolete("Usamos el método que recibe la línea de la factura ya que ahora en ND se agrupa")>
    Public Sub AdecuarImporteLinea()
        With Factura
            If (.tipo_factura = "NOTA DE CREDITO" And FacturaLinea.precio > 0) Or
                (.tipo_factura = "NOTA DE DEBITO" And FacturaLinea.precio < 0) Then
                FacturaLinea.precio *= -1
            End If
        End With
    End Sub
    ''' <summary>
    ''' Credit-note prices are made negative and debit-note prices positive, except on promotion
    ''' lines (promocion_linea_id other than 0), which keep their sign. For example, a credit-note
    ''' line at 50 with no promotion becomes -50.
    ''' </summary>
    Public Sub AdecuarImporteLinea(fl As factura_linea)
        With Factura
            If (.tipo_factura = "NOTA DE CREDITO" AndAlso fl.precio > 0 AndAlso fl.promocion_linea_id = 0) OrElse
                (.tipo_factura = "NOTA DE DEBITO" AndAlso fl.precio < 0 AndAlso fl.promocion_linea_id = 0) Then
                fl.precio *= -1
            End If
        End With
    End Sub
    ''' <summary>
    ''' Credit-note payments are made negative, and payments on every other tipo_factura positive.
    ''' For third-party cheques, the cheque amount is set to the new payment amount so the two stay
    ''' equal.
    ''' </summary>
    Public Sub AdecuarImportePago()
        With Factura
            If (.tipo_factura = "NOTA DE CREDITO" And Pago.importe > 0) Or
                (.tipo_factura <> "NOTA DE CREDITO" And Pago.importe < 0) Then
                Pago.importe *= -1
                If Pago.Forma_pago.tipo = "CHEQUE TERCERO" OrElse Pago.Forma_pago.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO" Then
                    Pago.ChequeMovimiento.Cheque.importe = Pago.importe
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Saves the invoice's communication and its line through getConn and gettrn. It neither opens
    ''' nor commits a transaction, so it runs inside the caller's.
    ''' </summary>
    Public Sub PersistirComunicacion()
        With Factura.Comunicacion_linea
            ' For a new communication, it is inserted first so that its id can be stored on the
            ' line before the line itself is inserted. The line's id is then kept in
            ' Factura.comunicacion_linea_id.
            If .Comunicacion.EstadoFila = "N" Then
                .Comunicacion.fecha_hora = modEntities.ClsMain.FechaHora
                .comunicacion_id = .Comunicacion.Insert(getConn, gettrn)
                Factura.comunicacion_linea_id = .Insert(getConn, gettrn)
            ' An updated communication has its line updated when that line is also "U", and
            ' inserted otherwise. Any other EstadoFila writes nothing.
            ElseIf .Comunicacion.EstadoFila = "U" Then
                .Comunicacion.Update(getConn, gettrn)
                If Factura.Comunicacion_linea.EstadoFila = "U" Then
                    .Update(getConn, gettrn)
                Else
                    Factura.comunicacion_linea_id = .Insert(getConn, gettrn)
                End If
            End If
        End With
    End Sub
End Class
