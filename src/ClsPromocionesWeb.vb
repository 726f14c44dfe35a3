' Lets the desktop order and quick-sale screens ask the web server to calculate automatic
' promotions instead of calculating them locally. CalcularPedido and CalcularFactura turn
' LineaBase items into a JSON body. Calcular then checks the client and the web address, gets a
' bearer token through ObtenerToken, sends the body through Post and maps the reply into a
' Resultado. Network and parse errors end up in Resultado.Mensaje rather than being thrown. The
' mode flag and the token live in shared fields, each tied to the session's database name, so
' switching database forces a fresh read. Option Compare Text makes every = and <> between strings
' here case-insensitive.
Option Compare Text

Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Globalization
Imports Newtonsoft.Json.Linq
Imports MySql.Data.MySqlClient
Imports modEntities
Imports modEntities.ClsEnumerados
Imports modWeb.ClsHandoffWeb

''' <summary>
''' Promociones calculadas por la web (mismo motor que el pedido web).
''' Usado por la Venta Ágil y el Pedido; cada uno vuelca el resultado a su grilla.
''' Parámetro "PROMOCIONES CALCULAR EN LA WEB": "1" = la web calcula; "0"/vacío = cálculo local.
''' Si la web tarda o falla, se avisa y se sigue con el cálculo local.
''' </summary>
Public Class ClsPromocionesWeb

    ''' <summary>
    ''' Read with "0" as the fallback; only the trimmed value "1" turns on the web calculation.
    ''' </summary>
    Public Const PARAM_CALCULAR_EN_LA_WEB As String = "PROMOCIONES CALCULAR EN LA WEB"
    ''' <summary>
    ''' Applies to each Post as both the connect/response timeout and the read/write timeout;
    ''' DescribirError shows it as 5000 \ 1000 = 5 seconds.
    ''' </summary>
    Private Const TIMEOUT_MS As Integer = 5000

    ''' <summary>
    ''' One token shared by all calls in the process; it is reused only while _tokenClave matches
    ''' and more than 60 seconds remain before _tokenVence.
    ''' </summary>
    Private Shared _token As String
    Private Shared _tokenVence As DateTime = DateTime.MinValue
    ''' <summary>
    ''' The token's scope, "url|database|user entity id|branch id", built in ObtenerToken.
    ''' </summary>
    Private Shared _tokenClave As String
    ''' <summary>
    ''' Nothing until first read; it is valid only for the database named in _calcularEnLaWebBase.
    ''' </summary>
    Private Shared _calcularEnLaWeb As Boolean?
    Private Shared _calcularEnLaWebBase As String

    ' Modo de calcular: cacheado por base (al cambiar de base se vuelve a consultar).
    Public Shared ReadOnly Property CalcularEnLaWeb As Boolean
        Get
            ' The database name of the session connection decides whether the cached flag still
            ' applies.
            Dim conexion As String = modEntities.ClsVariablesSesion.Instancia.getConn.Database
            If Not _calcularEnLaWeb.HasValue OrElse _calcularEnLaWebBase <> conexion Then
                Dim valor = modEntities.parametro.GetValor(PARAM_CALCULAR_EN_LA_WEB, "0", "1 = el Pedido y la Venta Ágil le piden a la web el cálculo de las promociones automáticas (para aplicar también las promociones nuevas, iguales que en la web). 0 = el cálculo de siempre del escritorio.", modEntities.ClsEnumerados.Acceso.VENTA, "VENTA").Trim
                _calcularEnLaWeb = (valor = "1")
                _calcularEnLaWebBase = conexion
            End If
            Return _calcularEnLaWeb.Value
        End Get
    End Property

#Region "Líneas y resultado"

    ''' <summary>
    ''' One line of the web reply. Fields missing or null in the JSON become 0, False or "" (see
    ''' Calcular).
    ''' </summary>
    Public Class LineaCalculada
        Public Property Clave As String = ""
        Public Property EsPromo As Boolean
        Public Property EsRegalo As Boolean
        Public Property ProductoId As Integer
        Public Property Descripcion As String = ""
        Public Property Cantidad As Decimal
        Public Property Precio As Decimal
        Public Property Iva As Decimal
        Public Property Bonificacion As Decimal
        Public Property PromocionLineaId As Integer
        Public Property DepositoId As Integer
        ''' <summary>
        ''' Non-empty warnings are gathered by Resultado.Avisos.
        ''' </summary>
        Public Property Aviso As String = ""
        ''' <summary>
        ''' Names may carry the "&lt;dec&gt;" marker, and numbers are stored as invariant-culture
        ''' text; PonerAdicionalesDePromo relies on both.
        ''' </summary>
        Public Property Adicionales As New Dictionary(Of String, String)
    End Class

    ''' <summary>Línea básica de la venta (datos que salen del escritorio) que se manda al calculador.</summary>
    Public Class LineaBase
        ''' <summary>
        ''' Sent as "clave" in each JSON line; each reply line also brings a "clave", read into
        ''' LineaCalculada.Clave.
        ''' </summary>
        Public Property Clave As String = ""
        Public Property ProductoId As Integer
        Public Property Descripcion As String = ""
        Public Property Cantidad As Decimal
        Public Property Precio As Decimal
        Public Property Iva As Decimal
        Public Property Bonificacion As Decimal
        ''' <summary>Depósito de donde sale el productito (solo en el cálculo de la factura lo usa).</summary>
        Public Property DepositoId As Integer
    End Class

    ''' <summary>
    ''' Ok becomes True only after the whole reply is read. On failure Mensaje says why, and Lineas
    ''' may hold the lines read before the error.
    ''' </summary>
    Public Class Resultado
        Public Property Ok As Boolean
        Public Property Mensaje As String = ""
        Public Property Lineas As New List(Of LineaCalculada)
        Public Property Faltantes As New List(Of String)
        ''' <summary>Milisegundos: tardó en conseguir el token.</summary>
        Public Property MsCanje As Long
        ''' <summary>Milisegundos: tardó el cálculo en la web.</summary>
        Public Property MsCalculo As Long
        ''' <summary>
        ''' For example, 120 ms for the token plus 340 ms for the calculation gives 460. A cached
        ''' token makes MsCanje close to 0.
        ''' </summary>
        Public ReadOnly Property MsTotal As Long
            Get
                Return MsCanje + MsCalculo
            End Get
        End Property
        ''' <summary>Avisos únicos de lo que la web dejó afuera para mostrar.</summary>
        Public ReadOnly Property Avisos As List(Of String)
            Get
                ' Distinct uses ordinal string equality, so "Sin stock" and "sin stock" both stay.
                ' Option Compare Text only affects the <> "" test.
                Return Lineas.Where(Function(l) l.Aviso <> "").Select(Function(l) l.Aviso).Distinct.ToList
            End Get
        End Property
    End Class

#End Region

#Region "Calcular en la web"

    ''' <summary>Calcula las promociones en la web a partir de la preventa del pedido (líneas descriptas, sin IDs de venta).</summary>
    Public Shared Function CalcularPedido(clienteSucursalId As Integer, observaciones As String, pedidoId As Integer, lineas As List(Of LineaBase)) As Resultado
        Dim cuerpo As New JObject()
        cuerpo.Add("clienteSucursalId", clienteSucursalId)
        cuerpo.Add("observaciones", If(observaciones, ""))
        cuerpo.Add("lineas", LineasJson(lineas, False))
        ' The key is added only for an existing order; a new order (id 0) sends no pedidoId.
        If pedidoId > 0 Then
            cuerpo("pedidoId") = pedidoId
        End If
        ' Order replies carry the extra values in a separate top-level "adicionales" array matched
        ' to "lineas" by position.
        Return Calcular("/api/escritorio/promociones/pedido", cuerpo, clienteSucursalId, adicionalesAparte:=True)
    End Function

    ''' <summary>Calcula las promociones en la web para la factura (líneas del escritorio + formas de pago).</summary>
    Public Shared Function CalcularFactura(clienteSucursalId As Integer, lineas As List(Of LineaBase), formasPagoIds As IEnumerable(Of Integer)) As Resultado
        Dim formas As New JArray()
        ' Ids of zero or below are dropped and repeats removed, so {3, 0, 3, -1, 5} sends [3, 5].
        For Each id In formasPagoIds.Where(Function(x) x > 0).Distinct
            formas.Add(id)
        Next
        Dim cuerpo As New JObject()
        cuerpo.Add("clienteSucursalId", clienteSucursalId)
        cuerpo.Add("lineas", LineasJson(lineas, True))
        cuerpo.Add("formasPagoIds", formas)
        Return Calcular("/api/escritorio/promociones/factura", cuerpo, clienteSucursalId, adicionalesAparte:=False)
    End Function

    Private Shared Function LineasJson(lineas As List(Of LineaBase), conDeposito As Boolean) As JArray
        Dim arr As New JArray()
        For Each l In lineas
            Dim obj As New JObject()
            obj.Add("clave", l.Clave)
            obj.Add("productoId", l.ProductoId)
            obj.Add("descripcion", If(l.Descripcion, ""))
            obj.Add("cantidad", l.Cantidad)
            obj.Add("precio", l.Precio)
            obj.Add("iva", l.Iva)
            obj.Add("bonificacion", l.Bonificacion)
            ' Only invoice lines with a positive depot send depositId; order lines never do.
            If conDeposito AndAlso l.DepositoId > 0 Then
                obj("depositoId") = l.DepositoId
            End If
            arr.Add(obj)
        Next
        Return arr
    End Function

    Private Shared Function Calcular(ruta As String, cuerpo As JObject, clienteSucursalId As Integer, adicionalesAparte As Boolean) As Resultado
        Dim res As New Resultado()
        Try
            ' These checks return before any network call, leaving Ok False with a readable
            ' message.
            If clienteSucursalId <= 0 Then
                res.Mensaje = "Falta el cliente."
                Return res
            End If
            Dim urlWeb = LeerUrlWeb()
            If urlWeb = "" Then
                res.Mensaje = "Falta configurar la dirección de la web (parámetro URL ERP WEB)."
                Return res
            End If
            Dim reloj As Stopwatch = Stopwatch.StartNew()
            ' A failed token exchange throws a WebException here, which skips the calculation and
            ' lands in the WebException handler below.
            Dim token = ObtenerToken(urlWeb)
            res.MsCanje = reloj.ElapsedMilliseconds
            reloj.Restart()
            Dim respuesta = Post(urlWeb & ruta, cuerpo.ToString(), token)
            res.MsCalculo = reloj.ElapsedMilliseconds
            Dim json = JObject.Parse(respuesta)
            ' A reply with no "lineas" array fails on the next lines and ends in the general
            ' catch, so Ok stays False.
            Dim arrLineas = CType(json("lineas"), JArray)
            Dim arrAdic = TryCast(json("adicionales"), JArray)
            For idx = 0 To arrLineas.Count - 1
                Dim item = arrLineas(idx)
                ' Value(Of T?) with GetValueOrDefault turns absent or null fields into 0 or False,
                ' and If(..., "") does the same for text.
                Dim calc As New LineaCalculada() With {.Clave = If(item.Value(Of String)("clave"), ""), .EsPromo = item.Value(Of Boolean?)("esPromo").GetValueOrDefault(), .EsRegalo = item.Value(Of Boolean?)("esRegalo").GetValueOrDefault(), .ProductoId = item.Value(Of Integer?)("productoId").GetValueOrDefault(), .Descripcion = If(item.Value(Of String)("descripcion"), ""), .Cantidad = item.Value(Of Decimal?)("cantidad").GetValueOrDefault(), .Precio = item.Value(Of Decimal?)("precio").GetValueOrDefault(), .Iva = item.Value(Of Decimal?)("iva").GetValueOrDefault(), .Bonificacion = item.Value(Of Decimal?)("bonificacion").GetValueOrDefault(), .PromocionLineaId = item.Value(Of Integer?)("promocionLineaId").GetValueOrDefault(), .DepositoId = item.Value(Of Integer?)("depositoId").GetValueOrDefault(), .Aviso = If(item.Value(Of String)("aviso"), "")}
                ' Los adicionales de la promo vienen aparte (pedido) o juntos en cada línea (factura).
                Dim adic As JObject = Nothing
                ' The separate array is read by the same index as the line. A shorter array, or an
                ' entry that is not an object, leaves the line without extras.
                If adicionalesAparte Then
                    If arrAdic IsNot Nothing AndAlso idx < arrAdic.Count Then adic = TryCast(arrAdic(idx), JObject)
                Else
                    adic = TryCast(item("adicionales"), JObject)
                End If
                If adic IsNot Nothing Then
                    For Each p In adic.Properties
                        ' Numbers are written with the invariant culture, so 1.5 becomes "1.5"
                        ' even under a comma-decimal locale, which matches the invariant parse in
                        ' PonerAdicionalesDePromo. Other tokens use JToken.ToString, which gives a
                        ' string value's text without quotes.
                        If p.Value.Type = JTokenType.Float OrElse p.Value.Type = JTokenType.Integer Then
                            calc.Adicionales(p.Name) = CType(p.Value, JValue).ToString(CultureInfo.InvariantCulture)
                        Else
                            calc.Adicionales(p.Name) = p.Value.ToString()
                        End If
                    Next
                End If
                res.Lineas.Add(calc)
            Next
            ' "faltantes" is optional; without it the list stays empty.
            Dim arrFaltan = TryCast(json("faltantes"), JArray)
            If arrFaltan IsNot Nothing Then
                For Each f In arrFaltan
                    res.Faltantes.Add(f.ToString())
                Next
            End If
            res.Ok = True
        Catch wex As WebException
            res.Mensaje = DescribirError(wex)
        Catch ex As Exception
            res.Mensaje = "No se pudieron calcular las promociones en la web: " & ex.Message
        End Try
        Return res
    End Function

#End Region

#Region "Adicionales"

    ''' <summary>
    ''' Pone los adicionales de una línea a partir de lo que devuelve la web,
    ''' como hacen el pedido y la venta ágil: sin &lt;dec&gt;, vale; con &lt;dec&gt;, el número;
    ''' y si la promo no los trajo, pone los obligatorios vacíos (porcentaje_promocion
    ''' y producto_id en 0, y regalo en "" si la línea trajo regalo).
    ''' </summary>
    Public Shared Sub PonerAdicionalesDePromo(setAdicional As Action(Of String, Object), getAdicional As Func(Of String, String), adicionales As Dictionary(Of String, String))
        ' The set ignores case, so a "Regalo" entry counts as "regalo" for the required-value
        ' checks below.
        Dim presentes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each kp In adicionales
            ' "porcentaje_promocion<dec>" becomes the name "porcentaje_promocion" with its value
            ' parsed as a decimal, while "regalo" is passed on as text.
            Dim nombre = kp.Key.Replace("<dec>", "").Trim()
            presentes.Add(nombre)
            If kp.Key.Contains("<dec>") Then
                Dim d As Decimal
                ' With NumberStyles.Any and the invariant culture, "12.5" gives 12.5. A value that
                ' does not parse sets nothing, but its name still counts as present, so the reset
                ' below is skipped.
                If Decimal.TryParse(kp.Value, NumberStyles.Any, CultureInfo.InvariantCulture, d) Then
                    setAdicional(nombre, d)
                End If
            Else
                setAdicional(nombre, kp.Value)
            End If
        Next
        ' Los obligatorios: si la promo no los trajo, quedan vacíos.
        If Not presentes.Contains("porcentaje_promocion") Then
            ' The line is reset only when it already holds something. A current "10" becomes 0,
            ' while an empty or Nothing value (Nothing equals "" in VB string comparison) is left
            ' alone.
            If getAdicional("porcentaje_promocion") <> "" Then setAdicional("porcentaje_promocion", CDec(0))
        End If
        If Not presentes.Contains("producto_id") Then
            If getAdicional("producto_id") <> "" Then setAdicional("producto_id", CDec(0))
        End If
        If Not presentes.Contains("regalo") Then
            ' The gift is cleared to "" rather than 0 because it is text.
            If getAdicional("regalo") <> "" Then setAdicional("regalo", "")
        End If
    End Sub

#End Region

#Region "Promociones automáticas"

    ''' <summary>De los ids de promoción lineal dados, los que son automáticos (adicional automatica=1 o combo_bonificacion=1).</summary>
    Public Shared Function PromocionesAutomaticas(ids As IEnumerable(Of Integer)) As HashSet(Of Integer)
        Dim resultado As New HashSet(Of Integer)
        ' Non-positive ids and repeats are removed; with none left, no query runs.
        Dim lista = ids.Where(Function(x) x > 0).Distinct.ToList
        If lista.Count = 0 Then Return resultado
        Dim vs = ClsVariablesSesion.Instancia
        Using cmd = New MySqlCommand()
            cmd.Connection = vs.getConn
            ' Using the session transaction lets the query see rows written earlier in the same
            ' transaction.
            cmd.Transaction = vs.getTrn
            ' Wrapping adicionales in commas makes each setting match only as a whole item.
            ' "x=2,automatica=1" becomes ",x=2,automatica=1,", which matches, while
            ' "automatica=10" does not match.
            cmd.CommandText = "SELECT id FROM promocion_linea WHERE id IN (" & String.Join(",", lista) & ") AND (CONCAT(',', COALESCE(adicionales,''), ',') LIKE '%,automatica=1,%' OR CONCAT(',', COALESCE(adicionales,''), ',') LIKE '%,combo_bonificacion=1,%')"
            Using dr = cmd.ExecuteReader
                While dr.Read
                    resultado.Add(CInt(dr(0)))
                End While
            End Using
        End Using
        Return resultado
    End Function

