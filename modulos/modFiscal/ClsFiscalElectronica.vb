Imports modEntities
Imports modFiscal.wsfev1
Imports Newtonsoft.Json

''' <summary>Where the electronic-invoice service is and who issues: the parametro row "AFIP URL WSFE" and the company CUIT.</summary>
Public Class AFIP_Fe_Param
    Private Shared _url As String

    Public Shared Property Url As String
        Get
            If _url Is Nothing Then _url = parametro.GetValor("AFIP URL WSFE", "http://127.0.0.1:8089/wsfev1/service.asmx", "Dirección del servicio de factura electrónica de ARCA (wsfev1)")
            Return _url
        End Get
        Set(value As String)
            _url = value
        End Set
    End Property

    Private Shared _cuit As Long

    Public Shared Property Cuit As Long
        Get
            If _cuit = 0 Then
                Dim digitos = New String(ClsVariablesSesion.Instancia.Empresa.cuit.Where(AddressOf Char.IsDigit).ToArray)
                _cuit = If(digitos = "", 0, CLng(digitos))
            End If
            Return _cuit
        End Get
        Set(value As Long)
            _cuit = value
        End Set
    End Property

    ''' <summary>The voucher type code of the service: letter A, B or C and VENTA, NOTA DE DEBITO or NOTA DE CREDITO.</summary>
    Public Shared Function CodigoComprobante(letra As String, tipo_factura As String) As Integer
        Dim baseLetra As Integer
        Select Case UCase(Trim(letra))
            Case "A" : baseLetra = 1
            Case "B" : baseLetra = 6
            Case "C" : baseLetra = 11
            Case Else : Throw New Exception($"La letra de comprobante '{letra}' no se autoriza por factura electrónica.")
        End Select
        Select Case UCase(Trim(tipo_factura))
            Case "NOTA DE DEBITO" : Return baseLetra + 1
            Case "NOTA DE CREDITO" : Return baseLetra + 2
            Case Else : Return baseLetra
        End Select
    End Function
End Class

