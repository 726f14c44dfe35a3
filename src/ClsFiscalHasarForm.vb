' Drives a Hasar fiscal printer through FiscalPrinterLib to print invoices and credit notes, run X
' and Z closing reports, reprint the last receipt, read the last document numbers and check the
' printer's date. The printer model, port type, baud rate and port number come from per-branch
' parameters through SetearConfiguracionFiscalByParametros. The SetearDatosCliente methods map a
' client's VAT condition into private fields, and the print methods then send those fields to the
' printer. Each printer operation runs between InicializarFinalizar(True) and
' InicializarFinalizar(False). On failure, FinalizarTrasError closes the session and the error is
' rethrown as a new Exception that keeps only the message. Option Compare Text makes the =
' comparisons and Select Case on strings in this file case-insensitive.
Option Compare Text

Imports modEntities

Public Class ClsFiscalHasarForm
    ''' <summary>
    ''' Backing field for HasarForm. Every method reaches the printer through that property, so they
    ''' all share one HASAR instance.
    ''' </summary>
    Private _HasarForm As FiscalPrinterLib.HASAR
    ''' <summary>
    ''' These fields hold the client and document settings. A SetearDatosCliente method fills them,
    ''' and the print method that called it reads them afterwards, so both calls must happen in that
    ''' order.
    ''' </summary>
    Private TipoDeDocumento As FiscalPrinterLib.TiposDeDocumento
    Private DocumentoFiscal As FiscalPrinterLib.DocumentosFiscales
    Private DocumentoNoFiscal As FiscalPrinterLib.DocumentosNoFiscales
    Private TipoDeResponsabilidad As FiscalPrinterLib.TiposDeResponsabilidades = Nothing
    Private NroDocumento As String = ""
    Private RazonSocial As String = ""
    Private Domicilio As String = ""
    ''' <summary>
    ''' Public text label of the document chosen by the last client mapping, such as "FACTURA A" or
    ''' "RECIBO X". Callers can read it after a print call.
    ''' </summary>
    Public DocFiscal As String = ""

    ''' <summary>
    ''' Creates a HASAR object on the first read if none was assigned. A caller can also set its own
    ''' instance before any printer call.
    ''' </summary>
    Public Property HasarForm As FiscalPrinterLib.HASAR
        Get
            If _HasarForm Is Nothing Then
                _HasarForm = New FiscalPrinterLib.HASAR
            End If
            Return _HasarForm
        End Get
        Set(value As FiscalPrinterLib.HASAR)
            _HasarForm = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the printer object's fiscal date and time directly. It does not open a
    ''' session through InicializarFinalizar.
    ''' </summary>
    Public Property FechaHora As Date
        Get
            Return HasarForm.FechaHoraFiscal
        End Get
        Set(value As Date)
            HasarForm.FechaHoraFiscal = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when, for the current session's branch, exactly one parameter name
    ''' contains each of the four keys. A key with no match or with two matches returns False and
    ''' leaves the printer settings unchanged.
    ''' </summary>
    Public Function SetearConfiguracionFiscalByParametros() As Boolean
        If ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 _
       And ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("TipoPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 _
       And ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("Baudios") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 _
       And ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("NroPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 Then


            ' Each setting takes the valor of the single parameter matched by the same filter as
            ' in the check above, so First cannot fail here.
            HasarForm.Modelo = ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First
            HasarForm.Transporte = ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("TipoPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First
            HasarForm.Baudios = ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("Baudios") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First
            HasarForm.Puerto = ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("NroPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Maps the client's VAT condition to responsibility, document type, number and invoice letter.
    ''' Only RESPONSABLE INSCRIPTO gets FACTURA A with the CUIT stripped of hyphens. The other
    ''' listed conditions get FACTURA B with the document number stripped of dots.
    ''' </summary>
    Private Sub SetearDatosClienteFactura(Cliente As cliente)
        RazonSocial = Cliente.AyN
        ' An empty address is sent as a single space. domicilio must not be Nothing, because its
        ' Length is read. IIf evaluates both branches.
        Domicilio = IIf(Cliente.domicilio.Length > 0, Cliente.domicilio, " ")
        ' A VAT text that matches no case changes none of these fields, so they keep whatever an
        ' earlier call set.
        Select Case Cliente.iva
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_CUIT
                ' Hyphens are removed, so a CUIT written as "20-1-3" is sent as "2013".
                NroDocumento = Replace(Cliente.cuil, "-", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_A
                DocFiscal = "FACTURA A"
            Case "CONSUMIDOR FINAL"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "MONOTRIBUTISTA"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            ' Foreign clients are sent with the MONOTRIBUTO responsibility but identified by
            ' passport.
            Case "EXTRANJERO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_PASAPORTE
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "EXENTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_EXENTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "RESPONSABLE NO INSCRIPTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_NO_INSCRIPTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "SUJETO NO CATEGORIZADO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.NO_CATEGORIZADO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
        End Select
    End Sub

    ''' <summary>
    ''' Same mapping as SetearDatosClienteFactura, but it takes loose strings and sets the
    ''' non-fiscal document field to a credit note letter A or B instead of an invoice.
    ''' </summary>
    Private Sub SetearDatosClienteNotaCredito(RSocial As String, dom As String, Iva As String, documentoNro As String, CUIT As String)
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")
        Select Case Iva
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_CUIT
                NroDocumento = Replace(CUIT, "-", "")
                DocumentoNoFiscal = FiscalPrinterLib.DocumentosNoFiscales.NOTA_CREDITO_A
                DocFiscal = "NOTA DE CREDITO A"
            Case "CONSUMIDOR FINAL"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = FiscalPrinterLib.DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "MONOTRIBUTISTA"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = FiscalPrinterLib.DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "EXTRANJERO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_PASAPORTE
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = FiscalPrinterLib.DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "EXENTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_EXENTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = FiscalPrinterLib.DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "RESPONSABLE NO INSCRIPTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_NO_INSCRIPTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = FiscalPrinterLib.DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "SUJETO NO CATEGORIZADO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.NO_CATEGORIZADO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = FiscalPrinterLib.DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
        End Select
    End Sub

    ''' <summary>
    ''' The Iva argument is replaced by "OTRO" before the Select, so every call produces a RECIBO X
    ''' for a consumer final identified by DNI, whatever VAT condition is passed in.
    ''' </summary>
    Private Sub SetearDatosClienteCobranza(RSocial As String, dom As String, Iva As String, documentoNro As String, CUIT As String)
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")
        Iva = "OTRO"

        Select Case Iva
            Case "OTRO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = FiscalPrinterLib.DocumentosNoFiscales.RECIBO_X
                DocFiscal = "RECIBO X"
        End Select
    End Sub

    ''' <summary>
    ''' Replaces the shared session instance with the caller's before printing. It does not load
    ''' printer settings, so it relies on settings already placed on HasarForm. It returns True on
    ''' success; failures are thrown, never returned as False.
    ''' </summary>
    Public Function CierreZ(variableSesion As ClsVariablesSesion) As Boolean
        ClsVariablesSesion.Instancia = variableSesion
        Try
            InicializarFinalizar(True)

            HasarForm.ReporteZ()

            InicializarFinalizar(False)

            Return True
        Catch ex As Exception
            FinalizarTrasError()
            ' Rethrowing as a new Exception keeps the message but drops the original type and
            ' stack trace.
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same open, act, close and rethrow pattern as CierreZ, applied to reprinting the last
    ''' receipt.
    ''' </summary>
    Public Sub ReimprimirComprobante(variableSesion As ClsVariablesSesion)
        ClsVariablesSesion.Instancia = variableSesion
        Try
            InicializarFinalizar(True)
            HasarForm.ReimprimirComprobante()
            InicializarFinalizar(False)
        Catch ex As Exception
            FinalizarTrasError()
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same as CierreZ but runs the X report, which leaves the fiscal day open.
    ''' </summary>
    Public Function CierreX(variableSesion As ClsVariablesSesion) As Boolean
        ClsVariablesSesion.Instancia = variableSesion
        Try
            InicializarFinalizar(True)

            HasarForm.ReporteX()

            InicializarFinalizar(False)

            Return True
        Catch ex As Exception
            FinalizarTrasError()
            Throw New Exception(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Compares only the date part of the system clock with the printer's fiscal date. A different
    ''' time on the same day still returns True. Any printer error returns False instead of
    ''' throwing.
    ''' </summary>
    Public Function HoraIgualAlSistema() As Boolean
        If SetearConfiguracionFiscalByParametros() Then
            Try
                InicializarFinalizar(True)

                If ClsMain.FechaHora.Date <> HasarForm.FechaHoraFiscal.Date Then
                    InicializarFinalizar(False)
                    Return False
                End If

                InicializarFinalizar(False)

                Return True
            Catch ex As Exception
                InicializarFinalizar(False)
                Return False
            End Try

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the last number the printer issued for the given letter and operation. Any letter
    ''' other than "A" reads the shared B/C counter. An operation other than "VENTA" or "NOTA DE
    ''' CREDITO" returns 0, the Integer default.
    ''' </summary>
    Public Function BuscarUltimoNroGenerado(tipo As String, operacion As String) As Integer

        ' The result of this call is not checked, so if the parameters are missing, the printer
        ' settings stay as they were.
        SetearConfiguracionFiscalByParametros()

        InicializarFinalizar(True)

        Dim nroComprobante As Integer

        Select Case operacion
            Case "VENTA"
                If tipo = "A" Then
                    nroComprobante = HasarForm.UltimoDocumentoFiscalA
                Else
                    nroComprobante = HasarForm.UltimoDocumentoFiscalBC
                End If
            Case "NOTA DE CREDITO"
                If tipo = "A" Then
                    nroComprobante = HasarForm.UltimaNotaCreditoA
                Else
                    nroComprobante = HasarForm.UltimaNotaCreditoBC
                End If
            Case Else
        End Select

        InicializarFinalizar(False)

        Return nroComprobante

    End Function

    ''' <summary>
    ''' Uses a read of the printer's first fantasy-name line as a connection probe. Success returns
    ''' True, and any exception closes the session and returns False.
    ''' </summary>
    Public Function ControlarSiTieneFiscal() As Boolean

        If SetearConfiguracionFiscalByParametros() Then
            Try
                InicializarFinalizar(True)

                Dim Nombre As String

                Nombre = HasarForm.NombreDeFantasia(1)
                InicializarFinalizar(False)

                Return True
            Catch ex As Exception
                FinalizarTrasError()
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opening starts the printer session and then cancels anything left open, so each operation
    ''' starts from a clean printer state. Closing ends the session.
    ''' </summary>
    Public Sub InicializarFinalizar(inicio As Boolean)
        Try
            If inicio Then
                HasarForm.Comenzar()
                HasarForm.TratarDeCancelarTodo()
            Else
                HasarForm.Finalizar()
            End If
        Catch ex As Exception
            ' Any printer exception is rethrown with only its message, so callers see a plain
            ' Exception.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    Private Sub TratarDeCancelarTodo()
        HasarForm.TratarDeCancelarTodo()
    End Sub

    ''' <summary>
    ''' Any exception from Finalizar is swallowed, so the error that caused the failure is the one
    ''' the caller receives.
    ''' </summary>
    Private Sub FinalizarTrasError()
        Try
            HasarForm.Finalizar()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns, rather than throws, an exception built from the printer's status description when a
    ''' fiscal error, a mechanical error or a lack of paper is flagged. It returns Nothing
    ''' otherwise, and the caller decides whether to throw.
    ''' </summary>
    Private Function ControlarErrores() As Exception
        Dim Error1 As FiscalPrinterLib.FiscalBits

        If HasarForm.HuboErrorFiscal Or HasarForm.HuboErrorMecanico Or HasarForm.HuboFaltaPapel Then
            Return New Exception(HasarForm.DescripcionStatusFiscal(Error1))
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Returns False only when the printer parameters are missing. Every other failure is thrown
    ''' after FinalizarTrasError closes the session.
    ''' </summary>
    Public Function ImprimirFacturaCantidad(Factura As factura) As Boolean


        If Not SetearConfiguracionFiscalByParametros() Then Return False

        SetearDatosClienteFactura(Factura.Cliente)

        Try

            InicializarFinalizar(True)

            ' Client data is sent before the fiscal receipt is opened.
            HasarForm.DatosCliente(RazonSocial, NroDocumento, TipoDeDocumento, TipoDeResponsabilidad, Domicilio)

            ' The printer status is checked before opening the receipt and again before closing
            ' it. Whichever check fails first aborts the whole invoice.
            Dim errorImpresora As Exception = ControlarErrores()
            If errorImpresora IsNot Nothing Then Throw errorImpresora

            HasarForm.AbrirComprobanteFiscal(DocumentoFiscal)

            For Each linea In Factura.lst_FacturaLinea
                Dim item As String = linea.descripcion
                ' The quantity keeps its fractional part, so 2.5 stays 2.5.
                Dim cantidad As Decimal = CType(linea.cantidad, Decimal)
                ' The unit price is the line subtotal divided by the quantity. For
                ' example, a subtotal of 300 with quantity 3 prints 100 each. Quantity must be
                ' nonzero, or this division throws.
                Dim subtotal As Decimal = linea.v_Subtotal / cantidad
                Dim alicuotaIVA As Decimal = linea.iva
                ' Quantity, unit price and VAT rate are all converted to Double for the printer
                ' call.
                HasarForm.ImprimirItem(item, CType(cantidad, Double), CType(subtotal, Double), CType(alicuotaIVA, Double), 0)
            Next

            ' The subtotal is printed after all items and before the payments.
            HasarForm.Subtotal(True)

            For Each pago In Factura.lst_Pago
                HasarForm.ImprimirPago(pago.NombreFormaPago, pago.importe)
            Next

            'Imprimimos el descuento de la bonificación (si es que hay)
            If Factura.v_TotalBonificacion > 0 Then
                ' The discount is labelled as a combo discount when at least one line has a
                ' combo_id greater than zero. Otherwise it uses the generic label. The whole bonus
                ' total is applied as one general discount.
                If Factura.lst_FacturaLinea.Where(Function(fl) fl.combo_id > 0).ToList().Count > 0 Then
                    HasarForm.DescuentoGeneral("Descuento por Combo", CType(Factura.v_TotalBonificacion, Double), True)
                Else
                    HasarForm.DescuentoGeneral("Descuento", CType(Factura.v_TotalBonificacion, Double), True)
                End If
            End If

            errorImpresora = ControlarErrores()
            If errorImpresora IsNot Nothing Then Throw errorImpresora

            HasarForm.CerrarComprobanteFiscal()

            InicializarFinalizar(False)

            Return True
        Catch ex As Exception
            FinalizarTrasError()
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The client fields are taken from the credit note's client. The printer settings are not set
    ''' here; this method uses whatever values an earlier call left in them.
    ''' </summary>
    Public Function ImprimirNotaCreditoCantidad(NotaCredito As factura, nroFacFiscal As Integer) As Boolean
        ' The credit note takes the name, address, VAT condition, document number and CUIT from
        ' the note's own client.
        SetearDatosClienteNotaCredito(NotaCredito.Cliente.AyN, NotaCredito.Cliente.domicilio, NotaCredito.Cliente.iva, NotaCredito.Cliente.nro_documento, NotaCredito.Cliente.cuil)

        Try
            InicializarFinalizar(True)

            Dim entry As Integer = 1

            ' Writes nroFacFiscal into entry 1 of the printer object's indexed default property
            ' before the client data and before the document opens.
            HasarForm(entry) = nroFacFiscal
            HasarForm.DatosCliente(RazonSocial, NroDocumento, TipoDeDocumento, TipoDeResponsabilidad, Domicilio)

            ' Credit notes are printed as a non-fiscal homologated document, opened with the
            ' letter chosen by SetearDatosClienteNotaCredito.
            HasarForm.AbrirDNFH(DocumentoNoFiscal)

            For Each linea In NotaCredito.lst_FacturaLinea
                Dim precio As Decimal = 0
                ' Credit note items send the unit price negated: the line subtotal divided by the
                ' quantity. For example, a subtotal of 150 with quantity 3 prints as -50.
                precio = linea.v_Subtotal / linea.cantidad * -1
                ' Here the quantity and VAT rate are passed as they stand. Only the negated unit
                ' price is converted to Double.
                HasarForm.ImprimirItem(linea.descripcion, linea.cantidad, CType(precio, Double), CType(linea.iva, Double), 0)
            Next

            HasarForm.CerrarDNFH()

            InicializarFinalizar(False)

            Return True
        Catch ex As Exception
            FinalizarTrasError()
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
