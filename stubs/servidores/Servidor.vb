' Stand-in for the outside servers that the sales module calls over HTTP: the Zalritix/SimpleCommerce web shop
' (orders, users, order states, delicoins/Elvafen points, cart rules), Mercado Pago QR orders, PagoTIC/PayPertic
' subscriptions and charges, the points store (Tienda de Puntos), the photo web service, the web ERP that
' calculates promotions, the ECOM queue and the SMS/WhatsApp gateways.
' It listens on 127.0.0.1 at the port given, keeps everything it is sent in one JSON file (which a try may
' fill beforehand) and answers from it.
' Start: mono servidores.exe --puerto 8090 --datos datos.json --clave-handoff <clave>
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Serves every route from one JSON document held under a lock and rewrites the file after each
''' change; Mercado Pago's real API needs an access token on every call, while here only the
''' promotion-calculation routes read the Authorization header.
''' </summary>
Public Module Servidor
    Private datos As JObject
    Private archivo As String
    Private claveHandoff As String = ""
    Private baseUrl As String

    Public Sub Main(args As String())
        Dim puerto = Arg(args, "--puerto", "")
        If puerto = "" Then
            Console.Error.WriteLine("Uso: servidores.exe --puerto N [--datos archivo.json] [--clave-handoff clave]")
            Environment.Exit(2)
        End If
        archivo = Arg(args, "--datos", "servidores-datos.json")
        claveHandoff = Arg(args, "--clave-handoff", "")
        datos = If(File.Exists(archivo), JObject.Parse(File.ReadAllText(archivo)), New JObject)
        baseUrl = $"http://127.0.0.1:{puerto}"
        Dim oyente As New HttpListener
        oyente.Prefixes.Add(baseUrl & "/")
        oyente.Start()
        Console.WriteLine($"Servidores de prueba en {baseUrl} (datos: {Path.GetFullPath(archivo)})")
        While True
            Dim ctx = oyente.GetContext()
            Try
                Atender(ctx)
            Catch ex As Exception
                Responder(ctx, 500, New JObject From {{"message", ex.Message}})
            End Try
        End While
    End Sub

    Private Function Arg(args As String(), nombre As String, defecto As String) As String
        Dim i = Array.IndexOf(args, nombre)
        Return If(i >= 0 AndAlso i + 1 < args.Length, args(i + 1), defecto)
    End Function

    Private Sub Atender(ctx As HttpListenerContext)
        Dim metodo = ctx.Request.HttpMethod
        Dim partes = ctx.Request.Url.AbsolutePath.Trim("/"c).Split("/"c)
        Dim cuerpo As JObject = Nothing
        If ctx.Request.HasEntityBody Then
            Using sr As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                Dim txt = sr.ReadToEnd()
                If txt.Trim <> "" Then cuerpo = JObject.Parse(txt)
            End Using
        End If
        Dim q = ctx.Request.QueryString
        Dim ruta = String.Join("/", partes.Select(Function(p, i) If(i > 0 AndAlso EsNumero(p), "{id}", p)))
        Dim id = partes.FirstOrDefault(Function(p) EsNumero(p))
        Dim r As Resultado
        SyncLock datos
            r = Rutear(metodo & " " & ruta, id, cuerpo, q, ctx.Request.Headers("Authorization"))
            If r.Guardar Then File.WriteAllText(archivo, datos.ToString(Formatting.Indented))
        End SyncLock
        Responder(ctx, r.Estado, r.Respuesta)
    End Sub

    Private Function EsNumero(s As String) As Boolean
        Return s <> "" AndAlso s.All(Function(c) Char.IsDigit(c))
    End Function

    Private Class Resultado
        Public Estado As Integer = 200
        Public Respuesta As JToken
        Public Guardar As Boolean
    End Class

    Private Function Ok(respuesta As JToken, Optional guardar As Boolean = False) As Resultado
        Return New Resultado With {.Respuesta = respuesta, .Guardar = guardar}
    End Function

    Private Function Falla(estado As Integer, mensaje As String) As Resultado
        Return New Resultado With {.Estado = estado, .Respuesta = New JObject From {{"message", mensaje}}}
    End Function

    Private Function Lista(nombre As String) As JArray
        If datos(nombre) Is Nothing Then datos(nombre) = New JArray
        Return CType(datos(nombre), JArray)
    End Function

    Private Function Buscar(nombre As String, campo As String, valor As String) As JObject
        Return Lista(nombre).OfType(Of JObject).FirstOrDefault(Function(o) String.Equals(CStr(o(campo)), valor, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Agrega el registro con el siguiente id de la colección (si no trae uno).</summary>
    Private Function Agregar(nombre As String, campoId As String, o As JObject) As JObject
        Dim l = Lista(nombre)
        If o(campoId) Is Nothing OrElse CStr(o(campoId)) = "" OrElse CStr(o(campoId)) = "0" Then
            o(campoId) = If(l.Count = 0, 1, l.Max(Function(x) CLng(x(campoId))) + 1)
        End If
        l.Add(o)
        Return o
    End Function

    Private Function Num(t As JToken) As Decimal
        Return If(t Is Nothing OrElse t.Type = JTokenType.Null, 0D, CDec(t))
    End Function

    Private Function Rutear(ruta As String, id As String, b As JObject, q As Specialized.NameValueCollection, autorizacion As String) As Resultado
        Select Case ruta
            ' ---------------- Web shop (Zalritix / SimpleCommerce) ----------------
            Case "GET zalritix/orders"
                Dim desde = If(q("from") Is Nothing, Date.MinValue, Date.Parse(q("from"), Globalization.CultureInfo.InvariantCulture))
                Dim hasta = If(q("to") Is Nothing, Date.MaxValue, Date.Parse(q("to"), Globalization.CultureInfo.InvariantCulture))
                Dim ords = Lista("orders").OfType(Of JObject).Where(
                    Function(o) (q("status") Is Nothing OrElse CStr(o("orderStatus")) = q("status")) AndAlso
                                (o("orderDate") Is Nothing OrElse (CDate(o("orderDate")) >= desde AndAlso CDate(o("orderDate")) <= hasta)))
                Return Ok(New JArray(ords))
            Case "POST zalritix/orders"
                Return Ok(Agregar("orders", "Id", b), True)
            Case "GET zalritix/orders/{id}"
                Dim o = Buscar("orders", "Id", id)
                Return If(o Is Nothing, Falla(404, $"No existe la orden {id}."), Ok(o))
            Case "PUT zalritix/orders/{id}/status"
                Dim o = Buscar("orders", "Id", id)
                If o Is Nothing Then Return Falla(404, $"No existe la orden {id}.")
                o("orderStatus") = b("status")
                If b("invoiceNumber") IsNot Nothing Then o("invoiceNumber") = b("invoiceNumber")
                Return Ok(o, True)
            Case "GET zalritix/orders/{id}/elvafen", "GET zalritix/orders/{id}/delicoins"
                Dim o = Buscar("orders", "Id", id)
                If o Is Nothing Then Return Falla(404, $"No existe la orden {id}.")
                Dim u As New JObject From {{"userId", o("CustomerId")}, {"delicoinUsados", Num(o("delicoinsUsados"))}}
                If ruta.EndsWith("elvafen") Then
                    u("elvaFenumados") = Num(o("delicoinsSumados"))
                    Return Ok(New JObject From {{"orderId", o("Id")}, {"elvafenUser", u}})
                End If
                u("delicoinSumados") = Num(o("delicoinsSumados"))
                Return Ok(New JObject From {{"orderId", o("Id")}, {"delicoinsUser", u}})
            Case "POST zalritix/users"
                Return Ok(Agregar("users", "Id", b), True)
            Case "GET zalritix/users/{id}"
                Dim u = Buscar("users", "Id", id)
                Return If(u Is Nothing, Falla(404, $"No existe el usuario {id}."), Ok(u))
            Case "POST zalritix/users/{id}/delicoins"
                Dim u = Buscar("users", "Id", id)
                If u Is Nothing Then Return Falla(404, $"No existe el usuario {id}.")
                u("delicoins") = Num(u("delicoins")) + Num(If(b("delicoins"), b("elvafen")))
                b("fecha") = DateTime.Now
                Lista("movimientosDelicoins").Add(b)
                Return Ok(u, True)
            Case "POST zalritix/cartrules"
                Dim regla = Buscar("cartRules", "code", CStr(b("code")))
                If regla IsNot Nothing Then regla.Replace(b) Else Lista("cartRules").Add(b)
                Return Ok(b, True)

            ' ---------------- Mercado Pago QR ----------------
            Case "POST mercadopago/orders"
                b("status") = "pending"
                b("date_created") = DateTime.Now
                Return Ok(Agregar("mpOrders", "id", b), True)
            Case "GET mercadopago/orders"
                Return Ok(New JArray(Lista("mpOrders").OfType(Of JObject).Where(Function(o) q("status") Is Nothing OrElse CStr(o("status")) = q("status"))))
            Case "GET mercadopago/orders/{id}"
                Dim o = Buscar("mpOrders", "id", id)
                Return If(o Is Nothing, Falla(404, $"No existe la orden {id}."), Ok(o))
            Case "POST mercadopago/orders/{id}/pay"
                ' What the customer's phone does when the QR is paid.
                Dim o = Buscar("mpOrders", "id", id)
                If o Is Nothing Then Return Falla(404, $"No existe la orden {id}.")
                If CStr(o("status")) <> "pending" Then Return Falla(409, $"La orden está {o("status")}.")
                o("status") = "approved"
                Return Ok(o, True)
            Case "POST mercadopago/orders/{id}/refund"
                Dim o = Buscar("mpOrders", "id", id)
                If o Is Nothing Then Return Falla(404, $"No existe la orden {id}.")
                If CStr(o("status")) <> "approved" Then Return Falla(409, $"Sólo se devuelve un pago aprobado (está {o("status")}).")
                o("status") = "refunded"
                o("refund_reason") = If(b Is Nothing, Nothing, b("reason"))
                Return Ok(o, True)

            ' ---------------- PagoTIC / PayPertic ----------------
            Case "POST paypertic/adhesiones"
                b("status") = "pending"
                Agregar("ppAdhesiones", "id", b)
                b("form_url") = $"{baseUrl}/paypertic/adhesiones/{b("id")}/form"
                Return Ok(b, True)
            Case "POST paypertic/pagos"
                Dim adh = Buscar("ppAdhesiones", "id", CStr(b("adhesion_id")))
                If adh Is Nothing Then Return Falla(422, "El pagador no tiene una adhesión a débito.")
                If Num(b("amount")) <= 0 Then Return Falla(422, "El importe debe ser mayor a cero.")
                b("status") = "approved"
                Return Ok(Agregar("ppPagos", "id", b), True)
            Case "POST paypertic/pagos/{id}/devolucion"
                Dim p = Buscar("ppPagos", "id", id)
                If p Is Nothing Then Return Falla(404, $"No existe el pago {id}.")
                If CStr(p("status")) <> "approved" Then Return Falla(409, $"El pago está {p("status")}.")
                p("status") = "refunded"
                Return Ok(p, True)

            ' ---------------- Tienda de Puntos ----------------
            Case "GET tiendapuntos/clientes"
                Dim c = Buscar("tpClientes", "Email", q("email"))
                Return If(c Is Nothing, Falla(404, $"No existe el cliente {q("email")}."), Ok(c))
            Case "POST tiendapuntos/clientes"
                b("Puntos") = Num(b("Puntos"))
                Return Ok(Agregar("tpClientes", "Id", b), True)
            Case "POST tiendapuntos/movimientos"
                Dim c = Buscar("tpClientes", "Email", CStr(b("email")))
                If c Is Nothing Then Return Falla(404, $"No existe el cliente {b("email")}.")
                ' One point per whole currency unit of the voucher.
                Dim puntos = Math.Floor(Math.Abs(Num(b("importe"))))
                If CStr(b("tipo")) = "RESTA" Then puntos = -puntos
                c("Puntos") = Num(c("Puntos")) + puntos
                b("puntos") = puntos
                Lista("tpMovimientos").Add(b)
                Return Ok(New JObject From {{"puntos", puntos}, {"saldo", c("Puntos")}}, True)

            ' ---------------- Photo web service ----------------
            Case "PUT fotos/{id}"
                Dim f = Buscar("fotos", "id", id)
                If f IsNot Nothing Then Lista("fotos").Remove(f)
                b("id") = CLng(id)
                Lista("fotos").Add(b)
                Return Ok(New JObject From {{"id", b("id")}}, True)
            Case "GET fotos/{id}"
                Dim f = Buscar("fotos", "id", id)
                Return If(f Is Nothing, Falla(404, $"No existe la foto {id}."), Ok(f))

            ' ---------------- Web ERP: promotions ----------------
            Case "POST web/api/auth/handoff/redeem-calculo"
                Dim carga = VerificarTicket(CStr(b("token")))
                If carga Is Nothing Then Return Falla(401, "Ticket inválido o vencido.")
                Dim token = Guid.NewGuid().ToString("N")
                Dim expira = DateTime.UtcNow.AddMinutes(30)
                Lista("tokens").Add(New JObject From {{"token", token}, {"expira", expira}})
                Return Ok(New JObject From {{"token", token}, {"expira", expira}}, True)
            Case "POST web/promociones"
                Dim promo = Buscar("promociones", "productoId", CStr(b("productoId")))
                If promo IsNot Nothing Then promo.Replace(b) Else Lista("promociones").Add(b)
                Return Ok(b, True)
            Case "POST web/api/escritorio/promociones/pedido", "POST web/api/escritorio/promociones/factura"
                Dim tk = Buscar("tokens", "token", If(autorizacion, "").Replace("Bearer ", ""))
                If tk Is Nothing OrElse CDate(tk("expira")) < DateTime.UtcNow Then Return Falla(401, "Sin autorización.")
                Return Ok(CalcularPromociones(b, ruta.EndsWith("pedido")))

            ' ---------------- ECOM ----------------
            Case "POST ecom/altas"
                b("estado") = "ENVIADA"
                Return Ok(Agregar("ecomAltas", "id", b), True)
            Case "PUT ecom/altas/{id}"
                Dim a = Buscar("ecomAltas", "id", id)
                If a Is Nothing Then Return Falla(404, $"No existe el alta {id}.")
                a("comprobante") = b("comprobante")
                Return Ok(a, True)

            ' ---------------- SMS / WhatsApp ----------------
            Case "POST sms/mensajes", "POST whatsapp/mensajes"
                If String.IsNullOrWhiteSpace(CStr(b("telefono"))) Then Return Falla(422, "Falta el teléfono.")
                b("canal") = ruta.Split(" "c)(1).Split("/"c)(0)
                b("fecha") = DateTime.Now
                Return Ok(Agregar("mensajes", "id", b), True)
        End Select
        Return Falla(404, "Ruta desconocida: " & ruta)
    End Function

    ''' <summary>Ticket = base64(carga JSON) + "." + base64(HMAC-SHA256 de la carga con la clave compartida).</summary>
    Private Function VerificarTicket(ticket As String) As JObject
        If claveHandoff = "" OrElse ticket Is Nothing OrElse Not ticket.Contains(".") Then Return Nothing
        Dim p = ticket.Split("."c)
        Using h As New HMACSHA256(Encoding.UTF8.GetBytes(claveHandoff))
            If Convert.ToBase64String(h.ComputeHash(Encoding.UTF8.GetBytes(p(0)))) <> p(1) Then Return Nothing
        End Using
        Dim carga = JObject.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(p(0))))
        If CDate(carga("vence")) < DateTime.UtcNow Then Return Nothing
        Return carga
    End Function

    ''' <summary>Applies the stored promotions ("promociones": productoId, porcentaje, promocionLineaId, descripcion) to the lines.</summary>
    Private Function CalcularPromociones(b As JObject, adicionalesAparte As Boolean) As JObject
        Dim lineas As New JArray, adicionales As New JArray, faltantes As New JArray
        For Each l As JObject In CType(b("lineas"), JArray)
            Dim promo = Buscar("promociones", "productoId", CStr(l("productoId")))
            Dim sal = CType(l.DeepClone(), JObject)
            Dim adic As New JObject
            If promo IsNot Nothing Then
                sal("esPromo") = True
                sal("promocionLineaId") = promo("promocionLineaId")
                sal("bonificacion") = Math.Round(Num(l("precio")) * Num(l("cantidad")) * Num(promo("porcentaje")) / 100, 2)
                sal("aviso") = If(promo("descripcion"), "")
                adic("porcentaje_promocion<dec>") = Num(promo("porcentaje")).ToString(Globalization.CultureInfo.InvariantCulture)
            End If
            If adicionalesAparte Then adicionales.Add(adic) Else sal("adicionales") = adic
            lineas.Add(sal)
        Next
        Dim r As New JObject From {{"lineas", lineas}, {"faltantes", faltantes}}
        If adicionalesAparte Then r("adicionales") = adicionales
        Return r
    End Function

    Private Sub Responder(ctx As HttpListenerContext, estado As Integer, cuerpo As JToken)
        Dim bytes = Encoding.UTF8.GetBytes(If(cuerpo Is Nothing, "{}", cuerpo.ToString(Formatting.None)))
        ctx.Response.StatusCode = estado
        ctx.Response.ContentType = "application/json; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub
End Module
