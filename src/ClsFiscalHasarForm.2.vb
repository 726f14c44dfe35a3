' Drives a HASAR fiscal printer through FiscalPrinterLib for the current branch: it reads the
' printer's model and port settings from branch parameters, maps a client's IVA condition to
' document and responsibility codes, and prints invoices, credit notes, reprints and X/Z reports.
' Each printer operation sits between InicializarFinalizar(True) and InicializarFinalizar(False).
' The client fields (RazonSocial, NroDocumento, TipoDeDocumento, TipoDeResponsabilidad, Domicilio
' and the document codes) are shared state: the SetearDatosCliente methods write them and the
' print methods read them, so a setter must run before the print that uses it. Printer errors are
' rethrown as a plain Exception carrying only the original message. Option Compare Text makes the
' string comparisons below case-insensitive, so "consumidor final" matches "CONSUMIDOR FINAL".
Option Compare Text
Imports System.Reflection
Imports FiscalPrinterLib
Imports modEntities
Public Class ClsFiscalHasarForm
    ''' <summary>
    ''' Backing field for HasarForm, created on first read rather than at construction.
    ''' </summary>
    Private _HasarForm As HASAR

    ''' <summary>
    ''' These fields hold the result of the last SetearDatosCliente call. If an IVA value matches no
    ''' Case, they keep whatever an earlier call left.
    ''' </summary>
    Dim TipoDeDocumento As TiposDeDocumento
    Dim DocumentoFiscal As DocumentosFiscales
    Dim DocumentoNoFiscal As DocumentosNoFiscales
    Dim TipoDeResponsabilidad As TiposDeResponsabilidades = Nothing

    Dim NroDocumento As String = ""
    Dim RazonSocial As String = ""
    Dim Domicilio As String = ""
    ''' <summary>
    ''' Readable label of the document chosen by the last mapping, such as "FACTURA A" or "NOTA DE
    ''' CREDITO B", for callers to show or store.
    ''' </summary>
    Public DocFiscal As String = ""


    ''' <summary>
    ''' Every printer call in the class goes through this property. If the field is Nothing, the
    ''' getter creates a new HASAR, so setting it to Nothing makes the next read start a fresh
    ''' instance.
    ''' </summary>
    Public Property HasarForm() As HASAR
        Get
            If _HasarForm Is Nothing Then
                _HasarForm = New HASAR
            End If
            Return _HasarForm
        End Get
        Set(ByVal value As HASAR)
            _HasarForm = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the printer's fiscal date and time directly through HasarForm.
    ''' </summary>
    Public Property FechaHora() As Date
        Get
            Return HasarForm.FechaHoraFiscal
        End Get
        Set(ByVal value As Date)
            HasarForm.FechaHoraFiscal = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when each of the four settings matches exactly one parameter of the
    ''' session's branch. Names are matched with String.Contains, which is ordinal and
    ''' case-sensitive no matter what Option Compare says. If two branch parameters both contain
    ''' "Baudios", that Count is 2, the result is False and the printer is left unchanged. The four
    ''' checks are joined with And, not AndAlso, so all four queries always run.
    ''' </summary>
    Public Function SetearConfiguracionFiscalByParametros() As Boolean
        Dim res As Boolean = (From p As parametro In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1
        res = res And (From p As parametro In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("TipoPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1
        res = res And (From p As parametro In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("Baudios") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1
        res = res And (From p As parametro In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("NroPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id).Count = 1
        ' Properties are assigned in this order. If a valor fails to convert, the exception leaves
        ' the ones before it already set.
        If res Then
            HasarForm.Modelo = CType((From p As parametro In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("ModeloImpresoraFiscal") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select p.valor).First, ModelosDeImpresoras)
            HasarForm.Transporte = CType((From p As parametro In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("TipoPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select p.valor).First, TiposDeTransporte)
            HasarForm.Baudios = CType((From p As parametro In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("Baudios") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select p.valor).First, Integer)
            HasarForm.Puerto = CType((From p As parametro In ClsEnumerados.Instancia.lst_Parametros Where p.nombre.Contains("NroPuerto") And p.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id Select p.valor).First, Integer)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Maps the client's iva text to the printer codes. Only "RESPONSABLE INSCRIPTO" gives
    ''' FACTURA_A, with the CUIT as the document, for example "20-12345678-9" sent as "20123456789".
    ''' Every other listed condition gives FACTURA_B with nro_documento minus its dots, for example
    ''' "12.345.678" sent as "12345678". "EXTRANJERO" uses the passport document type with the
    ''' MONOTRIBUTO responsibility.
    ''' </summary>
    Private Sub SetearDatosClienteFactura(ByVal Cliente As cliente)
        RazonSocial = Cliente.AyN
        ' An empty address is sent as one space. IIf evaluates both branches and .Length is read
        ' first, so a Nothing domicilio throws.
        Domicilio = IIf(Cliente.domicilio.Length > 0, Cliente.domicilio, " ")

        Select Case Cliente.iva
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = TiposDeDocumento.TIPO_CUIT
                NroDocumento = Replace(Cliente.cuil, "-", "")
                DocumentoFiscal = DocumentosFiscales.FACTURA_A
                DocFiscal = "FACTURA A"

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
    ''' Same mapping as the invoice version, but it takes the client data as arguments and sets
    ''' DocumentoNoFiscal, because credit notes are opened with AbrirDNFH and not as fiscal
    ''' documents. The CUIT argument is used only for "RESPONSABLE INSCRIPTO"; every other case uses
    ''' documentoNro.
    ''' </summary>
    Private Sub SetearDatosClienteNotaCredito(ByVal RSocial As String, ByVal dom As String, ByVal Iva As String, ByVal documentoNro As String, ByVal CUIT As String)
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")

        Select Case Iva
            Case "RESPONSABLE INSCRIPTO"
                TipoDeResponsabilidad = TiposDeResponsabilidades.RESPONSABLE_INSCRIPTO
                TipoDeDocumento = TiposDeDocumento.TIPO_CUIT
                NroDocumento = Replace(CUIT, "-", "")
                DocumentoNoFiscal = DocumentosNoFiscales.NOTA_CREDITO_A
                DocFiscal = "NOTA DE CREDITO A"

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
    ''' Fills the client fields for a receipt from the arguments. The IVA argument does not affect
    ''' the result.
    ''' </summary>
    Private Sub SetearDatosClienteCobranza(ByVal RSocial As String, ByVal dom As String, ByVal Iva As String, ByVal documentoNro As String, ByVal CUIT As String)
        RazonSocial = RSocial
        Domicilio = IIf(dom.Length > 0, dom, " ")

        ' Overwriting Iva means the Select always takes the "OTRO" case, so every receipt goes out
        ' as CONSUMIDOR_FINAL with a DNI and RECIBO_X.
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
    ''' Installs the given session as the shared instance, opens a printer session and runs
    ''' ReporteZ. All 25 arguments start as Missing.Value, which COM interop treats as omitted
    ''' optional parameters; any values the report writes back are not read.
    ''' </summary>
    Public Function CierreZ(ByVal variableSesion As ClsVariablesSesion) As Boolean
        ClsVariablesSesion.Instancia = variableSesion
        Try
            InicializarFinalizar(True)
            Dim FechaZ As Object = Missing.Value
            Dim FechaZS As Object = Missing.Value
            Dim NroCierreZ As Object = Missing.Value
            Dim TotalNF As Object = Missing.Value
            Dim CantFF As Object = Missing.Value
            Dim DiferenciaIVA As Object = Missing.Value
            Dim Baja As Object = Missing.Value
            Dim IVARI As Object = Missing.Value
            Dim ImpINT As Object = Missing.Value
            Dim CantDNFH As Object = Missing.Value
            Dim TotalIVAF As Object = Missing.Value
            Dim TotalIVANDNFH As Object = Missing.Value
            Dim DROG As Object = Missing.Value
            Dim PERC As Object = Missing.Value
            Dim InterNF As Object = Missing.Value
            Dim CantDF As Object = Missing.Value
            Dim TotalDF As Object = Missing.Value
            Dim TotalNC As Object = Missing.Value
            Dim CantNC As Object = Missing.Value
            Dim TotalBasico As Object = Missing.Value
            Dim TotalAdicional As Object = Missing.Value
            Dim Percepcion As Object = Missing.Value
            Dim RetBasico As Object = Missing.Value
            Dim RetAdicional As Object = Missing.Value
            Dim ImpIVA As Object = Missing.Value
            HasarForm.ReporteZ(FechaZ, FechaZS, NroCierreZ, TotalNF, CantFF, DiferenciaIVA, Baja, IVARI, ImpINT,
                               CantDNFH, TotalIVAF, TotalIVANDNFH, DROG, PERC, InterNF, CantDF, TotalDF, TotalNC, CantNC, TotalBasico, TotalAdicional, Percepcion,
                               RetBasico, RetAdicional, ImpIVA)
            InicializarFinalizar(False)
            Return True
        Catch ex As Exception
            ' Closes the session and ignores any error from that, so the exception rethrown is the
            ' one from the report.
            FinalizarSinError()
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Installs the session instance, then reprints inside its own Comenzar/Finalizar pair.
    ''' Failures come back as a new Exception with only the message.
    ''' </summary>
    Public Sub ReimprimirComprobante(ByVal variableSesion As ClsVariablesSesion)

        ClsVariablesSesion.Instancia = variableSesion


        Try
            InicializarFinalizar(True)
            HasarForm.ReimprimirComprobante()
            InicializarFinalizar(False)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Same shape as CierreZ, but calls ReporteX, reusing the Z-named placeholders. Its catch
    ''' rethrows without calling FinalizarSinError.
    ''' </summary>
    Public Function CierreX(ByVal variableSesion As ClsVariablesSesion) As Boolean
        ClsVariablesSesion.Instancia = variableSesion
        Try
            InicializarFinalizar(True)
            Dim FechaZ As Object = Missing.Value
            Dim FechaZS As Object = Missing.Value
            Dim NroCierreZ As Object = Missing.Value
            Dim TotalNF As Object = Missing.Value
            Dim CantFF As Object = Missing.Value
            Dim DiferenciaIVA As Object = Missing.Value
            Dim Baja As Object = Missing.Value
            Dim IVARI As Object = Missing.Value
            Dim ImpINT As Object = Missing.Value
            Dim CantDNFH As Object = Missing.Value
            Dim TotalIVAF As Object = Missing.Value
            Dim TotalIVANDNFH As Object = Missing.Value
            Dim DROG As Object = Missing.Value
            Dim PERC As Object = Missing.Value
            Dim InterNF As Object = Missing.Value
            Dim CantDF As Object = Missing.Value
            Dim TotalDF As Object = Missing.Value
            Dim TotalNC As Object = Missing.Value
            Dim CantNC As Object = Missing.Value
            Dim TotalBasico As Object = Missing.Value
            Dim TotalAdicional As Object = Missing.Value
            Dim Percepcion As Object = Missing.Value
            Dim RetBasico As Object = Missing.Value
            Dim RetAdicional As Object = Missing.Value
            Dim ImpIVA As Object = Missing.Value
            HasarForm.ReporteX(FechaZ, FechaZS, NroCierreZ, TotalNF, CantFF, DiferenciaIVA, Baja, IVARI, ImpINT,
                               CantDNFH, TotalIVAF, TotalIVANDNFH, DROG, PERC, InterNF, CantDF, TotalDF, TotalNC, CantNC, TotalBasico, TotalAdicional, Percepcion,
                               RetBasico, RetAdicional, ImpIVA)
            InicializarFinalizar(False)
            Return True
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Despite its name, compares only the date parts of ClsMain.FechaHora and the printer clock.
    ''' 23:59 on one day against 00:01 on the next gives False; 09:00 against 18:00 on the same day
    ''' gives True. A missing configuration or any exception while talking to the printer also gives
    ''' False.
    ''' </summary>
    Public Function HoraIgualAlSistema() As Boolean
        If SetearConfiguracionFiscalByParametros() Then
            Try
                InicializarFinalizar(True)
                If Not ClsMain.FechaHora.Date = HasarForm.FechaHoraFiscal.Date Then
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
    ''' Returns the printer's last number for the given kind. tipo "A" reads the A counters and any
    ''' other value reads the BC counters. An operacion other than "VENTA" or "NOTA DE CREDITO"
    ''' returns 0, the Integer default. The configuration result is ignored and there is no Try, so
    ''' printer exceptions reach the caller as thrown.
    ''' </summary>
    Public Function BuscarUltimoNroGenerado(ByVal tipo As String, ByVal operacion As String) As Integer

        SetearConfiguracionFiscalByParametros()
        InicializarFinalizar(True)

        Dim Ultimo As Integer

        Select Case operacion
            Case "VENTA"
                If tipo = "A" Then
                    Ultimo = HasarForm.UltimoDocumentoFiscalA
                Else
                    Ultimo = HasarForm.UltimoDocumentoFiscalBC
                End If
            Case "NOTA DE CREDITO"
                If tipo = "A" Then
                    Ultimo = HasarForm.UltimaNotaCreditoA
                Else
                    Ultimo = HasarForm.UltimaNotaCreditoBC
                End If
            Case Else

        End Select
        InicializarFinalizar(False)
        Return Ultimo


    End Function

    Public Function ControlarSiTieneFiscal() As Boolean
        If SetearConfiguracionFiscalByParametros() Then
            Try
                InicializarFinalizar(True)
                Dim nombreFantasia As String = HasarForm.NombreDeFantasia(1)
                InicializarFinalizar(False)
                Return True
            Catch ex As Exception
                FinalizarSinError()
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True starts a session with Comenzar and then calls TratarDeCancelarTodo before any document
    ''' command runs. False calls Finalizar. Any exception is rewrapped, so callers see only the
    ''' message, not the original exception type.
    ''' </summary>
    Public Sub InicializarFinalizar(ByVal inicio As Boolean)
        Try
            If inicio = True Then
                HasarForm.Comenzar()
                HasarForm.TratarDeCancelarTodo()
            Else
                HasarForm.Finalizar()
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub


    Private Sub TratarDeCancelarTodo()
        HasarForm.TratarDeCancelarTodo()
    End Sub

    ''' <summary>
    ''' Swallows every exception from Finalizar, so error paths can close the session without hiding
    ''' the error they are about to rethrow.
    ''' </summary>
    Private Sub FinalizarSinError()
        Try
            HasarForm.Finalizar()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns the error instead of throwing it, so each caller chooses when to throw. Nothing
    ''' means none of the fiscal, mechanical or paper flags is set.
    ''' </summary>
    Private Function ControlarErrores() As Exception

        Dim estado As FiscalBits
        If (HasarForm.HuboErrorFiscal = True) _
            Or (HasarForm.HuboErrorMecanico = True) _
            Or (HasarForm.HuboFaltaPapel = True) Then
            Return New Exception(HasarForm.DescripcionStatusFiscal(estado))
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Prints a full invoice in a fixed order: configure, map the client, open the session, send
    ''' client data, check flags, open the fiscal document, print items, subtotal, payments,
    ''' discount, check flags again, then close. The configuration result is ignored. Any failure
    ''' closes the session quietly and rethrows the message.
    ''' </summary>
    Public Function ImprimirFacturaCantidad(ByVal Factura As factura) As Boolean

        SetearConfiguracionFiscalByParametros()
        SetearDatosClienteFactura(Factura.Cliente)
        Try
            InicializarFinalizar(True)

            HasarForm.DatosCliente(RazonSocial, NroDocumento, TipoDeDocumento, TipoDeResponsabilidad, Domicilio)
            ' Checks the status flags after DatosCliente and before the document is opened, so an
            ' error found here throws before anything is printed.
            Dim errorFiscal As Exception = ControlarErrores()
            If errorFiscal IsNot Nothing Then Throw errorFiscal

            HasarForm.AbrirComprobanteFiscal(DocumentoFiscal)
            Dim desc As String
            Dim cant As Integer
            Dim precioLista As Decimal
            Dim ivaFac As Decimal

            For Each fl As factura_linea In Factura.lst_FacturaLinea

                desc = fl.descripcion

                cant = fl.cantidad

                ' Derives the unit price from the line subtotal. A subtotal of 300 with quantity 2
                ' prints each unit at 150; with quantity 3 and 100, the price is 33.33 recurring.
                precioLista = fl.v_Subtotal / cant

                ivaFac = fl.iva

                HasarForm.ImprimirItem(desc, cant, CDbl(precioLista), CDbl(ivaFac), 0)

            Next

            Dim subtot As Object = Missing.Value
            Dim totIVA As Object = Missing.Value
            Dim dato3 As Object = Missing.Value
            Dim dato4 As Object = Missing.Value
            Dim dato5 As Object = Missing.Value
            Dim dato6 As Object = Missing.Value

            ' Requests the subtotal with True as the first argument. The six output arguments
            ' start as omitted and their results are not used.
            HasarForm.Subtotal(True, subtot, totIVA, dato3, dato4, dato5, dato6)
            Dim ImporteFormaPago As Object

            For Each p As pago In Factura.lst_Pago

                ' Reset before each call so a value written back by the previous payment is not
                ' passed into the next one.
                ImporteFormaPago = Missing.Value

                HasarForm.ImprimirPago(p.NombreFormaPago, CDbl(p.importe), Missing.Value, ImporteFormaPago)

            Next

            ' The bonification is sent as one general discount after the payments. If any line has
            ' combo_id greater than 0, it is labelled "Descuento por Combo", for example 50 with
            ' one combo line; otherwise it is labelled "Descuento".
            If Factura.v_TotalBonificacion > 0 Then
                If (Factura.lst_FacturaLinea.Where(Function(fl) fl.combo_id > 0).ToList.Count > 0) Then
                    HasarForm.DescuentoGeneral("Descuento por Combo", CDbl(Factura.v_TotalBonificacion), True)
                Else
                    HasarForm.DescuentoGeneral("Descuento", CDbl(Factura.v_TotalBonificacion), True)

                End If
            End If

            errorFiscal = ControlarErrores()
            If errorFiscal IsNot Nothing Then Throw errorFiscal

            ' Closes the fiscal document with both optional arguments omitted; only then is the
            ' session ended.
            HasarForm.CerrarComprobanteFiscal(Missing.Value, Missing.Value)


            InicializarFinalizar(False)
            Return True

        Catch ex As Exception
            FinalizarSinError()
            Throw New Exception(ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prints a credit note as a DNFH. This method does not set the printer configuration or the
    ''' client fields; it sends RazonSocial, NroDocumento, TipoDeDocumento, TipoDeResponsabilidad,
    ''' Domicilio and DocumentoNoFiscal exactly as an earlier call left them.
    ''' </summary>
    Public Function ImprimirNotaCreditoCantidad(ByVal NotaCredito As factura, ByVal nroFacFiscal As Integer) As Boolean

        Try

            InicializarFinalizar(True)
            Dim codigoDGI As Integer = 1
            ' Writes nroFacFiscal through HasarForm's default indexed property at index 1, before
            ' the client data and before the DNFH is opened.
            HasarForm(codigoDGI) = nroFacFiscal
            HasarForm.DatosCliente(RazonSocial, NroDocumento, TipoDeDocumento, TipoDeResponsabilidad, Domicilio)

            HasarForm.AbrirDNFH(DocumentoNoFiscal, Missing.Value)

            For Each linea As factura_linea In NotaCredito.lst_FacturaLinea


                Dim dif As Decimal = 0
                ' Divides the line subtotal by the quantity and flips the sign (300 / 2 becomes
                ' -150), and sends it as the item price.
                dif = linea.v_Subtotal / linea.cantidad * -1


                ' Unlike the invoice, this passes the quantity as Double and the negated unit
                ' price, and omits the fifth argument.
                HasarForm.ImprimirItem(linea.descripcion, CDbl(linea.cantidad), CDbl(dif), linea.iva)

            Next
            ' Closes the DNFH with its optional argument omitted. Errors here are rethrown with
            ' only the message, and the session is not closed on that path.
            HasarForm.CerrarDNFH(Missing.Value)

            InicializarFinalizar(False)
            Return True

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

End Class
