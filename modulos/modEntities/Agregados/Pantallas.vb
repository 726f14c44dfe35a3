Imports MySql.Data.MySqlClient

' Miembros que usan las pantallas de facturas, prefacturas, presupuestos, gift cards, comisiones y retenciones.

Partial Public Class cuenta
    ''' <summary>La cuenta raíz del árbol de cuentas (la que no tiene madre).</summary>
    Public ReadOnly Property getRoot As cuenta
        Get
            Return Cache(Function()
                             Dim c As cuenta = Me
                             Dim vistos As New List(Of Integer) From {id}
                             While c.madre_id > 0 AndAlso Not vistos.Contains(c.madre_id)
                                 Dim madre As New cuenta
                                 If Not madre.Fill(c.madre_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva) Then Exit While
                                 vistos.Add(madre.id)
                                 c = madre
                             End While
                             Return c
                         End Function)
        End Get
    End Property

    ''' <summary>La cuenta de ingreso (columna ingreso).</summary>
    Public ReadOnly Property vCuentaIngreso As cuenta
        Get
            Return Cache(Function() CuentaPorId(ingreso))
        End Get
    End Property

    ''' <summary>La cuenta a cobrar (columna acobrar).</summary>
    Public ReadOnly Property vCuentaACobrar As cuenta
        Get
            Return Cache(Function() CuentaPorId(acobrar))
        End Get
    End Property

    Private Shared Function CuentaPorId(cuenta_id As Integer) As cuenta
        Dim c As New cuenta
        If cuenta_id > 0 Then c.Fill(cuenta_id, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva)
        Return c
    End Function

End Class

Partial Public Class rubro
    ''' <summary>El nombre del rubro precedido por los de sus padres, desde la raíz ("A / B / C").</summary>
    Public ReadOnly Property v_NombreRubrosPadres As String
        Get
            Return String.Join(" / ", RubrosPadres.Select(Function(r) r.descripcion).Reverse.Concat({descripcion}))
        End Get
    End Property
End Class

Partial Public Class promocion
End Class

Partial Public Class comision
    ''' <summary>El valor de la comisión: el porcentaje ("5%") o el importe fijo.</summary>
    Public ReadOnly Property v_TipoValor As String
        Get
            If porcentaje > 0 Then Return porcentaje & "%"
            If fijo > 0 Then Return String.Format("{0:C2}", fijo)
            Return ""
        End Get
    End Property

    ''' <summary>"nombre (valor)".</summary>
    Public ReadOnly Property vNombreTipoValor As String
        Get
            Return nombre & " (" & v_TipoValor & ")"
        End Get
    End Property
End Class

Partial Public Class producto_lote
End Class

Partial Public Class factura
    Public Property lst_FacturaCaracteristica As List(Of factura_caracteristica)
        Get
            Return RefList(Of factura_caracteristica)("factura_id")
        End Get
        Set(value As List(Of factura_caracteristica))
            SetCache(value)
        End Set
    End Property
End Class

Partial Public Class factura_caracteristica
    Public Property Caracteristica As caracteristica
        Get
            Return Ref(Of caracteristica)(NameOf(caracteristica_id))
        End Get
        Set(value As caracteristica)
            SetRef(NameOf(caracteristica_id), value)
        End Set
    End Property
End Class

