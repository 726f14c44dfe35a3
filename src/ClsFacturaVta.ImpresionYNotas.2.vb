' Builds the printed forms of a sale invoice and turns an existing invoice into a credit or debit
' note. There are two printed forms: a pre-printed form drawn millimetre by millimetre in a
' print-page handler, and a ticket composed with ClsCrearTicket. NotaFromFactura clones the source
' invoice into Factura, clears its lines, extras and payments, and rebuilds them with signs set by
' the note type. The AdecuarImporte helpers apply the same sign rules to single lines and
' payments. Database writes go through the shared getConn and gettrn, so they expect the
' transaction opened by IniciarTrn. Option Compare Text makes every string = and <> in this file
' case-insensitive.
Option Compare Text

Imports modEntities
Imports System
Imports System.Drawing.Printing
Imports MySql.Data.MySqlClient
Imports System.Math
Imports modFunciones.FuncUtiles
Imports modEcom.WSTiendanube
Imports modEcom.WSWebJson
Imports Newtonsoft.Json

Partial Public Class ClsFacturaVta
    Inherits ClsMain

#Region "# ... Armar Vistas Impresión"
    ''' <summary>
    ''' Print-page handler that places the invoice fields at fixed millimetre positions on a
    ''' pre-printed form, so each coordinate must match the paper layout.
    ''' </summary>
    Private Sub ArmarImpresionFacturaPreImpresa(sender As Object, e As PrintPageEventArgs)
        Dim mCopia As String = "NO SE ACEPTAN CAMBIOS NI DEVOLUCIONES SIN EXCEPCION. RECLAMOS AL 555-0100100."

        Dim _fuente As Font, _fuenteTitulo As Font
        ' Every X coordinate has _mmLeft subtracted, so the date at 180 lands at 153 mm; _mmTop is
        ' zero and leaves Y unchanged.
        Dim _mmLeft As Single = 27, _mmTop As Single = 0

        _fuente = New Font("Courier New", 11)
        Dim _fuenteDetalle As New Font("Courier New", 9)
        e.Graphics.PageUnit = GraphicsUnit.Millimeter

        Dim pag As Int16 = 1
        ' The body runs twice (pag 1 and 2) inside this single handler call; after the second pass
        ' HasMorePages is left False.
        Do
            '.. Utiilzaremos una variable para ir directamente sobre el objeto graphics de la clase printdocument...
            With e.Graphics
                '------------------------------------------------------
                '..Aqui va la impresion de los datos
                '------------------------------------------------------

                '.Letra para los encabezados
                _fuenteTitulo = New Font("Courier New", 12)

                '.Título
                .DrawString(Factura.nro_factura, _fuenteTitulo, Brushes.Black, 180 - _mmLeft, 0 - _mmTop)
                ' The title font is created on each pass and disposed right after its only use,
                ' unlike the two fonts disposed after the loop.
                _fuenteTitulo.Dispose()

                '.Fecha
                .DrawString(Factura.fecha.Date, _fuente, Brushes.Black, 180 - _mmLeft, 10 - _mmTop)

                '.Nombre
                .DrawString(Factura.Cliente.ApeyNom & " ", _fuente, Brushes.Black, 45 - _mmLeft, 26 - _mmTop)

                '.Domicilio
                Dim domicilio As String
                domicilio = Factura.Entidad.domicilio
                ' Texts longer than 40 characters are cut to 39, so a 45-character address prints
                ' 39 characters while one of exactly 40 prints whole.
                If domicilio.Length > 40 Then domicilio = domicilio.Substring(0, 39)
                .DrawString(domicilio, _fuente, Brushes.Black, 48 - _mmLeft, 30 - _mmTop)

                '.Legajo
                .DrawString(Factura.Cliente.legajo, _fuente, Brushes.Black, 173 - _mmLeft, 30 - _mmTop)

                '.IVA
                .DrawString(CType(Factura.Cliente, entidad).iva, _fuente, Brushes.Black, 43 - _mmLeft, 35 - _mmTop)

                '.CUIT
                .DrawString(CType(Factura.Cliente, entidad).cuil, _fuente, Brushes.Black, 142 - _mmLeft, 35 - _mmTop)

                '.Detalle
                Dim cant As UInt16 = 4

                For Each fl In Factura.lst_FacturaLinea

                    ' cant starts at 4 and grows before drawing, so the first line sits at 53 + 8
                    ' = 61 mm and each following one 4 mm lower.
                    cant = cant + 4
                    .DrawString(fl.cantidad, _fuenteDetalle, Brushes.Black, 47 - _mmLeft, 53 - _mmTop + cant)

                    Dim descripcion As String
                    descripcion = fl.descripcion
                    If descripcion.Length > 50 Then descripcion = descripcion.Substring(0, 49)
                    .DrawString(descripcion, _fuenteDetalle, Brushes.Black, 75 - _mmLeft, 53 - _mmTop + cant)

                    ' Types A and M print the unit price without IVA and the subtotal minus its
                    ' IVA amount; any other type prints the price and subtotal as stored.
                    If Factura.tipo = "A" Or Factura.tipo = "M" Then
                        .DrawString(String.Format("{0:c}", fl.v_PrecioSinIva), _fuenteDetalle, Brushes.Black, 173 - _mmLeft, 53 - _mmTop + cant)
                        .DrawString(String.Format("{0:c}", fl.v_Subtotal - fl.v_montoIvaPeso), _fuenteDetalle, Brushes.Black, 208 - _mmLeft, 53 - _mmTop + cant)

                    Else
                        .DrawString(String.Format("{0:c}", fl.precio), _fuenteDetalle, Brushes.Black, 173 - _mmLeft, 53 - _mmTop + cant)
                        .DrawString(String.Format("{0:c}", fl.v_Subtotal), _fuenteDetalle, Brushes.Black, 208 - _mmLeft, 53 - _mmTop + cant)
                    End If

                Next

                .DrawString(mCopia, _fuenteDetalle, Brushes.Black, 30 - _mmLeft, 163 - _mmTop)

                ' The total's string form is passed to Numero2Letras and uppercased to print the
                ' amount in words.
                .DrawString("TOTAL: PESOS " + Numero2Letras(Factura.v_TotalFactura.ToString).ToUpper, _fuenteDetalle, Brushes.Black, 30 - _mmLeft, 166 - _mmTop)

                .DrawString("EXPEDIENTE Nº: " + Factura.ticket_proforma, _fuenteDetalle, Brushes.Black, 30 - _mmLeft, 169 - _mmTop)

                Dim observ As String
                observ = Factura.observacion
                If observ.Length > 80 Then observ = observ.Substring(0, 79)
                .DrawString(observ, _fuenteDetalle, Brushes.Black, 35 - _mmLeft, 171 - _mmTop)

                If Factura.tipo = "A" Or Factura.tipo = "M" Then
                    ' For A and M the net amount is the total minus IVA rounded to two decimals,
                    ' e.g. 121 - 21 prints 100 in currency format.
                    .DrawString(String.Format("{0:c}", Round(Factura.v_TotalFactura - Factura.v_TotalIva, 2)), _fuenteDetalle, Brushes.Black, 33 - _mmLeft, 188 - _mmTop)
                    .DrawString(Factura.v_TotalImpuestos, _fuenteDetalle, Brushes.Black, 67 - _mmLeft, 188 - _mmTop)
                    .DrawString(Round(Factura.v_TotalIva, 2), _fuenteDetalle, Brushes.Black, 120 - _mmLeft, 188 - _mmTop)
                End If

                .DrawString(String.Format("{0:c}", Factura.v_TotalFactura), _fuenteDetalle, Brushes.Black, 203 - _mmLeft, 188 - _mmTop)

            End With
            If pag < 2 Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            pag += 1
        Loop While pag <= 2
        ' Both fonts are disposed only after both passes, because each pass still draws with them.
        _fuenteDetalle.Dispose()
        _fuente.Dispose()
    End Sub

    ''' <summary>
    ''' Composes a ticket for the given printer: header, column heading, one entry per invoice line,
    ''' the total and a paper cut.
    ''' </summary>
    Protected Sub ArmarImpresionTicket(impresora As String)
        Dim ticket As ClsCrearTicket = New ClsCrearTicket
        ticket.impresora = impresora

        'Imprimimos Encabezado Ticket
        ticket.TextoIzquierda(Factura.UsuarioNombre)
        ticket.TextoDerecha(Factura.Sucursal.nombre)

        ' Any tipo_factura other than VENTA is labelled as NC, so debit notes also print with that
        ' prefix.
        If Factura.tipo_factura <> "VENTA" Then
            ticket.TextoCentro("NC:  " & Factura.nro_factura)
        Else
            ticket.TextoCentro("TICKET " & Factura.nro_factura)
        End If

        Dim fecha As String
        ' Day and month are not zero-padded and the year keeps only its last two digits;
        ' Substring(2, 2) needs a year of at least four digits.
        fecha = Factura.fecha.Day & "/" & Factura.fecha.Month & "/" & Factura.fecha.Year.ToString.Substring(2, 2)
        ticket.TextoExtremos(fecha, Factura.AyNentidad)
        ticket.EncabezadoVenta()
        ticket.LineasGuion()

        'Imprimimos las lineas del Ticket
        For Each fl In Factura.lst_FacturaLinea
            ticket.AgregaArticulo(fl.descripcion, fl.cantidad, Convert.ToDouble(fl.precio))
        Next
        ticket.LineasTotales()

        ticket.AgregaTotales("Total", Convert.ToDouble(Factura.v_TotalFactura))

        ticket.CortaTicket()
    End Sub

    ''' <summary>
    ''' Delegates to ArmarImpresion with False.
    ''' </summary>
    Public Sub ImprimirPrefactura()
        ArmarImpresion(False)
    End Sub
#End Region

#Region "# ... Cambios en Factura"
    ''' <summary>
    ''' Sets Factura.marcado to valor whatever campo names, then writes the field inside its own
    ''' transaction.
    ''' </summary>
    Public Sub UpdateCampo(campo As String, valor As Boolean)

        Try
            IniciarTrn()

            Factura.marcado = valor
            Factura.UpdateCampo(campo, valor, getConn, gettrn)
            gettrn.Commit()

        Catch ex As Exception
            ' The rollback undoes the partial write; the rethrown exception carries only the
            ' original message.
            gettrn.Rollback()
            Throw New Exception(ex.Message)
        End Try
    End Sub
#End Region

#Region "# ... Notas de Crédito / Débito"
    ''' <summary>
    ''' Lazily creates an empty cred_deb_tipo so readers never get Nothing.
    ''' </summary>
    Public Property CredDebTipo As cred_deb_tipo
        Get
            If _CredDebTipo Is Nothing Then _CredDebTipo = New cred_deb_tipo
            Return _CredDebTipo
        End Get
        Set(value As cred_deb_tipo)
            _CredDebTipo = value
        End Set
    End Property

    ''' <summary>
    ''' Turns facturaOrigen into a new note held in Factura, keeping the source in FacturaDeNota;
    ''' with cargarLineas False only the header is prepared.
    ''' </summary>
    Public Sub NotaFromFactura(tipoNota As String, facturaOrigen As factura, conciliado As Boolean?, Optional cargarLineas As Boolean = True)
        FacturaDeNota = facturaOrigen
        Factura = facturaOrigen.Clone()

        With Factura
            ' A note with no conciliado value becomes type X; otherwise type T becomes B and other
            ' types stay.
            If Not conciliado.HasValue Then
                .tipo = "X"
            Else
                If .tipo = "T" Then .tipo = "B"
            End If

            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id

            If conciliado.HasValue Then
                .conciliado = conciliado.Value
            Else
                .conciliado = False
            End If

            ' tipoNota "credito" yields "NOTA DE CREDITO", the value every later branch compares
            ' against.
            .tipo_factura = "NOTA DE " & tipoNota.ToUpper
            .usuario_id = facturaOrigen.usuario_id
            .fe_request = ""
            .fe_response = ""
            .v_CAE = ""
            ' Marking the communication as U makes PersistirComunicacion update it instead of
            ' inserting a new one.
            .Comunicacion_linea.Comunicacion.EstadoFila = "U"c
            .lst_FacturaLinea.Clear()
            .lst_FacturaExtra.Clear()
            .lst_Pago.Clear()
            .cliente_sucursal_id = .cliente_sucursal_id

            ' Leaves here with empty lines, extras and payments when the caller will load them
            ' itself.
            If Not cargarLineas Then Exit Sub

            CargarPrefacturasPendientes(False)

            'Líneas
            For Each fl As factura_linea In facturaOrigen.lst_FacturaLinea
                ' Used señas and card-interest service lines are never carried into the note; the
                ' servicio_id check first avoids reading Servicio for product lines.
                If Not EsSeniaUtilizada(fl) Then
                    If fl.servicio_id <= 0 OrElse fl.Servicio.tipo.Trim.ToUpper <> "INTERES TARJETA" Then
                        ' Not binds tighter than And, and And tighter than OrElse, so only credit
                        ' notes also drop unavailable señas and lines already returned; debit
                        ' notes keep every remaining line.
                        If .tipo_factura <> "NOTA DE CREDITO" OrElse Not EsSeniaNoDisponible(fl, False, 0) And Not fl.vFueDevuelta Then
                            Dim nuevaLinea As New factura_linea

                            ' Stock-item lines are mapped back to their product id.
                            If fl.producto_stk_id > 0 Then
                                nuevaLinea.producto_id = fl.Producto_stk.producto_id
                            Else
                                nuevaLinea.producto_id = fl.producto_id
                            End If

                            nuevaLinea.cantidad = fl.cantidad
                            nuevaLinea.moneda_id = fl.moneda_id
                            nuevaLinea.promocion_linea_id = fl.promocion_linea_id
                            ' The note price is net of the unit discount plus unit interest, e.g.
                            ' 100 - 10 + 5 = 95.
                            nuevaLinea.precio = fl.precio - fl.vBonificacionUnitaria + fl.vInteresUnitario

                            ' IVA and suntuario rates are copied only for conciliated notes.
                            If .conciliado Then
                                nuevaLinea.iva = fl.iva
                                nuevaLinea.suntuario = fl.suntuario
                            End If

                            nuevaLinea.Factura = Factura

                            ' AndAlso binds first, so every credit-note line is negated (95
                            ' becomes -95) but a debit-note line only when its price is negative.
                            If .tipo_factura = "NOTA DE CREDITO" OrElse .tipo_factura = "NOTA DE DEBITO" AndAlso nuevaLinea.precio < 0 Then
                                nuevaLinea.precio *= -1
                                nuevaLinea.setAdicional(factura_linea.vNombreAdicPorcPromocion, 0D)

                                ' Dividing and multiplying by the same quantity gives the line's
                                ' whole financed amount, stored negated on the note.
                                Dim importeFinanciado As Decimal = fl.vAdicImporteFinanciado / fl.cantidad * fl.cantidad
                                nuevaLinea.setAdicional(factura_linea.vNombreAdicImporteFinanciado, importeFinanciado * -1)

                                ' With the parameter at 1 (its default), the line interest is
                                ' returned negated; otherwise the interest and its percentage are
                                ' zeroed.
                                If "1" = parametro.GetValor("NC DEVUELVE INTERESES CTA CTE", "1", "", ClsEnumerados.Acceso.Administrador, "CONTABLE, VENTA") Then
                                    Dim interes As Decimal = fl.interes / fl.cantidad * fl.cantidad
                                    nuevaLinea.interes = interes * -1
                                Else
                                    nuevaLinea.interes = 0
                                    nuevaLinea.setAdicional(factura_linea.vNombreAdicPorcInteres, 0D)
                                End If
                            End If

                            ' Links the note line to the source line it credits or debits.
                            nuevaLinea.CredDeb.Factura_linea = fl
                            nuevaLinea.CredDeb.factura_linea_id = fl.id
                            .lst_FacturaLinea.Add(nuevaLinea)
                        End If
                    End If
                End If
            Next

            'Extras
            For Each fe As factura_extra In facturaOrigen.lst_FacturaExtra
                Dim extra As factura_extra = fe.Clone()
                ' And binds before Or: a credit-note extra of 50 becomes -50, a debit-note extra
                ' of -50 becomes 50, and other extras keep their sign.
                If .tipo_factura = "NOTA DE CREDITO" And extra.importe > 0 Or .tipo_factura = "NOTA DE DEBITO" And extra.importe < 0 Then
                    extra.importe *= -1
                End If
                .lst_FacturaExtra.Add(extra)
            Next

            'Pagos en cuenta corriente
            If .tipo_factura = "NOTA DE CREDITO" Then
                ' Only live current-account payments are copied, reset to one installment without
                ' surcharge or interest; factura_id 0 ties them to the new note.
                For Each p As pago In facturaOrigen.lst_Pago.FindAll(Function(x As pago) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper.Trim = "CTA CTE")
                    Dim nuevoPago As pago = p.Clone()
                    nuevoPago.recargo = 0
                    nuevoPago.PagoCtaCte.interes = 0
                    nuevoPago.PagoCtaCte.cuotas = 1
                    nuevoPago.factura_id = 0
                    nuevoPago.Factura = Factura
                    .lst_Pago.Add(nuevoPago)
                Next

                ' Runs once all copied credit payments are in the list.
                ActualizarPagosCredito()
            End If
        End With
    End Sub

    ''' <summary>
    ''' True only for a line of the configured seña service with a negative price, meaning a deposit
    ''' already applied; an unset service (id 0) never matches.
    ''' </summary>
    Public Function EsSeniaUtilizada(fl As factura_linea) As Boolean
        If fl.servicio_id > 0 Then
            If ServicioSenia.id > 0 AndAlso fl.servicio_id = ServicioSenia.id AndAlso fl.precio < 0 Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Applies the note sign rule to the FacturaLinea field; plain And evaluates both sides of each
    ''' test.
    ''' </summary>
    <Obsolete("Usamos el método que recibe la línea de la factura ya que ahora en ND se agrupa")>
    Public Sub AdecuarImporteLinea()
        With Factura
            If .tipo_factura = "NOTA DE CREDITO" And FacturaLinea.precio > 0 Or .tipo_factura = "NOTA DE DEBITO" And FacturaLinea.precio < 0 Then
                FacturaLinea.precio *= -1
            End If
        End With
    End Sub

    Public Sub AdecuarImporteLinea(fl As factura_linea)
        With Factura
            ' Lines from promotions (promocion_linea_id non-zero) keep their sign; otherwise a
            ' credit note makes 80 into -80 and a debit note makes -80 into 80.
            If .tipo_factura = "NOTA DE CREDITO" AndAlso fl.precio > 0 AndAlso fl.promocion_linea_id = 0 OrElse .tipo_factura = "NOTA DE DEBITO" AndAlso fl.precio < 0 AndAlso fl.promocion_linea_id = 0 Then
                fl.precio *= -1
            End If
        End With
    End Sub

    Public Sub AdecuarImportePago()
        With Factura
            ' Credit notes get negative payments and every other type positive ones, e.g. 200
            ' becomes -200 on a credit note.
            If .tipo_factura = "NOTA DE CREDITO" And Pago.importe > 0 Or .tipo_factura <> "NOTA DE CREDITO" And Pago.importe < 0 Then
                Pago.importe *= -1
                ' A third-party cheque's amount is kept equal to the payment after the sign
                ' change.
                If Pago.Forma_pago.tipo = "CHEQUE TERCERO" OrElse Pago.Forma_pago.tipo.ToUpper = "E-CHEQ CHEQUE TERCERO" Then Pago.ChequeMovimiento.Cheque.importe = Pago.importe
            End If
        End With
    End Sub

    ''' <summary>
    ''' Writes the invoice's communication and its line with the open transaction; states other than
    ''' N and U write nothing.
    ''' </summary>
    Public Sub PersistirComunicacion()
        With Factura.Comunicacion_linea
            If .Comunicacion.EstadoFila = "N" Then
                .Comunicacion.fecha_hora = FechaHora
                ' The communication is inserted first so its new id can be set on the line before
                ' the line is inserted.
                .comunicacion_id = .Comunicacion.Insert(getConn, gettrn)
                Factura.comunicacion_linea_id = .Insert(getConn, gettrn)
            ElseIf .Comunicacion.EstadoFila = "U" Then
                .Comunicacion.Update(getConn, gettrn)
                ' The line has its own state, so a new line under an existing communication is
                ' inserted and its id stored on the invoice.
                If Factura.Comunicacion_linea.EstadoFila = "U" Then
                    .Update(getConn, gettrn)
                Else
                    Factura.comunicacion_linea_id = .Insert(getConn, gettrn)
                End If
            End If
        End With
    End Sub
#End Region
End Class
