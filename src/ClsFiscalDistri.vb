' Drives a HASAR fiscal printer for one branch: it loads the connection settings from the branch
' parameters, stores a customer's tax profile, and runs reports, reprints, number queries and
' receipt printing. The SetearDatosCliente* methods write the shared private fields and DocFiscal,
' which ImprimirReciboDist later reads, so the matching setter must run first. Each printer
' operation sits between InicializarFinalizar(True) and InicializarFinalizar(False). On failure,
' FinalizarTrasError closes the session quietly and the message is rethrown as a plain Exception.
' Option Compare Text makes the string Select Case and = tests case-insensitive.
Option Compare Text

Imports FiscalPrinterLib
Imports modEntities

Public Class ClsFiscalDistri
    ''' <summary>
    ''' Backing field for the printer object, which every method shares, so settings applied by one
    ''' call stay in effect for later calls on the same instance.
    ''' </summary>
    Private _ImpFiscalHasar As HASAR
    ''' <summary>
    ''' The getter creates a HASAR on first access, so callers never read Nothing. Assigning Nothing
    ''' makes the next read build a fresh instance without port settings until
    ''' SetearConfiguracionFiscalByParametros runs again.
    ''' </summary>
    Public Property ImpFiscalHasar As HASAR
        Get
            If _ImpFiscalHasar Is Nothing Then
                _ImpFiscalHasar = New HASAR
            End If
            Return _ImpFiscalHasar
        End Get
        Set(value As HASAR)
            _ImpFiscalHasar = value
        End Set
    End Property
    ''' <summary>
    ''' Customer state written by the SetearDatosCliente* methods and read by ImprimirReciboDist.
    ''' When a Select Case finds no matching branch, these fields keep the values of the previous
    ''' call, while RazonSocial and Domicilio are still overwritten.
    ''' </summary>
    Private TipoDeDocumento As TiposDeDocumento
    Private DocumentoFiscal As DocumentosFiscales
    Private DocumentoNoFiscal As DocumentosNoFiscales
    Private TipoDeResponsabilidad As TiposDeResponsabilidades
    Private NroDocumento As String = ""
    Private RazonSocial As String = ""
    Private Domicilio As String = ""
    ''' <summary>
    ''' Public label of the last configured document, such as "FACTURA A" or "RECIBO X". It is set
    ''' alongside the enum fields so callers can show it or branch on it.
    ''' </summary>
    Public DocFiscal As String = ""
    ''' <summary>
    ''' Passes linea straight to ImpFiscalHasar.NombreDeFantasia without opening a session;
    ''' ControlarSiTieneFiscal reads the same member with 1 inside a session.
    ''' </summary>
    Public ReadOnly Property NombreFantasia(linea As Integer) As String
        Get
            Return ImpFiscalHasar.NombreDeFantasia(linea)
        End Get
    End Property
    ''' <summary>
    ''' Returns the printer clock as ImpFiscalHasar reports it, with no session bracketing;
    ''' HoraIgualAlSistema reads the same value inside a session.
    ''' </summary>
    Public ReadOnly Property FechaHora As DateTime
        Get
            Return ImpFiscalHasar.FechaHoraFiscal
        End Get
    End Property
    ''' <summary>
    ''' Applies the connection settings only when each of the four parameters matches exactly one
    ''' entry for the session's branch. Zero or duplicate matches return False and leave
    ''' ImpFiscalHasar untouched.
    ''' </summary>
    Public Function SetearConfiguracionFiscalByParametros() As Boolean
        ' Names are matched with String.Contains, which Option Compare Text does not affect. The
        ' match is therefore case-sensitive, and it also counts any name that merely includes the
        ' key: rows "Baudios" and "BaudiosAux" give Count = 2, so the method returns False. The
        ' non-short-circuit And evaluates all four counts even after one fails.
        If ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 And ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("TipoPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 And ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("Baudios") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 And ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("NroPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 Then

            ' The guard proved a single match, so First cannot fail here. Model and transport are
            ' converted to the library enums with CType, while baud rate and port rely on VB's
            ' implicit conversion.
            ImpFiscalHasar.Modelo = CType(ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First, Global.FiscalPrinterLib.ModelosDeImpresoras)
            ImpFiscalHasar.Transporte = CType(ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("TipoPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First, Global.FiscalPrinterLib.TiposDeTransporte)
            ImpFiscalHasar.Baudios = ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("Baudios") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First
            ImpFiscalHasar.Puerto = ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("NroPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Maps the customer's IVA category to the printer's responsibility and identity document and
    ''' chooses invoice A or B. Name and address are copied before the category is checked.
    ''' </summary>
    Public Sub SetearDatosClienteFactura(Cliente As cliente)


        'Población de los datos para imprimir la factura Fiscal.
        RazonSocial = Cliente.AyN
        ' An empty address becomes a single space, so the printer always receives a non-empty
        ' field. A Nothing address throws on .Length.
        Domicilio = IIf(Cliente.domicilio.Length > 0, Cliente.domicilio, " ")


        ' Under Option Compare Text the match ignores case, so "Consumidor Final" selects the same
        ' branch as the upper-case text.
        Select Case Cliente.iva
            'Comprobante A.
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = TiposDeDocumento.TIPO_CUIT
                ' Only the A invoice identifies the customer by cuil, with hyphens stripped:
                ' "12-345-6" becomes "123456". The B branches use nro_documento with dots removed
                ' instead: "1.234" becomes "1234".
                NroDocumento = Replace(Cliente.cuil, "-", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_A
                DocFiscal = "FACTURA A"
                'Formato de los comprobantes B y C.
            Case "CONSUMIDOR FINAL"
                TipoDeResponsabilidad = TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "MONOTRIBUTISTA"
                TipoDeResponsabilidad = TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "EXTRANJERO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.MONOTRIBUTO
                ' Foreign customers are identified by passport type, and dots are still stripped
                ' from the number as for a DNI.
                TipoDeDocumento = TiposDeDocumento.TIPO_PASAPORTE
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "EXENTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_EXENTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "RESPONSABLE NO INSCRIPTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_NO_INSCRIPTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "SUJETO NO CATEGORIZADO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.NO_CATEGORIZADO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(Cliente.nro_documento, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
        End Select
    End Sub
    ''' <summary>
    ''' Same category mapping as for invoices, but driven by loose arguments and writing
    ''' DocumentoNoFiscal to choose credit note A or B. CUIT feeds only the RESPONSABLE INSCRIPTO
    ''' branch, and documentoNro feeds the others.
    ''' </summary>
    Public Sub SetearDatosClienteNotaCredito(RSocial As String, dom As String, Iva As String, documentoNro As String, CUIT As String)
        'Población de los datos para imprimir la factura Fiscal.
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")


        Select Case Iva
            'Comprobante A.
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = TiposDeDocumento.TIPO_CUIT
                NroDocumento = Replace(CUIT, "-", "")
                ' Writing DocumentoNoFiscal rather than DocumentoFiscal leaves the last invoice
                ' kind in DocumentoFiscal unchanged.
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_A
                DocFiscal = "NOTA DE CREDITO A"
                'Formato de los comprobantes B y C.
            Case "CONSUMIDOR FINAL"
                TipoDeResponsabilidad = TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "MONOTRIBUTISTA"
                TipoDeResponsabilidad = TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "EXTRANJERO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = TiposDeDocumento.TIPO_PASAPORTE
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "EXENTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_EXENTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "RESPONSABLE NO INSCRIPTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_NO_INSCRIPTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "SUJETO NO CATEGORIZADO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.NO_CATEGORIZADO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
        End Select
    End Sub
    ''' <summary>
    ''' Prepares the state that ImprimirReciboDist prints. It must run before that method so
    ''' DocumentoNoFiscal holds RECIBO_X.
    ''' </summary>
    Public Sub SetearDatosClienteCobranza(RSocial As String, dom As String, Iva As String, documentoNro As String, ByVal CUIT As String)
        'Población de los datos para imprimir la factura Fiscal.
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")

        ' Overwriting the parameter fixes the branch: every call yields RECIBO X for a
        ' consumer-final customer identified by DNI, whatever category the caller passed.
        Iva = "OTRO"

        Select Case Iva
            Case "OTRO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.RECIBO_X
                DocFiscal = "RECIBO X"
        End Select
    End Sub
    ''' <summary>
    ''' Emits the Z report inside its own session. The method only ever returns True; any failure
    ''' closes the session and surfaces as an Exception carrying the original message, so callers
    ''' must catch rather than test the result.
    ''' </summary>
    Public Function CierreZ() As Boolean
        Try

            InicializarFinalizar(True)
            ImpFiscalHasar.ReporteZ()
            InicializarFinalizar(False)
            Return True
        Catch ex As Exception
            FinalizarTrasError()
            ' The new Exception keeps the message but drops the original exception type and stack
            ' trace.
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same open, command, close bracket as CierreZ around the library's reprint command.
    ''' Errors are rethrown, not returned.
    ''' </summary>
    Public Sub ReimprimirComprobante()
        Try
            InicializarFinalizar(True)
            ImpFiscalHasar.ReimprimirComprobante()
            InicializarFinalizar(False)
        Catch ex As Exception
            FinalizarTrasError()
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors CierreZ for the X report: it returns True on success and throws otherwise.
    ''' </summary>
    Public Function CierreX() As Boolean
        Try
            InicializarFinalizar(True)
            ImpFiscalHasar.ReporteX()
            InicializarFinalizar(False)
            Return True
        Catch ex As Exception
            FinalizarTrasError()
            Throw New Exception(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Loads the settings, then compares only the calendar date of ClsMain.FechaHora with the
    ''' printer clock, so the time of day is ignored. 09:00 and 17:00 on the same day give True,
    ''' while 23:59 and 00:01 across midnight give False. Missing parameters or a read error also
    ''' give False.
    ''' </summary>
    Public Function HoraIgualAlSistema() As Boolean
        If SetearConfiguracionFiscalByParametros() Then
            Try
                InicializarFinalizar(True)
                ' The session is closed in both branches before returning, so the printer is not
                ' left open after the check.
                If ClsMain.FechaHora.Date <> ImpFiscalHasar.FechaHoraFiscal.Date Then
                    InicializarFinalizar(False)
                    Return False
                Else
                    InicializarFinalizar(False)
                    Return True
                End If

            Catch ex As Exception
                InicializarFinalizar(False)
                Return False
            End Try
        Else

            Return False


        End If

    End Function

    ''' <summary>
    ''' Returns the printer's last number for the operation. "VENTA" reads the invoice counters and
    ''' "NOTA DE CREDITO" the credit-note counters; tipo "A" picks the A counter and any other value
    ''' the B/C one. Any other operacion returns 0, the Integer default.
    ''' </summary>
    Public Function BuscarUltimoNroGenerado(tipo As String, operacion As String) As Integer
        Dim nro As Integer

        SetearConfiguracionFiscalByParametros()

        ' The session opens before the Select and is closed in every branch, including Case Else,
        ' so each path leaves the printer finished.
        InicializarFinalizar(True)
        Select Case operacion
            Case "VENTA"

                ' The comparison is case-insensitive, so "a" also reads the A counter. "B", "C" or
                ' an empty string all fall through to UltimoDocumentoFiscalBC.
                If tipo = "A" Then
                    nro = ImpFiscalHasar.UltimoDocumentoFiscalA
                Else
                    nro = ImpFiscalHasar.UltimoDocumentoFiscalBC
                End If
                InicializarFinalizar(False)
            Case "NOTA DE CREDITO"
                If tipo = "A" Then
                    nro = ImpFiscalHasar.UltimaNotaCreditoA
                Else
                    nro = ImpFiscalHasar.UltimaNotaCreditoBC
                End If
                InicializarFinalizar(False)
            Case Else
                InicializarFinalizar(False)
        End Select
        Return nro
    End Function
    ''' <summary>
    ''' Probes for a working printer by reading NombreDeFantasia(1) inside a session; the value is
    ''' discarded and only success matters. Missing parameters return False, and so does any error,
    ''' after FinalizarTrasError closes the session.
    ''' </summary>
    Public Function ControlarSiTieneFiscal() As Boolean
        If SetearConfiguracionFiscalByParametros() Then
            Try
                InicializarFinalizar(True)
                Dim Name As String = ImpFiscalHasar.NombreDeFantasia(1)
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
    ''' Opens or closes a printer session. True calls Comenzar and then TratarDeCancelarTodo, so
    ''' each operation starts with that cancel attempt; False calls Finalizar. Every public
    ''' operation pairs a True call with a False call.
    ''' </summary>
    Public Sub InicializarFinalizar(inicio As Boolean)
        Try

            If inicio Then
                ImpFiscalHasar.Comenzar()
                ImpFiscalHasar.TratarDeCancelarTodo()
            Else
                ImpFiscalHasar.Finalizar()
            End If


        Catch ex As Exception
            ' Library errors are rethrown as a plain Exception with the same message, and the
            ' callers' catch blocks rethrow them again the same way.
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Pass-through to the library's cancel command that neither opens nor closes a session, so the
    ''' caller handles any surrounding InicializarFinalizar calls.
    ''' </summary>
    Public Sub TratarDeCancelarTodo()
        ImpFiscalHasar.TratarDeCancelarTodo()
    End Sub

    ''' <summary>
    ''' Closes the session after a failed operation and swallows any error from Finalizar, so the
    ''' caller's catch block can still rethrow the original message.
    ''' </summary>
    Private Sub FinalizarTrasError()
        Try
            ImpFiscalHasar.Finalizar()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Builds an Exception from the printer's status description when either error flag is set, and
    ''' returns Nothing otherwise. Callers therefore test the result for Nothing.
    ''' </summary>
    Public Function ControlarErrores() As Exception
        Dim Exepcion As Exception
        Dim Estado As FiscalPrinterLib.FiscalBits
        ' Or is not short-circuit, so both flag properties are always read.
        If ImpFiscalHasar.HuboErrorFiscal Or ImpFiscalHasar.HuboErrorMecanico Then
            Exepcion = New Exception(ImpFiscalHasar.DescripcionStatusFiscal(Estado))
        End If
        Return Exepcion
    End Function
    ''' <summary>
    ''' Prints a receipt as a DNFH document from the customer fields and DocumentoNoFiscal set
    ''' earlier, normally by SetearDatosClienteCobranza or its Dist twin. It does not load port
    ''' settings itself. The printer sequence is fixed: customer data, open, detail text, one line
    ''' per payment, subtotal, close.
    ''' </summary>
    Public Function ImprimirReciboDist(Recibo As recibo) As Boolean

        Try

            InicializarFinalizar(True)
            ' Sends the stored customer fields. If no SetearDatosCliente* call ran, the strings
            ' are empty and the enums hold their default values.
            ImpFiscalHasar.DatosCliente(RazonSocial, NroDocumento, TipoDeDocumento, TipoDeResponsabilidad, Domicilio)

            ' The document kind and the recibo's own number are passed together when the document
            ' is opened.
            ImpFiscalHasar.AbrirDNFH(DocumentoNoFiscal, Recibo.nro_recibo)


            ImpFiscalHasar.DetalleRecibo(Recibo.observaciones)


            For Each PagoRecibo As pago In Recibo.lst_Pago
                ImpFiscalHasar.ImprimirPago(PagoRecibo.NombreFormaPago, Convert.ToDouble(PagoRecibo.importe))

            Next

            ' Subtotal(True) comes after all payments and before CerrarDNFH closes the document.
            ImpFiscalHasar.Subtotal(True)
            ImpFiscalHasar.CerrarDNFH()

            ' Returns True only after a clean close; failures throw after FinalizarTrasError.
            InicializarFinalizar(False)
            Return True
        Catch ex As Exception
            FinalizarTrasError()
            Throw New Exception(ex.Message)
        End Try
    End Function

#Region "Distribuidora"
    ''' <summary>
    ''' Same guard and assignments as SetearConfiguracionFiscalByParametros, line for line. A change
    ''' to a parameter name has to be made in both methods.
    ''' </summary>
    Public Function SetearConfiguracionFiscalByParametrosDist() As Boolean
        If ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 And ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("TipoPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 And ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("Baudios") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 And ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("NroPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1 Then

            ImpFiscalHasar.Modelo = CType(ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First, Global.FiscalPrinterLib.ModelosDeImpresoras)
            ImpFiscalHasar.Transporte = CType(ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("TipoPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First, Global.FiscalPrinterLib.TiposDeTransporte)
            ImpFiscalHasar.Baudios = ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("Baudios") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First
            ImpFiscalHasar.Puerto = ClsEnumerados.Instancia.lst_Parametros.Where(Function(p) p.nombre.Contains("NroPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Select(Function(p) p.valor).First
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Invoice counterpart of SetearDatosClienteFactura that takes loose arguments instead of a
    ''' cliente. CUIT feeds only the A branch and documentoNro the B branches, with the same hyphen
    ''' and dot stripping.
    ''' </summary>
    Public Sub SetearDatosClienteFacturaDist(RSocial As String, dom As String, Iva As String, documentoNro As String, CUIT As String)
        'Población de los datos para imprimir la factura Fiscal.
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")


        Select Case Iva
            'Comprobante A.
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = TiposDeDocumento.TIPO_CUIT
                NroDocumento = Replace(CUIT, "-", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_A
                DocFiscal = "FACTURA A"
                'Formato de los comprobantes B y C.
            Case "CONSUMIDOR FINAL"
                TipoDeResponsabilidad = TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "MONOTRIBUTISTA"
                TipoDeResponsabilidad = TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "EXTRANJERO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = TiposDeDocumento.TIPO_PASAPORTE
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "EXENTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_EXENTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "RESPONSABLE NO INSCRIPTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_NO_INSCRIPTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
            Case "SUJETO NO CATEGORIZADO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.NO_CATEGORIZADO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_B
                DocFiscal = "FACTURA B"
        End Select
    End Sub
    ''' <summary>
    ''' Same mapping as SetearDatosClienteNotaCredito, choosing credit note A or B. An Iva outside
    ''' the listed categories changes only the name and address.
    ''' </summary>
    Public Sub SetearDatosClienteNotaCreditoDist(RSocial As String, dom As String, Iva As String, documentoNro As String, CUIT As String)
        'Población de los datos para imprimir la factura Fiscal.
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")

        Select Case Iva
            'Comprobante A.
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = TiposDeDocumento.TIPO_CUIT
                NroDocumento = Replace(CUIT, "-", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_A
                DocFiscal = "NOTA DE CREDITO A"
                'Formato de los comprobantes B y C.
            Case "CONSUMIDOR FINAL"
                TipoDeResponsabilidad = TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "MONOTRIBUTISTA"
                TipoDeResponsabilidad = TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "EXTRANJERO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.MONOTRIBUTO
                TipoDeDocumento = TiposDeDocumento.TIPO_PASAPORTE
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "EXENTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_EXENTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "RESPONSABLE NO INSCRIPTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_NO_INSCRIPTO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
            Case "SUJETO NO CATEGORIZADO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.NO_CATEGORIZADO
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_B
                DocFiscal = "NOTA DE CREDITO B"
        End Select
    End Sub
    ''' <summary>
    ''' Receipt setup identical to SetearDatosClienteCobranza: forcing Iva to "OTRO" always selects
    ''' RECIBO X with a consumer-final DNI profile for ImprimirReciboDist.
    ''' </summary>
    Public Sub SetearDatosClienteCobranzaDist(RSocial As String, dom As String, Iva As String, documentoNro As String, ByVal CUIT As String)
        'Población de los datos para imprimir la factura Fiscal.
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")
        Iva = "OTRO"
        Select Case Iva
            Case "OTRO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.CONSUMIDOR_FINAL
                TipoDeDocumento = TiposDeDocumento.TIPO_DNI
                NroDocumento = Replace(documentoNro, ".", "")
                DocumentoNoFiscal = DocumentosNoFiscales.RECIBO_X
                DocFiscal = "RECIBO X"
        End Select
    End Sub
#End Region

End Class