Partial Public Class prefactura_linea
    <TablaDB.NoColumna>
    Public Property vFacturaAnticipoIdAdic As Integer
        Get
            Return CInt(Val(getAdicional("factura_anticipo_id")))
        End Get
        Set(value As Integer)
            setAdicional("factura_anticipo_id", value)
        End Set
    End Property

    ''' <summary>Si la línea aplica un anticipo (seña) ya cobrado en otra factura.</summary>
    Public ReadOnly Property vEsAnticipoUtilizado As Boolean
        Get
            Return vFacturaAnticipoIdAdic > 0
        End Get
    End Property
End Class

Partial Public Class prefactura
    Public Shadows Function Clone() As prefactura
        Return DirectCast(MyBase.Clone, prefactura)
    End Function
End Class

Partial Public Class presupuesto
    Public Shadows Function Clone() As presupuesto
        Return DirectCast(MyBase.Clone, presupuesto)
    End Function
End Class

Partial Public Class producto
    ''' <summary>
    ''' La cantidad por bulto del producto: el valor de la primera de sus propiedades en stock cuyo nombre está en el
    ''' parámetro "PROPIEDAD BULTO"; 0 si no tiene.
    ''' </summary>
    Public ReadOnly Property vPropiedadProductoBultoValor As Decimal
        Get
            Return Cache(Function()
                             Dim nombres = parametro.GetValor("PROPIEDAD BULTO", "m2 por CAJA,UNIDAD POR CAJA", "Indicar, separadas por coma, los nombres de las propiedades que permiten indicar la cantidad unitaria por cada bulto. Ej: m2 por CAJA,Metros por Rollo, etc.")
                             Using cmd = Comando("SELECT pps.valor FROM propiedad_producto_stk pps JOIN producto_stk ps ON ps.id = pps.producto_stk_id " &
                                                 "JOIN propiedad p ON p.id = pps.propiedad_id WHERE ps.producto_id = @p0 AND FIND_IN_SET(LOWER(p.nombre), LOWER(@p1)) > 0 ORDER BY pps.id LIMIT 1",
                                                 ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {id, nombres})
                                 Return CDec(Val(Convert.ToString(cmd.ExecuteScalar)))
                             End Using
                         End Function)
        End Get
    End Property
End Class

Partial Public Class propiedad
    ''' <summary>Dónde se muestra la propiedad; vacía = en las observaciones de la factura.</summary>
    Public Property visibilidad As String
End Class

Partial Public Class localidad
    Public Property Provincia As provincia
        Get
            Return Ref(Of provincia)(NameOf(provincia_id))
        End Get
        Set(value As provincia)
            SetRef(NameOf(provincia_id), value)
        End Set
    End Property
End Class

Partial Public Class orden
    Public ReadOnly Property vAnulada As Boolean
        Get
            Return v_Estado = "ANULADA"
        End Get
    End Property
End Class

Partial Public Class impuesto
    Public Property descripcion As String
End Class

Partial Public Class cliente_categoria
    Public ReadOnly Property vNombreCompleto As String
        Get
            Return categoria
        End Get
    End Property
End Class

Partial Public Class salutacion
    Public Property activo As Boolean = True
End Class

Partial Public Class ClsEnumerados
    ''' <summary>Los depósitos asignados a usuarios (deposito_entidad de las entidades que son usuarios).</summary>
    Public Property lstDepositoUsuario As List(Of deposito_entidad)
        Get
            Return Lista(Of deposito_entidad)("lstDepositoUsuario", "entidad_id IN (SELECT id FROM usuario) ORDER BY id")
        End Get
        Set(value As List(Of deposito_entidad))
            _listas.Remove("lstDepositoUsuario")
            If value IsNot Nothing Then _listas("lstDepositoUsuario") = value
        End Set
    End Property
End Class

Partial Public Class parametro
    ''' <summary>
    ''' El rango inicial de una búsqueda: desde hoy menos los días del parámetro "BUSQUEDA INICIAL &lt;pantalla&gt;"
    ''' (por defecto <paramref name="diasDefecto"/>) hasta hoy.
    ''' </summary>
    Public Shared Sub GetBusquedaInicialDesdeHasta(ByRef desde As Date, ByRef hasta As Date, pantalla As String, diasDefecto As Integer)
        Dim dias = CInt(Val(GetValor("BUSQUEDA INICIAL " & pantalla.ToUpper, diasDefecto.ToString, "Días hacia atrás con que empieza la búsqueda de " & pantalla & ".")))
        hasta = ClsVariablesSesion.Instancia.FechaHoy
        desde = hasta.AddDays(-dias)
    End Sub
End Class

Partial Public Class sucursal
    ''' <summary>Llena el combo con las sucursales de la empresa de la sesión, con "(Todas)" (id 0) primero si se pide, y deja elegida la actual.</summary>
    Public Shared Sub SetComboBox(cbx As ComboBox, soloActivas As Boolean, agregarTodas As Boolean, soloDeLaSucursal As Boolean)
        Dim ses = ClsVariablesSesion.Instancia
        Dim lst = ClsEnumerados.Instancia.lst_Sucursal.Where(Function(s) s.empresa_id = ses.Empresa.id AndAlso (Not soloActivas OrElse s.activo) AndAlso (Not soloDeLaSucursal OrElse s.id = ses.Sucursal.id)).ToList
        If agregarTodas Then lst.Insert(0, New sucursal With {.nombre = "(Todas)"})
        cbx.DataSource = Nothing
        cbx.DisplayMember = "nombre"
        cbx.ValueMember = "id"
        cbx.DataSource = lst
        cbx.SelectedValue = ses.Sucursal.id
    End Sub
