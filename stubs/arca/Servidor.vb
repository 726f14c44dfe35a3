' Stand-in for the ARCA/AFIP electronic-invoice web service (wsfev1, SOAP 1.1): authorizes each voucher from the
' request (CAE and due date) when its number is the next of its point of sale and type, answers the last-number
' query and the query of an authorized voucher from what it authorized, and keeps them in an XML file.
' Usage: arca.exe [port, default 8089] [data file, default arca.xml beside the program]
Imports System.IO
Imports System.Net
Imports System.Xml.Linq

Module Servidor
    ReadOnly SOAP As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    ReadOnly FEV1 As XNamespace = "http://ar.gov.afip.dif.FEV1/"
    Private archivo As String
    Private datos As XElement
    Private ReadOnly candado As New Object

    Sub Main(args As String())
        Dim puerto = If(args.Length > 0, CInt(args(0)), 8089)
        archivo = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "arca.xml"))
        datos = If(File.Exists(archivo), XElement.Load(archivo), New XElement("arca"))
        Dim http As New HttpListener
        http.Prefixes.Add($"http://127.0.0.1:{puerto}/")
        http.Start()
        Console.WriteLine($"arca: escuchando en http://127.0.0.1:{puerto}/ datos {archivo}")
        Do
            Dim ctx = http.GetContext()
            Try
                Atender(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString)
                Responder(ctx, 500, Falla(ex.Message).ToString)
            End Try
        Loop
    End Sub

    Private Sub Atender(ctx As HttpListenerContext)
        If ctx.Request.HttpMethod <> "POST" Then
            Responder(ctx, 200, "<html><body>wsfev1</body></html>", "text/html")
            Return
        End If
        Dim sobre As XElement
        Using r As New StreamReader(ctx.Request.InputStream)
            sobre = XElement.Parse(r.ReadToEnd)
        End Using
        Dim pedido = sobre.Element(SOAP + "Body").Elements.First
        Dim resultado As XElement
        SyncLock candado
            Select Case pedido.Name.LocalName
                Case "FEDummy" : resultado = New XElement(FEV1 + "FEDummyResult", E("AppServer", "OK"), E("DbServer", "OK"), E("AuthServer", "OK"))
                Case "FECompUltimoAutorizado" : resultado = UltimoAutorizado(pedido)
                Case "FECAESolicitar" : resultado = Solicitar(pedido)
                Case "FECompConsultar" : resultado = Consultar(pedido)
                ' Only these four operations are answered; the real service also offers the
                ' FEParamGet queries and the CAEA operations, which get a SOAP fault here.
                Case Else
                    Responder(ctx, 500, Falla("Operación desconocida: " & pedido.Name.LocalName).ToString)
                    Return
            End Select
        End SyncLock
        Dim cuerpo = New XElement(FEV1 + (pedido.Name.LocalName & "Response"), resultado)
        Responder(ctx, 200, New XDocument(New XElement(SOAP + "Envelope", New XElement(SOAP + "Body", cuerpo))).ToString)
    End Sub

    Private Function E(nombre As String, valor As Object) As XElement
        Return New XElement(FEV1 + nombre, valor)
    End Function

    Private Function V(padre As XElement, nombre As String) As String
        Dim x = padre?.Element(FEV1 + nombre)
        Return If(x Is Nothing, "", x.Value)
    End Function

    Private Function Errores(codigo As Integer, msg As String) As XElement
        Return E("Errors", E("Err", {E("Code", codigo), E("Msg", msg)}))
    End Function

    Private Function Falla(msg As String) As XElement
        Return New XElement(SOAP + "Envelope", New XElement(SOAP + "Body", New XElement(SOAP + "Fault", New XElement("faultcode", "soap:Server"), New XElement("faultstring", msg))))
    End Function

    ''' <summary>Auth must carry the issuer's CUIT; its absence gives the error the service answers.</summary>
    Private Function ErrorAuth(pedido As XElement) As XElement
        Dim cuit = V(pedido.Element(FEV1 + "Auth"), "Cuit")
        ' Only Cuit is checked here, while the real service also requires a valid WSAA Token and
        ' Sign in Auth.
        If String.IsNullOrEmpty(cuit) OrElse Val(cuit) = 0 Then Return Errores(600, "ValidacionDeToken: No apareció CUIT en lista de relaciones.")
        Return Nothing
    End Function

    Private Function Ultimo(cuit As String, ptoVta As Integer, tipo As Integer) As Integer
        Dim nros = datos.Elements("cbte").Where(Function(c) c.@cuit = cuit AndAlso CInt(c.@ptovta) = ptoVta AndAlso CInt(c.@tipo) = tipo).Select(Function(c) CInt(c.@nro))
        Return If(nros.Any, nros.Max, 0)
    End Function

    Private Function UltimoAutorizado(pedido As XElement) As XElement
        Dim ptoVta = CInt(Val(V(pedido, "PtoVta"))), tipo = CInt(Val(V(pedido, "CbteTipo")))
        Dim r = New XElement(FEV1 + "FECompUltimoAutorizadoResult", E("PtoVta", ptoVta), E("CbteTipo", tipo))
        Dim err = ErrorAuth(pedido)
        If err IsNot Nothing Then r.Add(err) Else r.Add(E("CbteNro", Ultimo(V(pedido.Element(FEV1 + "Auth"), "Cuit"), ptoVta, tipo)))
        Return r
    End Function

    Private Function Solicitar(pedido As XElement) As XElement
        Dim cuit = V(pedido.Element(FEV1 + "Auth"), "Cuit")
        Dim req = pedido.Element(FEV1 + "FeCAEReq")
        Dim cab = req?.Element(FEV1 + "FeCabReq")
        Dim ptoVta = CInt(Val(V(cab, "PtoVta"))), tipo = CInt(Val(V(cab, "CbteTipo")))
        Dim ahora = DateTime.Now
        Dim r = New XElement(FEV1 + "FECAESolicitarResult")
        Dim err = ErrorAuth(pedido)
        If err Is Nothing AndAlso (cab Is Nothing OrElse ptoVta <= 0 OrElse tipo <= 0) Then err = Errores(10000, "Cabecera del comprobante incompleta: PtoVta y CbteTipo son obligatorios.")
        If err IsNot Nothing Then
            r.Add(err)
            Return r
        End If
        Dim dets As New XElement(FEV1 + "FeDetResp")
        Dim todos = True
        For Each det In req.Element(FEV1 + "FeDetReq").Elements(FEV1 + "FECAEDetRequest")
            Dim desde = CInt(Val(V(det, "CbteDesde"))), hasta = CInt(Val(V(det, "CbteHasta")))
            Dim esperado = Ultimo(cuit, ptoVta, tipo) + 1
            Dim resp = New XElement(FEV1 + "FECAEDetResponse", E("Concepto", V(det, "Concepto")), E("DocTipo", V(det, "DocTipo")), E("DocNro", V(det, "DocNro")),
                                    E("CbteDesde", desde), E("CbteHasta", hasta), E("CbteFch", V(det, "CbteFch")))
            Dim obs As XElement = Nothing
            ' Only the number is compared, though the message also names the date; the real
            ' service also rejects a CbteFch too far from the processing date.
            If desde <> esperado OrElse hasta <> desde Then
                obs = E("Obs", {E("Code", 10016), E("Msg", $"El numero o fecha del comprobante no se corresponde con el proximo a autorizar. Consultar metodo FECompUltimoAutorizado (proximo: {esperado}).")})
            ElseIf Val(V(det, "ImpTotal")) <= 0 Then
                obs = E("Obs", {E("Code", 10048), E("Msg", "El campo ImpTotal debe ser mayor a cero.")})
            End If
            If obs IsNot Nothing Then
                todos = False
                resp.Add(E("Resultado", "R"), E("Observaciones", obs), E("CAE", ""), E("CAEFchVto", ""))
            Else
                Dim fch = If(V(det, "CbteFch") = "", ahora.ToString("yyyyMMdd"), V(det, "CbteFch"))
                Dim vto = DateTime.ParseExact(fch, "yyyyMMdd", Nothing).AddDays(10).ToString("yyyyMMdd")
                ' 14-digit CAE: point of sale, type and number, with the authorization time.
                Dim cae = (CLng(ptoVta Mod 100) * 10 ^ 12 + CLng(tipo Mod 100) * 10 ^ 10 + CLng(desde Mod 10000) * 10 ^ 6 + ahora.Ticks Mod 1000000).ToString("00000000000000")
                datos.Add(New XElement("cbte", New XAttribute("cuit", cuit), New XAttribute("ptovta", ptoVta), New XAttribute("tipo", tipo), New XAttribute("nro", desde),
                                       New XAttribute("cae", cae), New XAttribute("vto", vto), New XAttribute("proceso", ahora.ToString("yyyyMMdd")), det))
                datos.Save(archivo)
                resp.Add(E("Resultado", "A"), E("CAE", cae), E("CAEFchVto", vto))
            End If
            dets.Add(resp)
        Next
        ' When some details are approved and others rejected, the real service reports P
        ' (partial); this stub reports R.
        r.Add(E("FeCabResp", {E("Cuit", cuit), E("PtoVta", ptoVta), E("CbteTipo", tipo), E("FchProceso", ahora.ToString("yyyyMMddHHmmss")),
                               E("CantReg", dets.Elements.Count), E("Resultado", If(todos, "A", "R")), E("Reproceso", "N")}), dets)
        Return r
    End Function

    Private Function Consultar(pedido As XElement) As XElement
        Dim cuit = V(pedido.Element(FEV1 + "Auth"), "Cuit")
        Dim req = pedido.Element(FEV1 + "FeCompConsReq")
        Dim ptoVta = CInt(Val(V(req, "PtoVta"))), tipo = CInt(Val(V(req, "CbteTipo"))), nro = CInt(Val(V(req, "CbteNro")))
        Dim r = New XElement(FEV1 + "FECompConsultarResult")
        Dim err = ErrorAuth(pedido)
        If err IsNot Nothing Then r.Add(err) : Return r
        Dim c = datos.Elements("cbte").FirstOrDefault(Function(x) x.@cuit = cuit AndAlso CInt(x.@ptovta) = ptoVta AndAlso CInt(x.@tipo) = tipo AndAlso CInt(x.@nro) = nro)
        If c Is Nothing Then
            r.Add(Errores(602, "No existen datos en nuestros registros para los parametros ingresados."))
        Else
            Dim res = New XElement(FEV1 + "ResultGet", c.Elements.First.Elements)
            res.Add(E("Resultado", "A"), E("CodAutorizacion", c.@cae), E("EmisionTipo", "CAE"), E("FchVto", c.@vto), E("FchProceso", c.@proceso), E("PtoVta", ptoVta), E("CbteTipo", tipo))
            r.Add(res)
        End If
        Return r
    End Function

    Private Sub Responder(ctx As HttpListenerContext, estado As Integer, texto As String, Optional tipo As String = "text/xml; charset=utf-8")
        Dim b = Text.Encoding.UTF8.GetBytes(texto)
        ctx.Response.StatusCode = estado
        ctx.Response.ContentType = tipo
        ctx.Response.ContentLength64 = b.Length
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
    End Sub
End Module