''' <summary>
''' The electronic side of ClsFiscal: asks the service for the last number, authorizes vouchers (CAE) and
''' queries them. A failure leaves its text in Errmensaje (Nothing when all went well) and the last
''' authorization answer in _objFECAEResponse.
''' </summary>
Public Class ClsFiscalElectronica
    Public Property Errmensaje As String
    Public Property _objFECAEResponse As FECAEResponse

    Private ReadOnly Property Ws As Service
        Get
            Return New Service(AFIP_Fe_Param.Url)
        End Get
    End Property

    Private Function Auth() As FEAuthRequest
        Return New FEAuthRequest With {.Cuit = AFIP_Fe_Param.Cuit}
    End Function

    Private Shared Function TextoErrores(errs As IEnumerable(Of Err)) As String
        Return String.Join(" ", errs.Select(Function(e) $"{e.Code}: {e.Msg}"))
    End Function

    ''' <summary>True when the service answers.</summary>
    Public Function HayConexion() As Boolean
        Errmensaje = Nothing
        Try
            Dim r = Ws.FEDummy
            If r.AppServer = "OK" AndAlso r.DbServer = "OK" AndAlso r.AuthServer = "OK" Then Return True
            Errmensaje = "El servicio de ARCA no está disponible. "
        Catch ex As Exception
            Errmensaje = "No hay conexión con ARCA: " & ex.Message & " "
        End Try
        Return False
    End Function

    ''' <summary>The last number authorized for the point of sale and type; -1 with Errmensaje when it fails.</summary>
    Public Function UltimoAutorizado(ptoVta As Integer, cbteTipo As Integer) As Integer
        Errmensaje = Nothing
        Try
            Dim r = Ws.FECompUltimoAutorizado(Auth, ptoVta, cbteTipo)
            If r.Errors IsNot Nothing AndAlso r.Errors.Any Then
                Errmensaje = "ARCA: " & TextoErrores(r.Errors)
                Return -1
            End If
            Return r.CbteNro
        Catch ex As Exception
            Errmensaje = "No hay conexión con ARCA: " & ex.Message
            Return -1
        End Try
    End Function

    ''' <summary>Sends the request as it is; a rejection leaves the service's errors and observations in Errmensaje.</summary>
    Public Function Solicitar(req As FECAERequest) As FECAEResponse
        Errmensaje = Nothing
        _objFECAEResponse = Nothing
        Try
            _objFECAEResponse = Ws.FECAESolicitar(Auth, req)
        Catch ex As Exception
            Errmensaje = "No hay conexión con ARCA: " & ex.Message
            Return Nothing
        End Try
        With _objFECAEResponse
            If .Errors IsNot Nothing AndAlso .Errors.Any Then
                Errmensaje = "ARCA rechazó el comprobante. " & TextoErrores(.Errors)
            ElseIf .FeCabResp Is Nothing OrElse .FeCabResp.Resultado <> "A" Then
                Dim obs = If(.FeDetResp, {}).Where(Function(d) d.Observaciones IsNot Nothing).SelectMany(Function(d) d.Observaciones)
                Errmensaje = "ARCA rechazó el comprobante. " & String.Join(" ", obs.Select(Function(o) $"{o.Code}: {o.Msg}"))
            End If
        End With
        Return _objFECAEResponse
    End Function

    ''' <summary>The authorized voucher; Nothing with Errmensaje when the service has no such voucher.</summary>
    Public Function Consultar(ptoVta As Integer, cbteTipo As Integer, nro As Long) As FECompConsResponse
        Errmensaje = Nothing
        Dim r = Ws.FECompConsultar(Auth, ptoVta, cbteTipo, nro)
        If r.Errors IsNot Nothing AndAlso r.Errors.Any Then
            Errmensaje = "ARCA: " & TextoErrores(r.Errors)
            Return Nothing
        End If
        Return r.ResultGet
    End Function

    ''' <summary>The request of the invoice for the given number: totals (a credit note's, stored negative, go as
    ''' amounts; its type gives the sign), customer document and date.</summary>
    Public Shared Function ArmarRequest(f As factura, ptoVta As Integer, cbteTipo As Integer, nro As Long) As FECAERequest
        Dim det As New FECAEDetRequest With {.CbteDesde = nro, .CbteHasta = nro, .CbteFch = f.fecha.ToString("yyyyMMdd"),
                                            .ImpTotal = Math.Abs(Math.Round(f.v_TotalFactura, 2)), .ImpIVA = Math.Abs(Math.Round(f.v_TotalIva, 2))}
        det.ImpNeto = det.ImpTotal - det.ImpIVA
        If f.vencimiento > f.fecha Then det.FchVtoPago = f.vencimiento.ToString("yyyyMMdd")
        Dim cuit = New String(f.Cliente.cuil.Where(AddressOf Char.IsDigit).ToArray)
        Dim dni = New String(CStr(f.Cliente.nro_documento).Where(AddressOf Char.IsDigit).ToArray)
        If cuit.Length = 11 Then
            det.DocTipo = 80 : det.DocNro = CLng(cuit)
        ElseIf dni <> "" Then
            det.DocTipo = 96 : det.DocNro = CLng(dni)
        End If
        Return New FECAERequest With {.FeCabReq = New FECAECabRequest With {.PtoVta = ptoVta, .CbteTipo = cbteTipo}, .FeDetReq = {det}}
    End Function

    ''' <summary>
    ''' Authorizes the invoice with the next number of its point of sale and type. When authorized, the invoice
    ''' gets that number, the CAE and its due date (adicionales fe_cae, fe_cae_vto), the request and the answer;
    ''' returns its number (unchanged when rejected).
    ''' </summary>
    Public Function AutorizarFactura(f As factura) As String
        Errmensaje = Nothing
        _objFECAEResponse = Nothing
        Dim ptoVta = CInt(Val(f.Pto_vta.vNro))
        Dim cbteTipo = AFIP_Fe_Param.CodigoComprobante(f.tipo, f.tipo_factura)
        Dim ultimo = UltimoAutorizado(ptoVta, cbteTipo)
        If ultimo < 0 Then Return f.nro_factura
        Dim req = ArmarRequest(f, ptoVta, cbteTipo, ultimo + 1)
        Dim resp = Solicitar(req)
        If resp Is Nothing Then Return f.nro_factura
        f.fe_request = JsonConvert.SerializeObject(req)
        f.fe_response = JsonConvert.SerializeObject(resp)
        If Errmensaje Is Nothing Then
            Dim det = resp.FeDetResp.First
            f.nro_factura = f.Pto_vta.vNro & "-" & det.CbteDesde.ToString("00000000")
            f.setAdicional("fe_cae", det.CAE)
            f.setAdicional("fe_cae_vto", det.CAEFchVto)
            f.setAdicional("fe_codigo_comprobante", cbteTipo)
        End If
        Return f.nro_factura
    End Function
End Class