#End Region

#Region "Datos del cliente"

    ''' <summary>El primer comercio del cliente (primero no dado de baja), o 0 si no tiene.</summary>
    Public Shared Function PrimerComercioDelCliente(clienteId As Integer) As Integer
        If clienteId <= 0 Then Return 0
        Dim vs = ClsVariablesSesion.Instancia
        Using cmd = New MySqlCommand()
            cmd.Connection = vs.getConn
            cmd.Transaction = vs.getTrn
            ' (baja IS NOT NULL) sorts as 0 for active rows and 1 for rows with baja set, so the
            ' lowest-id active row wins. A client whose rows all have baja set still gets its
            ' lowest id.
            cmd.CommandText = "SELECT id FROM cliente_sucursal WHERE cliente_id = ?c ORDER BY (baja IS NOT NULL), id LIMIT 1"
            cmd.Parameters.AddWithValue("?c", clienteId)
            Try
                Dim valor = cmd.ExecuteScalar
                Return If(valor Is Nothing OrElse IsDBNull(valor), 0, CInt(valor))
            Catch mex As MySqlException
                cmd.CommandText = "SELECT id FROM cliente_sucursal WHERE cliente_id = ?c ORDER BY id LIMIT 1"
                Dim valor = cmd.ExecuteScalar
                Return If(valor Is Nothing OrElse IsDBNull(valor), 0, CInt(valor))
            End Try
        End Using
    End Function

#End Region

#Region "Internos: parámetro, token y llamada"

    Private Shared Function LeerUrlWeb() As String
        ' Returns "" when the parameter is missing or blank.
        Dim param = parametro.ObtenerParametro("URL ERP WEB", 0)
        If param Is Nothing OrElse String.IsNullOrWhiteSpace(param.valor) Then Return ""
        ' Trailing slashes are removed so that appending a route that starts with "/" yields a
        ' single slash.
        Return param.valor.Trim().TrimEnd("/"c)
    End Function

    Private Shared Function ObtenerToken(urlWeb As String) As String
        Dim vs = ClsVariablesSesion.Instancia
        ' The key changes with the URL, database, user or branch, and each change forces a new
        ' exchange. A session without a branch uses 0.
        Dim clave = urlWeb & "|" & vs.getConn.Database & "|" & CStr(vs.Usuario.entidad_id) & "|" & CStr(If(vs.Sucursal Is Nothing, 0, vs.Sucursal.id))
        ' If "expira" is time T, the cached token is reused only until T minus 60 seconds, so it
        ' does not expire mid-request.
        If _token IsNot Nothing AndAlso _tokenClave = clave AndAlso DateTime.UtcNow < _tokenVence.AddSeconds(-60) Then
            Return _token
        End If
        ' The ticket is created once, and the same body is re-sent on each retry.
        Dim ticket = modWeb.ClsHandoffWeb.AcunarTicket("CALCULO-PROMOS")
        Dim pedidoCanje As New JObject()
        pedidoCanje.Add("token", ticket)
        Dim cuerpoCanje = pedidoCanje.ToString()
        Dim raw As String = Nothing
        ' At most three posts. Only a 401 on attempts 1 or 2 is retried, after a 400 ms pause. Any
        ' other error, or a 401 on attempt 3, propagates to Calcular.
        For intento = 1 To 3
            Try
                raw = Post(urlWeb & "/api/auth/handoff/redeem-calculo", cuerpoCanje, Nothing)
                Exit For
            Catch wex As WebException When intento < 3 AndAlso EsNoAutorizado(wex)
                ' The failed response is closed before retrying so its connection is released.
                wex.Response.Close()
                Threading.Thread.Sleep(400)
            End Try
        Next
        Dim sesion = JObject.Parse(raw)
        _token = sesion.Value(Of String)("token")
        ' Converted to UTC so it can be compared with DateTime.UtcNow above. The shared fields
        ' change only after the reply has parsed.
        _tokenVence = sesion.Value(Of DateTime)("expira").ToUniversalTime()
        _tokenClave = clave
        Return _token
    End Function

    Private Shared Function Post(url As String, cuerpoJson As String, token As String) As String
        ' The Or adds TLS 1.2 to the protocols already enabled without removing any. This is a
        ' process-wide setting.
        ServicePointManager.SecurityProtocol = ServicePointManager.SecurityProtocol Or SecurityProtocolType.Tls12
        Dim req = CType(WebRequest.Create(url), HttpWebRequest)
        req.Method = "POST"
        req.ContentType = "application/json; charset=utf-8"
        req.Accept = "application/json"
        req.Timeout = TIMEOUT_MS
        req.ReadWriteTimeout = TIMEOUT_MS
        ' Every request, including the token exchange, names the current database in this header.
        req.Headers("X-Base-Datos") = modEntities.ClsVariablesSesion.Instancia.getConn.Database
        ' Only the token exchange passes Nothing and goes without an Authorization header.
        If token IsNot Nothing Then
            req.Headers("Authorization") = "Bearer " & token
        End If
        Dim bytes = Encoding.UTF8.GetBytes(cuerpoJson)
        ' The length counts UTF-8 bytes, not characters, so "ñ" counts as 2.
        req.ContentLength = bytes.Length
        Using st = req.GetRequestStream()
            st.Write(bytes, 0, bytes.Length)
        End Using
        ' GetResponse throws a WebException for non-success statuses, which is how HTTP errors
        ' reach EsNoAutorizado and DescribirError.
        Using res = CType(req.GetResponse(), HttpWebResponse)
            Using sr = New StreamReader(res.GetResponseStream(), Encoding.UTF8)
                Return sr.ReadToEnd()
            End Using
        End Using
    End Function

    Private Shared Function EsNoAutorizado(ex As WebException) As Boolean
        ' Failures with no HTTP response, such as timeouts, are never treated as 401.
        Dim respuesta = TryCast(ex.Response, HttpWebResponse)
        Return respuesta IsNot Nothing AndAlso respuesta.StatusCode = HttpStatusCode.Unauthorized
    End Function

    Private Shared Function DescribirError(ex As WebException) As String
        If ex.Status = WebExceptionStatus.Timeout Then
            Return "La web no respondió a tiempo (" & TIMEOUT_MS \ 1000 & " s)."
        End If
        Dim respuesta = TryCast(ex.Response, HttpWebResponse)
        ' With no HTTP response, for example when the host cannot be reached, only the exception
        ' message is available.
        If respuesta Is Nothing Then
            Return "No se pudo conectar con la web: " & ex.Message
        End If
        Dim detalle = ""
        ' A failure while reading the error body is ignored, and the message is built from the
        ' status alone.
        Try
            Using sr = New StreamReader(respuesta.GetResponseStream())
                detalle = sr.ReadToEnd()
            End Using
        Catch
        End Try
        ' The body is cut to 300 characters so the message stays short.
        If detalle.Length > 300 Then detalle = detalle.Substring(0, 300)
        ' Produces, for example, "La web respondió 500 Internal Server Error: " followed by the
        ' start of the body.
        Return "La web respondió " & CInt(respuesta.StatusCode) & " " & respuesta.StatusDescription & If(detalle <> "", ": " & detalle, "")
    End Function

#End Region

End Class