End Class

Partial Public Class log_acceso
    Public Property usuario_id As Integer
    Public Property fechahora As Date
    Public Property tipo As String
    Public Property formulario As String
    Public Property parametro As String

    ''' <summary>Registra que el usuario de la sesión abrió el formulario (o la autorización o el parámetro).</summary>
    Public Sub LoguearFormularioAutorizacionParametro(tipo As String, frm As Form, parametro As String)
        Dim ses = ClsVariablesSesion.Instancia
        Me.tipo = tipo
        formulario = If(frm Is Nothing, "", frm.Name)
        Me.parametro = If(parametro, "")
        usuario_id = ses.Usuario.id
        fechahora = ses.FechaHora
        Insert(ses.getConn, ses.getTrnActiva)
    End Sub
End Class

''' <summary>Restricción de un rol: cuántos días hacia atrás puede consultar.</summary>
Partial Public Class rol_restriccion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property rol_id As Integer
    Public Property dias_consulta As Integer

    ''' <summary>
    ''' Si el usuario de la sesión puede consultar desde la fecha: con varias restricciones vale la más amplia; sin
    ''' restricción (o superusuario) puede siempre. Si no puede, lo avisa.
    ''' </summary>
    Public Shared Function ValidarFechaConsulta(desde As Date) As Boolean
        Dim ses = ClsVariablesSesion.Instancia
        If ses.Usuario.superusuario Then Return True
        Dim roles = ses.Usuario.lst_UsuarioRol.Select(Function(ur) ur.rol_id).ToList
        Dim lst = FillListAll(Of rol_restriccion)(ses.getConn).Where(Function(r) roles.Contains(r.rol_id)).ToList
        If lst.Count = 0 OrElse lst.Exists(Function(r) r.dias_consulta <= 0) Then Return True
        Dim limite = ses.FechaHoy.AddDays(-lst.Max(Function(r) r.dias_consulta))
        If desde.Date >= limite Then Return True
        MessageBox.Show("Su rol no permite consultar antes del " & limite.ToShortDateString & ".", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function
End Class

Partial Public Class ClsGiftCard
    Private Const TIPO_FORMA_PAGO As String = "GIFT CARD"

    ''' <summary>
    ''' Las gift cards emitidas entre las fechas, con el código (parte), el estado ("" = todos) y, si se pide, solo las que
    ''' tienen saldo; con lo usado, quién la compró, el comprobante y la sucursal.
    ''' </summary>
    Public Shared Function Buscar(desde As Date, hasta As Date, codigo As String, estado As String, soloConSaldo As Boolean) As DataTable
        Dim sql = "SELECT g.id, g.codigo, g.fechahora, g.importe_inicial, g.importe_inicial - g.saldo AS usado, g.saldo, g.estado, " &
                  "COALESCE(e.ApeyNom, '') AS comprador, COALESCE(CONCAT('Fc ', f.Tipo, ' ', f.nro_factura), '') AS comprobante, " &
                  "COALESCE(s.nombre, '') AS sucursal " &
                  "FROM gift_card g LEFT JOIN factura_linea fl ON fl.id = g.factura_linea_id LEFT JOIN factura f ON f.id = fl.factura_id " &
                  "LEFT JOIN entidad e ON e.id = f.entidad_id LEFT JOIN sucursal s ON s.id = f.sucursal_id " &
                  "WHERE g.fechahora >= @p0 AND g.fechahora < @p1 AND (@p2 = '' OR g.codigo LIKE CONCAT('%', @p2, '%')) " &
                  "AND (@p3 = '' OR g.estado = @p3) AND (@p4 = 0 OR g.saldo > 0) ORDER BY g.fechahora DESC, g.id DESC"
        Return Tabla(sql, desde.Date, hasta.Date.AddDays(1), If(codigo, "").Trim, If(estado, ""), If(soloConSaldo, 1, 0))
    End Function

    ''' <summary>
    ''' Los movimientos de la gift card (emisión, consumos, reversiones, anulación) en orden, con el saldo que dejó cada uno.
    ''' </summary>
    Public Shared Function Movimientos(gift_card_id As Integer) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("fechahora", GetType(Date))
        dt.Columns.Add("tipo", GetType(String))
        dt.Columns.Add("importe", GetType(Decimal))
        dt.Columns.Add("saldo", GetType(Decimal))
        dt.Columns.Add("comprobante", GetType(String))
        dt.Columns.Add("cliente", GetType(String))
        dt.Columns.Add("usuario", GetType(String))
        dt.Columns.Add("observacion", GetType(String))
        Dim reg = Tabla("SELECT l.fechahora, l.Log_categoria, l.log, COALESCE(u.usuario, '') AS usuario FROM log l LEFT JOIN usuario u ON u.id = l.usuario_id " &
                        "WHERE l.tabla = 'gift_card' AND l.clave = @p0 ORDER BY l.fechahora, l.id", gift_card_id.ToString)
        Dim gc As New gift_card
        gc.FillBygift_card(gift_card_id, ClsVariablesSesion.Instancia.getConn)
        Dim comprador = Buscar(#1/1/1900#, Date.MaxValue.AddDays(-2), gc.codigo, "", False).Select("id = " & gift_card_id).FirstOrDefault
        Dim saldo As Decimal = 0
        For Each r As DataRow In reg.Rows
            Dim tipo = CStr(r("Log_categoria")).Replace("GIFT CARD ", "")
            Dim texto = CStr(r("log"))
            ' El texto es "Gift card <código>: <OPERACION> de <importe>[ (proceso n)]. <detalle>".
            Dim m = Text.RegularExpressions.Regex.Match(texto, ": \w+ de (-?[0-9]+(\.[0-9]+)?)")
            Dim importe = If(m.Success, Decimal.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), 0D)
            Select Case tipo
                Case "EMISION", "REVERSION" : saldo += importe
                Case "CONSUMO" : saldo -= importe
                Case "ANULACION" : saldo = 0
            End Select
            Dim detalle = If(texto.IndexOf(". ") >= 0, texto.Substring(texto.IndexOf(". ") + 2), "")
            dt.Rows.Add(r("fechahora"), tipo, importe, saldo, If(tipo = "EMISION" AndAlso comprador IsNot Nothing, comprador("comprobante"), ""),
                        If(tipo = "EMISION" AndAlso comprador IsNot Nothing, comprador("comprador"), ""), r("usuario"), detalle)
        Next
        Return dt
    End Function

    ''' <summary>Si se pueden emitir y cobrar gift cards: activas, con servicio de emisión con cuenta y con la forma de pago.</summary>
    Public Shared ReadOnly Property Operativo As Boolean
        Get
            Return Activo AndAlso ServicioEmision IsNot Nothing AndAlso ServicioEmision.cuenta_id > 0 AndAlso FormaPago() IsNot Nothing
        End Get
    End Property

    ''' <summary>El estado de cada parte de la configuración, una línea por parte.</summary>
    Public Shared Function Diagnostico() As List(Of String)
        Dim srv = ServicioEmision
        Dim lst As New List(Of String)
        lst.Add("Gift cards activas: " & If(Activo, "SI", "NO (parámetro GIFT CARD ACTIVO)"))
        lst.Add("Servicio de emisión: " & If(srv Is Nothing, "NO DEFINIDO (parámetro GIFT CARD SERVICIO EMISION)", srv.id & " - " & srv.descripcion))
        lst.Add("Cuenta contable del servicio: " & If(srv Is Nothing OrElse srv.cuenta_id = 0, "SIN ASIGNAR", srv.cuenta_id.ToString))
        lst.Add("Forma de pago GIFT CARD: " & If(FormaPago() Is Nothing, "NO EXISTE", "OK"))
        lst.Add("Estado: " & If(Operativo, "OPERATIVO", "NO OPERATIVO"))
        Return lst
    End Function

    ''' <summary>
    ''' Deja lista la configuración en la transacción dada: el servicio de emisión (lo crea si falta) con la cuenta, la
    ''' forma de pago GIFT CARD (la crea si falta) con esa misma cuenta y, si se pide, las activa. Devuelve en mj lo hecho.
    ''' </summary>
    Public Shared Function Configurar(cuenta_id As Integer, activar As Boolean, ByRef mj As String, conn As MySqlConnection, trn As MySqlTransaction) As Boolean
        Dim hecho As New List(Of String)
        Dim srv = ServicioEmision
        If srv Is Nothing Then
            srv = New servicio With {.descripcion = "GIFT CARD", .detalle = "Emisión de gift cards", .tipo = "GIFT CARD", .aplicable = "CLIENTE", .cuenta_id = cuenta_id, .iva = cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO}
            srv.id = srv.Insert(conn, trn)
            GuardarParametro("GIFT CARD SERVICIO EMISION", srv.id.ToString, conn, trn)
            hecho.Add("Se creó el servicio de emisión " & srv.id & ".")
        ElseIf cuenta_id > 0 AndAlso srv.cuenta_id <> cuenta_id Then
            srv.cuenta_id = cuenta_id
            srv.Update(conn, trn)
            hecho.Add("Se asignó la cuenta " & cuenta_id & " al servicio de emisión.")
        End If
        Dim fp = FormaPago()
        If fp Is Nothing Then
            fp = New forma_pago With {.nombre = TIPO_FORMA_PAGO, .tipo = TIPO_FORMA_PAGO, .cuenta_id = srv.cuenta_id, .orden = ClsEnumerados.Instancia.Formas_Pago.Select(Function(f) f.orden).DefaultIfEmpty(0).Max + 1}
            fp.Insert(conn, trn)
            hecho.Add("Se creó la forma de pago GIFT CARD.")
        ElseIf srv.cuenta_id > 0 AndAlso fp.cuenta_id <> srv.cuenta_id Then
            fp.cuenta_id = srv.cuenta_id
            fp.Update(conn, trn)
            hecho.Add("Se asignó la cuenta " & srv.cuenta_id & " a la forma de pago GIFT CARD.")
        End If
        If activar AndAlso Not Activo Then
            GuardarParametro("GIFT CARD ACTIVO", "1", conn, trn)
            hecho.Add("Se activaron las gift cards.")
        End If
        ClsEnumerados.Instancia.lstServicio = Nothing
        ClsEnumerados.Instancia.Formas_Pago = Nothing
        mj = If(hecho.Count = 0, "La configuración ya estaba completa.", String.Join(vbCrLf, hecho))
        Return True
    End Function

    Private Shared Function FormaPago() As forma_pago
        Return ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) String.Equals(f.tipo, TIPO_FORMA_PAGO, StringComparison.OrdinalIgnoreCase))
    End Function

    Private Shared Sub GuardarParametro(nombre As String, valor As String, conn As MySqlConnection, trn As MySqlTransaction)
        Dim existe As Boolean
        Using cmd = TablaDB.ClsEntidadAbstract.Comando("SELECT COUNT(*) FROM parametro WHERE nombre = @p0 AND sucursal_id = 0", conn, trn, {nombre})
            existe = CInt(cmd.ExecuteScalar) > 0
        End Using
        Using cmd = TablaDB.ClsEntidadAbstract.Comando(If(existe, "UPDATE parametro SET valor = @p1 WHERE nombre = @p0 AND sucursal_id = 0",
                                                          "INSERT INTO parametro (nombre, valor, descripcion, sucursal_id, acceso, modulo) VALUES (@p0, @p1, '', 0, 0, 'VENTA')"), conn, trn, {nombre, valor})
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Tabla(sql As String, ParamArray valores() As Object) As DataTable
        Dim dt As New DataTable
        Using cmd = TablaDB.ClsEntidadAbstract.Comando(sql, ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, valores)
            Using da As New MySqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function
End Class

Partial Public Class ClsMain
    ''' <summary>La fecha dada con la hora actual del servidor de base de datos.</summary>
    Public Shared ReadOnly Property FechaHoraDB(fecha As Date) As Date
        Get
            Return fecha.Date.Add(ClsMain.FechaHoraDB.TimeOfDay)
        End Get
    End Property
End Class
