' Stand-in for the Hasar fiscal printer driver (COM library FiscalPrinterLib): accepts the commands the program
' sends, numbers the documents per type in a Dispositivo folder and answers the status queries.
Imports System.Text

Namespace FiscalPrinterLib

    Public Enum ModelosDeImpresoras
        MODELO_P320 = 1
        MODELO_P330 = 2
        MODELO_P715 = 3
    End Enum

    Public Enum TiposDeTransporte
        PUERTO_SERIE = 0
        PUERTO_PARALELO = 1
        PUERTO_ETHERNET = 2
    End Enum

    Public Enum TiposDeDocumento
        TIPO_CUIT = 0
        TIPO_CUIL = 1
        TIPO_DNI = 2
        TIPO_PASAPORTE = 3
    End Enum

    Public Enum TiposDeResponsabilidades
        RESPONSABLE_INSCRIPTO = 0
        RESPONSABLE_NO_INSCRIPTO = 1
        RESPONSABLE_EXENTO = 2
        CONSUMIDOR_FINAL = 3
        MONOTRIBUTO = 4
        NO_CATEGORIZADO = 5
    End Enum

    Public Enum DocumentosFiscales
        FACTURA_A = 0
        FACTURA_B = 1
        FACTURA_C = 2
        NOTA_DEBITO_A = 3
        NOTA_DEBITO_B = 4
        NOTA_DEBITO_C = 5
    End Enum

    Public Enum DocumentosNoFiscales
        NOTA_CREDITO_A = 0
        NOTA_CREDITO_B = 1
        NOTA_CREDITO_C = 2
        RECIBO_X = 3
    End Enum

    <Flags>
    Public Enum FiscalBits
        NINGUNO = 0
        COMANDO_INVALIDO = 1
        DOCUMENTO_ABIERTO = 2
        SIN_SESION = 4
    End Enum

    Public Class HASAR
        Public Property Modelo As ModelosDeImpresoras = ModelosDeImpresoras.MODELO_P330
        Public Property Transporte As TiposDeTransporte = TiposDeTransporte.PUERTO_SERIE
        ''' <summary>
        ''' Baudios and Modelo only describe the printer: no port is opened. Only Transporte and
        ''' Puerto choose the device folder, whereas the real driver connects through these
        ''' settings.
        ''' </summary>
        Public Property Baudios As Integer = 9600
        Public Property Puerto As Integer = 1

        Private _disp As Dispositivo
        Private _enSesion As Boolean
        Private _estado As FiscalBits = FiscalBits.NINGUNO
        Private _tipoAbierto As String
        Private _texto As StringBuilder
        Private _cliente As String = ""
        Private ReadOnly _referencias As New Dictionary(Of Integer, Object)

        Private ReadOnly Property Disp As Dispositivo
            Get
                If _disp Is Nothing Then _disp = New Dispositivo($"HASAR_{Transporte}_{Puerto}")
                Return _disp
            End Get
        End Property

        ''' <summary>
        ''' Unlike the real driver, which opens the port here, this stub only resets the session
        ''' state. It also drops the cached device, so a changed Transporte or Puerto takes effect
        ''' on the next use.
        ''' </summary>
        Public Sub Comenzar()
            _disp = Nothing
            _enSesion = True
            _estado = FiscalBits.NINGUNO
        End Sub

        Public Sub Finalizar()
            _enSesion = False
        End Sub

        Public Sub TratarDeCancelarTodo()
            _tipoAbierto = Nothing
            _texto = Nothing
            _estado = FiscalBits.NINGUNO
        End Sub

        ''' <summary>Reference lines of the next document (the invoice a credit note cites).</summary>
        Default Public Property Referencia(indice As Integer) As Object
            Get
                Return If(_referencias.ContainsKey(indice), _referencias(indice), Nothing)
            End Get
            Set(value As Object)
                _referencias(indice) = value
            End Set
        End Property

        Public Sub DatosCliente(razonSocial As String, nroDocumento As String, tipoDocumento As TiposDeDocumento, responsabilidad As TiposDeResponsabilidades, Optional domicilio As String = "")
            _cliente = $"{razonSocial} | {tipoDocumento} {nroDocumento} | {responsabilidad} | {domicilio}"
        End Sub

        Private Sub Abrir(tipo As String, titulo As String)
            If Not _enSesion Then _estado = _estado Or FiscalBits.SIN_SESION : Throw New InvalidOperationException("Impresora fiscal: sin sesión abierta (Comenzar).")
            If _tipoAbierto IsNot Nothing Then _estado = _estado Or FiscalBits.DOCUMENTO_ABIERTO : Throw New InvalidOperationException("Impresora fiscal: ya hay un documento abierto.")
            _tipoAbierto = tipo
            _texto = New StringBuilder
            _texto.AppendLine(titulo).AppendLine("Cliente: " & _cliente)
            For Each r In _referencias
                _texto.AppendLine($"Referencia {r.Key}: {r.Value}")
            Next
            _referencias.Clear()
        End Sub

        Private Sub ExigirAbierto()
            If _tipoAbierto Is Nothing Then _estado = _estado Or FiscalBits.COMANDO_INVALIDO : Throw New InvalidOperationException("Impresora fiscal: no hay documento abierto.")
        End Sub

        Private Function Cerrar() As Integer
            ExigirAbierto()
            Dim nro = Disp.Registrar(_tipoAbierto, _texto.ToString)
            _tipoAbierto = Nothing
            _texto = Nothing
            Return nro
        End Function

        Public Sub AbrirComprobanteFiscal(documento As DocumentosFiscales)
            Dim tipo = If(documento = DocumentosFiscales.FACTURA_A OrElse documento = DocumentosFiscales.NOTA_DEBITO_A, "A", "BC")
            Abrir(tipo, documento.ToString)
        End Sub

        Public Sub AbrirDNFH(documento As DocumentosNoFiscales, Optional identificador As Object = Nothing)
            Dim tipo As String
            Select Case documento
                Case DocumentosNoFiscales.NOTA_CREDITO_A : tipo = "NCA"
                Case DocumentosNoFiscales.RECIBO_X : tipo = "X"
                Case Else : tipo = "NCBC"
            End Select
            Abrir(tipo, documento.ToString & If(identificador Is Nothing, "", " " & identificador.ToString))
        End Sub

        Public Sub ImprimirItem(descripcion As String, cantidad As Double, precio As Double, iva As Double, impuestosInternos As Double)
            ExigirAbierto()
            _texto.AppendLine($"{descripcion} x {cantidad} a {precio:0.00} IVA {iva}% II {impuestosInternos:0.00}")
        End Sub

        Public Sub DetalleRecibo(texto As String)
            ExigirAbierto()
            _texto.AppendLine(texto)
        End Sub

        ''' <summary>
        ''' Ignores texto and always returns 0 without summing the items printed, whereas the real
        ''' printer answers with the document's subtotal.
        ''' </summary>
        Public Function Subtotal(Optional imprimir As Object = True, Optional texto As Object = Nothing) As Double
            ExigirAbierto()
            If CBool(imprimir) Then _texto.AppendLine("SUBTOTAL")
            Return 0
        End Function

        ''' <summary>
        ''' modo is ignored and vuelto is left untouched, so no change is ever worked out, unlike
        ''' the real driver, which returns the change when the payment exceeds the total.
        ''' </summary>
        Public Sub ImprimirPago(descripcion As String, monto As Double, Optional modo As Object = Nothing, Optional ByRef vuelto As Object = Nothing)
            ExigirAbierto()
            _texto.AppendLine($"PAGO {descripcion} {monto:0.00}")
        End Sub

        Public Sub DescuentoGeneral(descripcion As String, monto As Double, Optional enNegativo As Boolean = True)
            ExigirAbierto()
            _texto.AppendLine($"{descripcion} {If(enNegativo, -monto, monto):0.00}")
        End Sub

        ''' <summary>
        ''' copias is ignored and only the record is written; a real printer prints the requested
        ''' copies.
        ''' </summary>
        Public Sub CerrarComprobanteFiscal(Optional copias As Object = Nothing, Optional ByRef numero As Object = Nothing)
            numero = Cerrar()
        End Sub

        Public Sub CerrarDNFH(Optional copias As Object = Nothing)
            Cerrar()
        End Sub

        Public Sub ReporteZ(Optional ByRef numero As Object = Nothing)
            If _tipoAbierto IsNot Nothing Then Throw New InvalidOperationException("Impresora fiscal: hay un documento abierto.")
            numero = Disp.Registrar("Z", ResumenDocumentos())
        End Sub

        Public Sub ReporteX()
            Disp.Registrar("XR", ResumenDocumentos())
        End Sub

        Public Sub ReimprimirComprobante()
            Disp.Registrar("COPIA", "Copia del último comprobante")
        End Sub

        Private Function ResumenDocumentos() As String
            Return $"A {UltimoDocumentoFiscalA} BC {UltimoDocumentoFiscalBC} NCA {UltimaNotaCreditoA} NCBC {UltimaNotaCreditoBC}"
        End Function

        Private _desfaseReloj As TimeSpan
        ''' <summary>
        ''' Setting only stores an offset from the computer's clock, where the real driver sets the
        ''' printer's own clock.
        ''' </summary>
        Public Property FechaHoraFiscal As Date
            Get
                Return Now + _desfaseReloj
            End Get
            Set(value As Date)
                _desfaseReloj = value - Now
            End Set
        End Property

        Public ReadOnly Property NombreDeFantasia(linea As Integer) As String
            Get
                Return If(linea = 1, $"IMPRESORA FISCAL {Modelo}", "")
            End Get
        End Property

        Public ReadOnly Property UltimoDocumentoFiscalA As Integer
            Get
                Return Disp.Ultimo("A")
            End Get
        End Property

        Public ReadOnly Property UltimoDocumentoFiscalBC As Integer
            Get
                Return Disp.Ultimo("BC")
            End Get
        End Property

        Public ReadOnly Property UltimaNotaCreditoA As Integer
            Get
                Return Disp.Ultimo("NCA")
            End Get
        End Property

        Public ReadOnly Property UltimaNotaCreditoBC As Integer
            Get
                Return Disp.Ultimo("NCBC")
            End Get
        End Property

        Public ReadOnly Property UltimoReporteZ As Integer
            Get
                Return Disp.Ultimo("Z")
            End Get
        End Property

        Public ReadOnly Property HuboErrorFiscal As Boolean
            Get
                Return (_estado And (FiscalBits.COMANDO_INVALIDO Or FiscalBits.DOCUMENTO_ABIERTO)) <> 0
            End Get
        End Property

        ''' <summary>
        ''' Always False in this stub, while a real printer reports mechanical faults from its
        ''' status.
        ''' </summary>
        Public ReadOnly Property HuboErrorMecanico As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Always False in this stub, while a real printer reports when it runs short of paper.
        ''' </summary>
        Public ReadOnly Property HuboFaltaPapel As Boolean
            Get
                Return False
            End Get
        End Property

        Public Function DescripcionStatusFiscal(Optional ByRef bits As FiscalBits = FiscalBits.NINGUNO) As String
            bits = _estado
            Return If(_estado = FiscalBits.NINGUNO, "Sin errores", "Error fiscal: " & _estado.ToString)
        End Function
    End Class

End Namespace
