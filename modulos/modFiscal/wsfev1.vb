Imports System.Net
Imports System.Xml.Linq

''' <summary>
''' Client of the electronic-invoice web service of ARCA (wsfev1, SOAP 1.1) and its request and response types.
''' The address comes from AFIP_Fe_Param (parametro "AFIP URL WSFE").
''' </summary>
Namespace wsfev1

    Public Class FEAuthRequest
        ''' <summary>
        ''' Token and Sign start as empty strings rather than Nothing, so Auth always writes both
        ''' elements.
        ''' </summary>
        Public Property Token As String = ""
        Public Property Sign As String = ""
        Public Property Cuit As Long
    End Class

    Public Class Err
        Public Property Code As Integer
        Public Property Msg As String
    End Class

    Public Class Obs
        Public Property Code As Integer
        Public Property Msg As String
    End Class

    Public Class CbteAsoc
        Public Property Tipo As Integer
        Public Property PtoVta As Integer
        Public Property Nro As Long
    End Class

    Public Class FECAECabRequest
        ''' <summary>
        ''' The default of 1 matches a request that carries a single detail in FeDetReq.
        ''' </summary>
        Public Property CantReg As Integer = 1
        Public Property PtoVta As Integer
        Public Property CbteTipo As Integer
    End Class

    Public Class FEDetRequest
        Public Property Concepto As Integer = 1
        Public Property DocTipo As Integer = 99
        Public Property DocNro As Long
        Public Property CbteDesde As Long
        Public Property CbteHasta As Long
        ''' <summary>
        ''' The date fields default to "" rather than Nothing. AXml therefore sends them as empty
        ''' elements, while properties left as Nothing are omitted.
        ''' </summary>
        Public Property CbteFch As String = ""
        Public Property ImpTotal As Decimal
        Public Property ImpTotConc As Decimal
        Public Property ImpNeto As Decimal
        Public Property ImpOpEx As Decimal
        Public Property ImpTrib As Decimal
        Public Property ImpIVA As Decimal
        Public Property FchServDesde As String = ""
        Public Property FchServHasta As String = ""
        Public Property FchVtoPago As String = ""
        Public Property MonId As String = "PES"
        Public Property MonCotiz As Decimal = 1
        ''' <summary>
        ''' If this is left as Nothing, no CbtesAsoc element is sent. If it is set, each item is
        ''' written as a child named after its type, CbteAsoc.
        ''' </summary>
        Public Property CbtesAsoc As CbteAsoc()
    End Class

    ''' <summary>
    ''' This empty subclass exists so that its type name, FECAEDetRequest, becomes the element name
    ''' AXml writes for each FeDetReq item.
    ''' </summary>
    Public Class FECAEDetRequest
        Inherits FEDetRequest
    End Class

    Public Class FECAERequest
        Public Property FeCabReq As New FECAECabRequest
        Public Property FeDetReq As FECAEDetRequest()
    End Class

    Public Class FECabResponse
        Public Property Cuit As Long
        Public Property PtoVta As Integer
        Public Property CbteTipo As Integer
        Public Property FchProceso As String
        Public Property CantReg As Integer
        Public Property Resultado As String
        Public Property Reproceso As String
    End Class

    Public Class FEDetResponse
        Public Property Concepto As Integer
        Public Property DocTipo As Integer
        Public Property DocNro As Long
        Public Property CbteDesde As Long
        Public Property CbteHasta As Long
        Public Property CbteFch As String
        Public Property Resultado As String
        Public Property Observaciones As Obs()
    End Class

    Public Class FECAEDetResponse
        Inherits FEDetResponse
        Public Property CAE As String
        Public Property CAEFchVto As String
    End Class

    Public Class FECAEResponse
        Public Property FeCabResp As FECabResponse
        Public Property FeDetResp As FECAEDetResponse()
        Public Property Errors As Err()
    End Class

    Public Class FERecuperaLastCbteResponse
        Public Property PtoVta As Integer
        Public Property CbteTipo As Integer
        Public Property CbteNro As Integer
        Public Property Errors As Err()
    End Class

    ''' <summary>An authorized voucher as the service answers it, with the invoice of the database it matches.</summary>
    Public Class FECompConsResponse
        Inherits FECAEDetRequest
        Public Property Resultado As String
        Public Property CodAutorizacion As String
        Public Property EmisionTipo As String
        Public Property FchVto As String
        Public Property FchProceso As String
        Public Property Observaciones As Obs()
        Public Property PtoVta As Integer
        Public Property CbteTipo As Integer
        ''' <summary>
        ''' The service answer has no element for this property, and DeXml only recurses into
        ''' classes of this namespace. The property therefore stays Nothing until the caller sets
        ''' it.
        ''' </summary>
        Public Property Factura As modEntities.factura
        Public Property vClientes As String = ""

        Public ReadOnly Property v_CbteDesde As String
            Get
                ' For example, PtoVta 3 and CbteDesde 125 give "0003-00000125".
                Return PtoVta.ToString("0000") & "-" & CbteDesde.ToString("00000000")
            End Get
        End Property

        Public ReadOnly Property v_CbteFch As Date
            Get
                ' CbteFch must be exactly yyyyMMdd. An empty or missing value makes ParseExact
                ' throw a FormatException.
                Return Date.ParseExact(CbteFch, "yyyyMMdd", Nothing)
            End Get
        End Property
    End Class

    Public Class FECompConsultaResponse
        Public Property ResultGet As FECompConsResponse
        Public Property Errors As Err()
    End Class

    Public Class DummyResponse
        Public Property AppServer As String
        Public Property DbServer As String
        Public Property AuthServer As String
    End Class

    ''' <summary>The SOAP calls of wsfev1 that the program uses.</summary>
    Public Class Service
        ''' <summary>
        ''' The SOAP 1.1 envelope namespace wraps every request and is used to find Body and Fault
        ''' in the answer.
        ''' </summary>
        Private Shared ReadOnly SOAP As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
        ''' <summary>
        ''' This namespace qualifies every operation, request and result element. Its name also
        ''' prefixes the SOAPAction header.
        ''' </summary>
        Private Shared ReadOnly FEV1 As XNamespace = "http://ar.gov.afip.dif.FEV1/"
        Public Property Url As String
        ''' <summary>
        ''' The value is in milliseconds and is applied to the HttpWebRequest of each call.
        ''' </summary>
        Public Property Timeout As Integer = 30000

        Public Sub New(url As String)
            Me.Url = url
        End Sub

        Private Function Llamar(operacion As String, ParamArray contenido() As Object) As XElement
            ' The body holds one element named after the operation, whose children are the given
            ' contents, such as Auth and the request.
            Dim sobre = New XDocument(New XElement(SOAP + "Envelope", New XElement(SOAP + "Body", New XElement(FEV1 + operacion, contenido))))
            Dim req = DirectCast(WebRequest.Create(Url), HttpWebRequest)
            req.Method = "POST"
            req.ContentType = "text/xml; charset=utf-8"
            ' The header is the namespace name, which ends in a slash, followed by the operation
            ' name, all inside double quotes.
            req.Headers.Add("SOAPAction", """" & FEV1.NamespaceName & operacion & """")
            req.Timeout = Timeout
            ' The body is encoded as UTF-8 to match the charset declared in the content type.
            Dim b = Text.Encoding.UTF8.GetBytes(sobre.ToString)
            Using s = req.GetRequestStream
                s.Write(b, 0, b.Length)
            End Using
            Dim texto As String
            Try
                Using resp = req.GetResponse, r As New IO.StreamReader(resp.GetResponseStream)
                    texto = r.ReadToEnd
                End Using
            Catch ex As WebException When ex.Response IsNot Nothing
                Using r As New IO.StreamReader(ex.Response.GetResponseStream)
                    texto = r.ReadToEnd
                End Using
            End Try
            Dim cuerpo = XElement.Parse(texto).Element(SOAP + "Body")
            Dim falla = cuerpo.Element(SOAP + "Fault")
            ' faultstring has no namespace in the fault element, so it is looked up unqualified.
            If falla IsNot Nothing Then Throw New Exception("ARCA: " & falla.Element("faultstring")?.Value)
            ' The method returns the operationResult element inside operationResponse. If the
            ' Result element is absent, this returns Nothing, and DeXml then yields an object with
            ' default values.
            Return cuerpo.Element(FEV1 + (operacion & "Response")).Element(FEV1 + (operacion & "Result"))
        End Function

#Region "XML"
        Private Shared Function Auth(a As FEAuthRequest) As XElement
            ' Auth is built by hand rather than through AXml, always with all three elements.
            Return New XElement(FEV1 + "Auth", New XElement(FEV1 + "Token", a.Token), New XElement(FEV1 + "Sign", a.Sign), New XElement(FEV1 + "Cuit", a.Cuit))
        End Function

        ''' <summary>An element per public property with a value, nested for objects and arrays.</summary>
        Private Shared Function AXml(nombre As String, o As Object) As XElement
            Dim x = New XElement(FEV1 + nombre)
            For Each p In o.GetType.GetProperties
                Dim v = p.GetValue(o)
                ' Properties holding Nothing produce no element. Indexed properties are skipped
                ' because GetValue without index arguments would fail on them.
                If v Is Nothing OrElse p.GetIndexParameters.Length > 0 Then Continue For
                If TypeOf v Is Array Then
                    Dim arr = New XElement(FEV1 + p.Name)
                    For Each elem In DirectCast(v, Array)
                        ' Each array item is named by its runtime type, so FeDetReq items become
                        ' FECAEDetRequest and CbtesAsoc items become CbteAsoc.
                        arr.Add(AXml(elem.GetType.Name, elem))
                    Next
                    x.Add(arr)
                ElseIf v.GetType.IsClass AndAlso Not TypeOf v Is String Then
                    x.Add(AXml(p.Name, v))
                Else
                    ' Invariant culture forces a dot as the decimal separator, so ImpTotal 1210.5
                    ' is sent as "1210.5" whatever the user's regional settings.
                    x.Add(New XElement(FEV1 + p.Name, Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))
                End If
            Next
            Return x
        End Function

        ''' <summary>Fills the properties of a new T from the elements of the same name.</summary>
        Private Shared Function DeXml(Of T As New)(x As XElement) As T
            Return DirectCast(DeXml(GetType(T), x), T)
        End Function

        Private Shared Function DeXml(tipo As Type, x As XElement) As Object
            ' A new instance is created even when the element is Nothing, so the callers below
            ' never receive Nothing from DeXml.
            Dim o = Activator.CreateInstance(tipo)
            If x Is Nothing Then Return o
            For Each p In tipo.GetProperties
                ' Read-only properties, such as v_CbteDesde and v_CbteFch, are skipped.
                If Not p.CanWrite Then Continue For
                Dim e = x.Element(FEV1 + p.Name)
                ' A property with no matching element keeps its default, for example the ""
                ' initial values.
                If e Is Nothing Then Continue For
                If p.PropertyType.IsArray Then
                    Dim elemTipo = p.PropertyType.GetElementType
                    ' Every child element becomes one item regardless of its name. For example, an
                    ' Errors element with two children gives an Err array of two items.
                    Dim items = e.Elements.Select(Function(i) DeXml(elemTipo, i)).ToList
                    Dim arr = Array.CreateInstance(elemTipo, items.Count)
                    For i = 0 To items.Count - 1
                        arr.SetValue(items(i), i)
                    Next
                    p.SetValue(o, arr)
                ElseIf p.PropertyType Is GetType(String) Then
                    p.SetValue(o, e.Value)
                ElseIf p.PropertyType.IsClass Then
                    ' Only classes of this namespace are filled recursively. Other classes, such
                    ' as FECompConsResponse.Factura, are left untouched.
                    If p.PropertyType.Namespace = GetType(Service).Namespace Then p.SetValue(o, DeXml(p.PropertyType, e))
                ElseIf e.Value <> "" Then
                    ' Empty text leaves the numeric default in place. Invariant culture reads dot
                    ' decimals such as "1210.5".
                    p.SetValue(o, Convert.ChangeType(e.Value, p.PropertyType, Globalization.CultureInfo.InvariantCulture))
                End If
            Next
            Return o
        End Function
#End Region

        Public Function FEDummy() As DummyResponse
            ' FEDummy is the only call here that sends no Auth element.
            Return DeXml(Of DummyResponse)(Llamar("FEDummy"))
        End Function

        Public Function FECompUltimoAutorizado(a As FEAuthRequest, PtoVta As Integer, CbteTipo As Integer) As FERecuperaLastCbteResponse
            Return DeXml(Of FERecuperaLastCbteResponse)(Llamar("FECompUltimoAutorizado", Auth(a), New XElement(FEV1 + "PtoVta", PtoVta), New XElement(FEV1 + "CbteTipo", CbteTipo)))
        End Function

        Public Function FECAESolicitar(a As FEAuthRequest, FeCAEReq As FECAERequest) As FECAEResponse
            ' The whole request, with its header and details, is serialized reflectively under the
            ' FeCAEReq element.
            Return DeXml(Of FECAEResponse)(Llamar("FECAESolicitar", Auth(a), AXml("FeCAEReq", FeCAEReq)))
        End Function

        Public Function FECompConsultar(a As FEAuthRequest, PtoVta As Integer, CbteTipo As Integer, CbteNro As Long) As FECompConsultaResponse
            ' The request is written explicitly with CbteTipo first, then CbteNro, then PtoVta.
            Dim req = New XElement(FEV1 + "FeCompConsReq", New XElement(FEV1 + "CbteTipo", CbteTipo), New XElement(FEV1 + "CbteNro", CbteNro), New XElement(FEV1 + "PtoVta", PtoVta))
            Return DeXml(Of FECompConsultaResponse)(Llamar("FECompConsultar", Auth(a), req))
        End Function
    End Class

End Namespace
