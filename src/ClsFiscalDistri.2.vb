' Drives a Hasar fiscal printer through FiscalPrinterLib. It loads the connection settings for the
' session's branch from the shared parameter list and keeps a customer header chosen from the
' customer's VAT condition. It also runs Z and X reports, reprints, reads the last document
' numbers and prints receipts. Each printer job is wrapped between InicializarFinalizar(True) and
' InicializarFinalizar(False), and most jobs call CerrarSesionTrasError on failure before
' rethrowing a plain Exception that carries only the message. The SetearDatosCliente* methods only
' fill the private header fields and DocFiscal, so one of them must run on the same instance
' before ImprimirReciboDist reads those fields. Option Compare Text makes the Select Case matches
' on VAT condition and operation, and the tipo = "A" test, case-insensitive.
Option Compare Text
Imports System.Linq
Imports modEntidad.ClsComprobantes
Imports modEntities
Public Class ClsFiscalDistri
    ''' <summary>
    ''' Backing field for ImpFiscalHasar. It stays Nothing until the property getter first runs or a
    ''' caller assigns an instance.
    ''' </summary>
    Private _ImpFiscalHasar As FiscalPrinterLib.HASAR
    ' // Tipos de Datos del Encabezado Fiscal
    Private TipoDeDocumento As FiscalPrinterLib.TiposDeDocumento
    ''' <summary>
    ''' Set by the invoice setters (SetearDatosClienteFactura and its Dist twin) as the fiscal
    ''' document type, FACTURA_A or FACTURA_B.
    ''' </summary>
    Private DocumentoFiscal As FiscalPrinterLib.DocumentosFiscales
    ''' <summary>
    ''' Set by the credit-note and receipt setters. ImprimirReciboDist passes this value to
    ''' AbrirDNFH, so it must be set before a receipt is printed.
    ''' </summary>
    Private DocumentoNoFiscal As FiscalPrinterLib.DocumentosNoFiscales
    Private TipoDeResponsabilidad As FiscalPrinterLib.TiposDeResponsabilidades = Nothing
    Private NroDocumento As String = ""
    Private RazonSocial As String = ""
    Private Domicilio As String = ""
    ''' <summary>
    ''' Readable label that mirrors the document type chosen by the last SetearDatosCliente* call,
    ''' for example "FACTURA B" or "RECIBO X". It keeps its old text when a call matches no case.
    ''' </summary>
    Public DocFiscal As String = ""
    ''' <summary>
    ''' Lazily creates the printer object on first read, so every member can use the property
    ''' without a null check. Assigning Nothing makes the next read build a fresh instance.
    ''' </summary>
    Public Property ImpFiscalHasar As FiscalPrinterLib.HASAR
        Get
            If _ImpFiscalHasar Is Nothing Then
                _ImpFiscalHasar = New FiscalPrinterLib.HASAR
            End If
            Return _ImpFiscalHasar
        End Get
        Set(ByVal value As FiscalPrinterLib.HASAR)
            _ImpFiscalHasar = value
        End Set
    End Property

    Default Public ReadOnly Property NombreFantasia(ByVal linea As Integer) As String
        Get
            Return ImpFiscalHasar.NombreDeFantasia(linea)
        End Get
    End Property

    ''' <summary>
    ''' Queries the printer's fiscal clock on every read. Nothing is cached.
    ''' </summary>
    Public ReadOnly Property FechaHora As Date
        Get
            Return ImpFiscalHasar.FechaHoraFiscal
        End Get
    End Property

    ''' <summary>
    ''' Copies model, transport, baud rate and port from the parameter list into the printer object
    ''' for the session's branch. It returns False without touching the printer when any of the four
    ''' settings is missing or ambiguous.
    ''' </summary>
    Public Function SetearConfiguracionFiscalByParametros() As Boolean
        ' Each name must match exactly one parameter of the current branch. String.Contains is an
        ' ordinal substring test, so parameters named "NroPuerto" and "NroPuertoAux" both match,
        ' the count becomes 2 and the method returns False. All four counts are evaluated because
        ' And does not short-circuit.
        If _
            ClsEnumerados.Instancia.lst_Parametros _
                .Where(Function(p) p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id =
                       ClsVariablesSesion.Instancia.Sucursal.id).Count() = 1 And
            ClsEnumerados.Instancia.lst_Parametros _
                .Where(Function(p) p.nombre.Contains("TipoPuerto") And p.sucursal_id =
                       ClsVariablesSesion.Instancia.Sucursal.id).Count() = 1 And
            ClsEnumerados.Instancia.lst_Parametros _
                .Where(Function(p) p.nombre.Contains("Baudios") And p.sucursal_id =
                       ClsVariablesSesion.Instancia.Sucursal.id).Count() = 1 And
            ClsEnumerados.Instancia.lst_Parametros _
                .Where(Function(p) p.nombre.Contains("NroPuerto") And p.sucursal_id =
                       ClsVariablesSesion.Instancia.Sucursal.id).Count() = 1 Then
            ' The four assignments run in order, and each CInt throws if the stored valor is not
            ' numeric. A bad Baudios value therefore leaves Modelo and Transporte already applied
            ' to the printer.
            ImpFiscalHasar.Modelo =
                CInt(
                    (From p In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select
                        p.valor).First)
            ImpFiscalHasar.Transporte =
                CInt((From p In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("TipoPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select p.valor).
                    First)
            ImpFiscalHasar.Baudios =
                CInt((From p In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("Baudios") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select p.valor).
                    First)
            ImpFiscalHasar.Puerto =
                CInt((From p In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("NroPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select p.valor).
                    First)
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Fills the invoice header from a customer entity. Responsable inscripto maps to FACTURA_A
    ''' with the CUIT, and every other listed condition maps to FACTURA_B with the document number.
    ''' </summary>
    Public Sub SetearDatosClienteFactura(ByVal Cliente As modEntities.cliente)
        RazonSocial = Cliente.AyN
        ' An empty address is replaced by a single space. IIf evaluates both branches, and a
        ' Nothing domicilio throws on .Length before that point.
        Domicilio = IIf(Cliente.domicilio.Length > 0, Cliente.domicilio, " ")
        ' If iva matches none of the cases, only RazonSocial and Domicilio change. The type,
        ' number and document fields keep whatever an earlier call set.
        Select Case Cliente.iva
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_CUIT
                ' Hyphens are stripped from the CUIT, so 12-34567890-1 is sent as 12345678901.
                NroDocumento = Replace(Cliente.cuil, "-", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_A
                DocFiscal = "FACTURA A"
            Case "CONSUMIDOR FINAL"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                ' Dots are stripped from the document number, so 12.345.678 is sent as 12345678.
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "MONOTRIBUTISTA"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            ' A foreign customer is registered with the MONOTRIBUTO responsibility and a passport
            ' document type, and still gets FACTURA_B.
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
    ''' Same VAT mapping as the invoice setter but taken from plain strings. It sets
    ''' DocumentoNoFiscal to NOTA_CREDITO_A or NOTA_CREDITO_B instead of a fiscal document.
    ''' </summary>
    Public Sub SetearDatosClienteNotaCredito(ByVal RSocial As String, ByVal dom As String, ByVal Iva As String,
                                             ByVal documentoNro As String, ByVal CUIT As String)
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")
        Select Case Iva
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_CUIT
                ' Only the responsable inscripto branch reads the CUIT argument. All other
                ' branches use documentoNro with its dots removed.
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
    ''' Prepares the header for a payment receipt. ImprimirReciboDist depends on this method or its
    ''' Dist twin having run first.
    ''' </summary>
    Public Sub SetearDatosClienteCobranza(ByVal RSocial As String, ByVal dom As String, ByVal Iva As String,
                                          ByVal documentoNro As String, ByVal CUIT As String)
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")
        ' Iva is overwritten before the Select, so the passed condition is ignored. Every call
        ' yields CONSUMIDOR_FINAL, a DNI-type document and RECIBO_X.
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
    ''' Runs the Z report inside a printer session. It returns True on success and otherwise throws,
    ''' so it never returns False.
    ''' </summary>
    Public Function CierreZ() As Boolean
        Try
            InicializarFinalizar(True)
            ImpFiscalHasar.ReporteZ()
            InicializarFinalizar(False)
            Return True
        Catch ex As Exception
            ' Cleanup runs before the rethrow so the printer is not left with an open session or
            ' document. The new Exception keeps only the message text.
            CerrarSesionTrasError()
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Asks the printer to reprint its last document, using the same open, command, close and
    ''' cleanup-on-error pattern as CierreZ.
    ''' </summary>
    Public Sub ReimprimirComprobante()
        Try
            InicializarFinalizar(True)
            ImpFiscalHasar.ReimprimirComprobante()
            InicializarFinalizar(False)
        Catch ex As Exception
            CerrarSesionTrasError()
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as CierreZ but runs the X report. It returns True or throws.
    ''' </summary>
    Public Function CierreX() As Boolean
        Try
            InicializarFinalizar(True)
            ImpFiscalHasar.ReporteX()
            InicializarFinalizar(False)
            Return True
        Catch ex As Exception
            CerrarSesionTrasError()
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reloads the branch configuration, then compares the application date with the printer's
    ''' fiscal date. Any configuration or communication failure is reported as False rather than
    ''' thrown.
    ''' </summary>
    Public Function HoraIgualAlSistema() As Boolean
        If SetearConfiguracionFiscalByParametros() Then
            Try
                InicializarFinalizar(True)
                ' Only the Date parts are compared. Times of 23:59 and 00:01 on the same day give
                ' True, while the same times on consecutive days give False.
                If Not ClsMain.FechaHora.Date = ImpFiscalHasar.FechaHoraFiscal.Date Then
                    InicializarFinalizar(False)
                    Return False
                Else
                    InicializarFinalizar(False)
                    Return True
                End If
            Catch ex As Exception
                ' This Catch closes the session with a plain Finalizar, not CerrarSesionTrasError.
                ' An exception raised by that call leaves the method instead of returning False.
                InicializarFinalizar(False)
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the printer's last issued number for the given operation and letter. Any operation
    ''' other than "VENTA" or "NOTA DE CREDITO" closes the session and returns 0, the Integer
    ''' default.
    ''' </summary>
    Public Function BuscarUltimoNroGenerado(ByVal tipo As String, ByVal operacion As String) As Integer
        ' The Boolean result is not checked. When the parameters are incomplete, the printer keeps
        ' whatever settings it already had.
        SetearConfiguracionFiscalByParametros()
        InicializarFinalizar(True)
        Dim ultimonro As Integer
        Select Case operacion
            Case "VENTA"
                ' Any tipo other than "A" (case-insensitive), including "B", "C" or an empty
                ' string, reads the shared B/C counter.
                If tipo = "A" Then
                    ultimonro = ImpFiscalHasar.UltimoDocumentoFiscalA
                Else
                    ultimonro = ImpFiscalHasar.UltimoDocumentoFiscalBC
                End If
                InicializarFinalizar(False)
            Case "NOTA DE CREDITO"
                If tipo = "A" Then
                    ultimonro = ImpFiscalHasar.UltimaNotaCreditoA
                Else
                    ultimonro = ImpFiscalHasar.UltimaNotaCreditoBC
                End If
                InicializarFinalizar(False)
            Case Else
                InicializarFinalizar(False)
        End Select
        Return ultimonro
    End Function


    ''' <summary>
    ''' Probes for a working printer. It loads the configuration, opens a session and reads one
    ''' value, and only an error-free round trip returns True.
    ''' </summary>
    Public Function ControlarSiTieneFiscal() As Boolean
        If SetearConfiguracionFiscalByParametros() Then
            Try
                InicializarFinalizar(True)
                ' The fantasy-name read serves only as a communication test, and its value is
                ' discarded.
                Dim resp As String = ImpFiscalHasar.NombreDeFantasia(1)
                InicializarFinalizar(False)
                Return True
            Catch ex As Exception
                CerrarSesionTrasError()
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens a session with Comenzar followed by TratarDeCancelarTodo, so each job starts with that
    ''' cancel step before its own commands. False closes the session with Finalizar.
    ''' </summary>
    Public Sub InicializarFinalizar(ByVal inicio As Boolean)
        Try
            If inicio Then
                ImpFiscalHasar.Comenzar()
                ImpFiscalHasar.TratarDeCancelarTodo()
            Else
                ImpFiscalHasar.Finalizar()
            End If
        Catch ex As Exception
            ' Any library exception is rewrapped as a plain Exception with the same message, so
            ' callers cannot catch the original exception type.
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Exposes the cancel command on its own, for callers that manage the session themselves.
    ''' </summary>
    Public Sub TratarDeCancelarTodo()
        ImpFiscalHasar.TratarDeCancelarTodo()
    End Sub

    ''' <summary>
    ''' Best-effort cleanup used by the Catch blocks. Each step has its own empty Catch, so a failed
    ''' cancel still lets Finalizar run and neither step can replace the error that the caller is
    ''' about to rethrow.
    ''' </summary>
    Private Sub CerrarSesionTrasError()
        Try
            ImpFiscalHasar.TratarDeCancelarTodo()
        Catch
        End Try
        Try
            ImpFiscalHasar.Finalizar()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns an Exception describing the printer status when the fiscal or mechanical error flag
    ''' is set. Otherwise it returns Nothing, so callers must test for Nothing.
    ''' </summary>
    Public Function ControlarErrores() As Exception
        Dim status As FiscalPrinterLib.FiscalBits
        ' Or evaluates both flag properties, so the printer is queried for each one.
        If ImpFiscalHasar.HuboErrorFiscal Or ImpFiscalHasar.HuboErrorMecanico Then
            ControlarErrores = New Exception(ImpFiscalHasar.DescripcionStatusFiscal(status))
        Else
        End If
    End Function

    ''' <summary>
    ''' Prints a RECIBO_X-style non-fiscal document from the header fields, with one line per
    ''' payment. It returns True or throws after cleanup.
    ''' </summary>
    Public Function ImprimirReciboDist(ByVal Recibo As modEntities.recibo) As Boolean
        Try
            InicializarFinalizar(True)
            ' The customer data is sent before AbrirDNFH, using the fields and DocumentoNoFiscal
            ' stored by the earlier SetearDatosClienteCobranza(Dist) call.
            ImpFiscalHasar.DatosCliente(RazonSocial, NroDocumento, TipoDeDocumento, TipoDeResponsabilidad, Domicilio)
            ImpFiscalHasar.AbrirDNFH(DocumentoNoFiscal, Recibo.nro_recibo)
            ImpFiscalHasar.DetalleRecibo(Recibo.observaciones)
            For Each pago In Recibo.lst_Pago
                ' Each payment prints its method name and amount converted to Double. An empty
                ' lst_Pago prints no payment lines, but the subtotal and close still run.
                ImpFiscalHasar.ImprimirPago(pago.NombreFormaPago, Convert.ToDouble(pago.importe))
            Next
            ' The subtotal is requested after all payments and before CerrarDNFH closes the
            ' document.
            ImpFiscalHasar.Subtotal(True)
            ImpFiscalHasar.CerrarDNFH()
            InicializarFinalizar(False)
            Return True
        Catch ex As Exception
            CerrarSesionTrasError()
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Performs the same lookup, uniqueness check and four assignments as
    ''' SetearConfiguracionFiscalByParametros, with identical results for the same parameter list.
    ''' </summary>
    Public Function SetearConfiguracionFiscalByParametrosDist() As Boolean
        If _
                ClsEnumerados.Instancia.lst_Parametros _
                        .Where(Function(p) p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id =
                               ClsVariablesSesion.Instancia.Sucursal.id).Count() = 1 And
                ClsEnumerados.Instancia.lst_Parametros _
                        .Where(Function(p) p.nombre.Contains("TipoPuerto") And p.sucursal_id =
                               ClsVariablesSesion.Instancia.Sucursal.id).Count() = 1 And
                ClsEnumerados.Instancia.lst_Parametros _
                        .Where(Function(p) p.nombre.Contains("Baudios") And p.sucursal_id =
                               ClsVariablesSesion.Instancia.Sucursal.id).Count() = 1 And
                ClsEnumerados.Instancia.lst_Parametros _
                        .Where(Function(p) p.nombre.Contains("NroPuerto") And p.sucursal_id =
                               ClsVariablesSesion.Instancia.Sucursal.id).Count() = 1 Then
            ImpFiscalHasar.Modelo =
                CInt(
                    (From p In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select
                        p.valor).First)
            ImpFiscalHasar.Transporte =
                CInt((From p In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("TipoPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select p.valor).
                    First)
            ImpFiscalHasar.Baudios =
                CInt((From p In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("Baudios") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select p.valor).
                    First)
            ImpFiscalHasar.Puerto =
                CInt((From p In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("NroPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select p.valor).
                    First)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Invoice header setter for callers that hold plain strings instead of a customer entity. Its
    ''' VAT mapping, CUIT hyphen removal and document-number dot removal match
    ''' SetearDatosClienteFactura.
    ''' </summary>
    Public Sub SetearDatosClienteFacturaDist(ByVal RSocial As String, ByVal dom As String, ByVal Iva As String,
                                             ByVal documentoNro As String, ByVal CUIT As String)
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")
        Select Case Iva
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_CUIT
                NroDocumento = Replace(CUIT, "-", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_A
                DocFiscal = "FACTURA A"
            Case "CONSUMIDOR FINAL"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "MONOTRIBUTISTA"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "EXTRANJERO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_PASAPORTE
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "EXENTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_EXENTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "RESPONSABLE NO INSCRIPTO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.RESPONSABLE_NO_INSCRIPTO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "SUJETO NO CATEGORIZADO"
                TipoDeResponsabilidad = FiscalPrinterLib.TiposDeResponsabilidades.NO_CATEGORIZADO
                TipoDeDocumento = FiscalPrinterLib.TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = FiscalPrinterLib.DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
        End Select
    End Sub

    ''' <summary>
    ''' String-based credit-note header setter, case for case identical to
    ''' SetearDatosClienteNotaCredito.
    ''' </summary>
    Public Sub SetearDatosClienteNotaCreditoDist(ByVal RSocial As String, ByVal dom As String, ByVal Iva As String,
                                                 ByVal documentoNro As String, ByVal CUIT As String)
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
    ''' Receipt header setter with the same behaviour as SetearDatosClienteCobranza.
    ''' </summary>
    Public Sub SetearDatosClienteCobranzaDist(ByVal RSocial As String, ByVal dom As String, ByVal Iva As String,
                                              ByVal documentoNro As String, ByVal CUIT As String)
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")
        ' As in the non-Dist version, the passed Iva is replaced, so only the "OTRO" branch can
        ' run and the result is always a consumer-final RECIBO_X header.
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

End Class
