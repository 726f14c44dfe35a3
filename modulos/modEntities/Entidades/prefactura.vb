Imports MySql.Data.MySqlClient

Partial Public Class prefactura
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Cliente and Entidad both use entidad_id, so setting either one changes the key the other
    ''' reads.
    ''' </summary>
    Public Property Cliente As cliente
        Get
            Return Ref(Of cliente)(NameOf(entidad_id))
        End Get
        Set(value As cliente)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    Public Property Comunicacion_linea As comunicacion_linea
        Get
            Return Ref(Of comunicacion_linea)(NameOf(comunicacion_linea_id))
        End Get
        Set(value As comunicacion_linea)
            SetRef(NameOf(comunicacion_linea_id), value)
        End Set
    End Property
    Public Property Entidad As entidad
        Get
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    Public Property Factura As factura
        Get
            Return Ref(Of factura)(NameOf(factura_id))
        End Get
        Set(value As factura)
            SetRef(NameOf(factura_id), value)
        End Set
    End Property
    Public Property Sucursal As sucursal
        Get
            Return Ref(Of sucursal)(NameOf(sucursal_id))
        End Get
        Set(value As sucursal)
            SetRef(NameOf(sucursal_id), value)
        End Set
    End Property
    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property
    ''' <summary>
    ''' anulada is a Date. v_estaAnulada treats any date after 1/1/1900 as annulled, while the SQL
    ''' filters test anulada IS NOT NULL.
    ''' </summary>
    Public Property anulada As Date
    Public Property baja As Boolean
    Public Property comunicacion_linea_id As Integer
    Public Property conciliado As Boolean
    Public Property entidad_id As Integer
    Public Property factura_id As Integer
    Public Property fecha As Date
    ''' <summary>
    ''' The field starts as "", so a new prefactura parses empty text rather than Nothing.
    ''' </summary>
    Private _json As String = ""
    ''' <summary>Datos adicionales en JSON (ver JsonPreFactura); al cambiar, se vuelven a leer.</summary>
    Public Property json As String
        Get
            Return _json
        End Get
        Set(value As String)
            _json = value
            ' Both caches are cleared because the garantes list is derived from JsonPreFactura.
            ' Clearing only the first would leave a stale garantes list after json changes.
            SetCache(Nothing, NameOf(JsonPreFactura))
            SetCache(Nothing, NameOf(nplstGarantesContratoCtaCte))
        End Set
    End Property

    <TablaDB.NoColumna>
    Public Property JsonPreFactura As DatosJsonComprobante
        Get
            ' The json text is parsed lazily and only once per cache. Assigning a new object
            ' replaces the cache without touching _json, so ConvertJsonToString must run before
            ' saving for the change to reach the column.
            Return Cache(Function() DatosJsonComprobante.Leer(_json))
        End Get
        Set(value As DatosJsonComprobante)
            SetCache(value)
        End Set
    End Property

    ''' <summary>Los garantes del contrato en cuenta corriente guardados en el json; asignarle Nothing hace que se vuelvan a leer.</summary>
    <TablaDB.NoColumna>
    Public Property nplstGarantesContratoCtaCte As List(Of entidad)
        Get
            ' The list is read from the cached JsonPreFactura object, so the two stay consistent
            ' until json is reassigned.
            Return Cache(Function() JsonPreFactura.Garantes)
        End Get
        Set(value As List(Of entidad))
            SetCache(value)
        End Set
    End Property

    ''' <summary>Pasa los datos de JsonPreFactura a la columna json.</summary>
    Public Sub ConvertJsonToString()
        ' This writes _json directly instead of going through the json setter, so the cached
        ' object and garantes list survive serialization. If nothing was cached yet, the current
        ' text is parsed first.
        _json = Newtonsoft.Json.JsonConvert.SerializeObject(JsonPreFactura)
    End Sub
    Public Property lstMovimiento As List(Of movimiento)
        Get
            ' The list loads by prefactura_id. The setter only replaces the cache, which is how
            ' CargarRelaciones supplies lines read in bulk.
            Return RefList(Of movimiento)("prefactura_id")
        End Get
        Set(value As List(Of movimiento))
            SetCache(value)
        End Set
    End Property
    Public Property lst_PreFacturaImpuesto As List(Of prefactura_impuesto)
        Get
            Return RefList(Of prefactura_impuesto)("prefactura_id")
        End Get
        Set(value As List(Of prefactura_impuesto))
            SetCache(value)
        End Set
    End Property
    Public Property lst_PrefacturaLinea As List(Of prefactura_linea)
        Get
            Return RefList(Of prefactura_linea)("prefactura_id")
        End Get
        Set(value As List(Of prefactura_linea))
            SetCache(value)
        End Set
    End Property
    Public Property lst_PrefacturaPago As List(Of prefactura_pago)
        Get
            Return RefList(Of prefactura_pago)("prefactura_id")
        End Get
        Set(value As List(Of prefactura_pago))
            SetCache(value)
        End Set
    End Property
    Public Property nro_prefactura As String
    Public Property observaciones As String
    Public Property pto_vta_id As Integer
    Public Property sucursal_id As Integer
    Public Property ticket_proforma As String
    Public Property tipo_factura As String
    Public Property usuario_id As Integer
    Public Property usuario_registra_id As Integer
    <TablaDB.NoColumna>
    Public Property vCondicionVentaAdic As String
        Get
            Return getAdicional("condicion_venta")
        End Get
        Set(value As String)
            setAdicional("condicion_venta", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vIdClienteSucAdic As String
        Get
            Return getAdicional("id_cliente_suc")
        End Get
        Set(value As String)
            setAdicional("id_cliente_suc", value)
        End Set
    End Property
    Public Function FillByprefactura(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    ''' <summary>La suma de las líneas (cantidad por precio, menos la bonificación) y de los impuestos.</summary>
    Public ReadOnly Property v_Total As Decimal
        Get
            Return lst_PrefacturaLinea.Where(Function(l) l.EstadoFila <> "D").Sum(Function(l) l.cantidad * l.precio - l.bonificacion) +
                   lst_PreFacturaImpuesto.Where(Function(i) i.EstadoFila <> "D").Sum(Function(i) i.importe)
        End Get
    End Property

    Public ReadOnly Property v_estaAnulada As Boolean
        Get
            ' A row flagged with baja counts as annulled even without a date.
            Return anulada > #1/1/1900# OrElse baja
        End Get
    End Property

    Public ReadOnly Property v_ClienteAyN As String
        Get
            Return Cliente.ApeyNom
        End Get
    End Property

    Public ReadOnly Property vClienteCuitOdni As String
        Get
            Return Entidad.cuitOdni
        End Get
    End Property

    Public Property UsuarioRegistra As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_registra_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_registra_id), value)
        End Set
    End Property

    ''' <summary>El vendedor (apellido y nombre).</summary>
    Public ReadOnly Property v_VendedorAyN As String
        Get
            Return Usuario.ApeyNom
        End Get
    End Property

    ''' <summary>Quién la registró y cuándo ("admin 15/12/2026").</summary>
    Public ReadOnly Property vUsuarioFechaRegistra As String
        Get
            ' Trim drops the leading space when the user name is empty.
            Return (UsuarioRegistra.usuario & " " & fecha.ToString("dd/MM/yyyy")).Trim
        End Get
    End Property

    ''' <summary>Si es una prefactura de devolución (nota de crédito con adicional tipo_nota DEVOLUCION).</summary>
    Public ReadOnly Property vEsDevolucion As Boolean
        Get
            ' tipo_factura must match exactly, but the tipo_nota adicional is upper-cased, so
            ' "devolucion" also matches. AndAlso skips reading the adicional for other types.
            Return tipo_factura = "NOTA DE CREDITO" AndAlso getAdicional("tipo_nota").ToUpper = "DEVOLUCION"
        End Get
    End Property

    ''' <summary>El número siguiente de prefactura de la sucursal.</summary>
    Public Function ReturnLastNro() As Integer
        ' The query takes the text after the last "-", casts it to an unsigned number, and takes
        ' the maximum over the session branch, excluding this row. COALESCE makes the first number
        ' 1. For example, a highest value of "0001-00000023" returns 24. This uses the session
        ' branch, while NroRepetido uses the record's own sucursal_id.
        Using cmd = Comando("SELECT COALESCE(MAX(CAST(SUBSTRING_INDEX(nro_prefactura, '-', -1) AS UNSIGNED)), 0) FROM prefactura WHERE sucursal_id = @p0 AND id <> @p1",
                            ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {ClsVariablesSesion.Instancia.Sucursal.id, id})
            Return CInt(cmd.ExecuteScalar) + 1
        End Using
    End Function

    ''' <summary>Si otra prefactura de la sucursal ya tiene el número.</summary>
    Public Function NroRepetido() As Boolean
        ' Excluding the row's own id keeps a saved prefactura from counting as its own duplicate.
        Using cmd = Comando("SELECT COUNT(*) FROM prefactura WHERE sucursal_id = @p0 AND nro_prefactura = @p1 AND id <> @p2",
                            ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {sucursal_id, nro_prefactura, id})
            Return CInt(cmd.ExecuteScalar) > 0
        End Using
    End Function

    ''' <summary>Vuelve a leer la prefactura y olvida sus listas.</summary>
    Public Sub Refresh()
        ' An unsaved prefactura (id 0) is left untouched.
        If id > 0 Then Fill(id, ClsVariablesSesion.Instancia.getConn)
    End Sub

    ''' <summary>
    ''' Las prefacturas entre las fechas (Date.MinValue: sin límite), del número (vacío: cualquiera), anuladas o no (Nothing: ambas),
    ''' del vendedor, la sucursal y el cliente (0: cualquiera). Los demás parámetros no filtran.
    ''' </summary>
    Public Shared Function FillListByParameters(desde As Date, hasta As Date, nro As String, anulada As Boolean?, usuario_id As Integer, sucursal_id As Integer,
                                                entidad_id As Integer, p8 As Object, p9 As Object, p10 As Integer, p11 As Integer, p12 As Integer,
                                                conn As MySqlConnection) As List(Of prefactura)
        ' @p7 is Date.MinValue, so passing it as desde or hasta removes that bound. A real hasta
        ' becomes midnight of the next day and is compared with <, so that whole day is included.
        ' An anulada of Nothing becomes -1, which disables the test; True and False become 1 and 0
        ' and are compared with anulada IS NOT NULL.
        Return FillListWhere(Of prefactura)(conn, "(@p0 = @p7 OR fecha >= @p0) AND (@p1 = @p7 OR fecha < @p1) AND (@p2 = '' OR nro_prefactura = @p2) AND (@p3 < 0 OR (anulada IS NOT NULL) = @p3) " &
                                            "AND (@p4 = 0 OR usuario_id = @p4) AND (@p5 = 0 OR sucursal_id = @p5) AND (@p6 = 0 OR entidad_id = @p6) ORDER BY fecha, id",
                                            desde.Date, If(hasta <= #1/1/1900#, hasta, hasta.Date.AddDays(1)), If(nro, ""), If(anulada.HasValue, If(anulada.Value, 1, 0), -1),
                                            usuario_id, sucursal_id, entidad_id, Date.MinValue)
    End Function

    ''' <summary>Deja cargadas en las prefacturas sus líneas (las dadas, o leídas juntas), con cada línea apuntando a su prefactura.</summary>
    Public Shared Function CargarRelaciones(prefacturas As List(Of prefactura), Optional lineas As List(Of prefactura_linea) = Nothing) As List(Of prefactura)
        ' Nothing or an empty list is returned as given, with no query.
        If prefacturas Is Nothing OrElse prefacturas.Count = 0 Then Return prefacturas
        ' When no lines are supplied, one query reads the lines for all the distinct ids at once.
        If lineas Is Nothing Then lineas = FillListBy(Of prefactura_linea)(ClsVariablesSesion.Instancia.getConn, "prefactura_id", prefacturas.Select(Function(p) p.id).Distinct.ToList)
        ' A prefactura with no lines gets an empty sequence from the lookup, so it ends up with an
        ' empty list instead of loading lazily. Lines whose prefactura_id is not in the list are
        ' ignored.
        Dim porPrefactura = lineas.ToLookup(Function(l) l.prefactura_id)
        For Each p In prefacturas
            Dim ls = porPrefactura(p.id).ToList
            For Each l In ls
                ' Each line is pointed at the in-memory prefactura object from the list.
                l.Prefactura = p
            Next
            p.lst_PrefacturaLinea = ls
        Next
        Return prefacturas
    End Function

    ''' <summary>Las líneas no borradas, para mostrar en una grilla.</summary>
    Public Function getSourceLineasPrefactura() As List(Of prefactura_linea)
        Return lst_PrefacturaLinea.Where(Function(l) l.EstadoFila <> TablaDB.ClsEntidadAbstract.EstadoFilaEnum.Borrado).ToList
    End Function

    ''' <summary>El número de la prefactura con su prefijo de sucursal ("0001-00000023").</summary>
    Public ReadOnly Property v_PrefijoNro As String
        Get
            ' A number already containing "-" is returned as stored. Otherwise the session branch
            ' number is padded to 4 digits and Val of the stored number to 8, so "23" at branch 1
            ' becomes "0001-00000023".
            If If(nro_prefactura, "").Contains("-") Then Return nro_prefactura
            Return ClsVariablesSesion.Instancia.Sucursal.nro.ToString("0000") & "-" & Val(nro_prefactura).ToString("00000000")
        End Get
    End Property

    ''' <summary>Las prefacturas anuladas o no, del cliente, la sucursal y el vendedor dados (0: cualquiera); soloPendientes deja las que no tienen factura.</summary>
    Public Shared Function FillList(conn As MySqlConnection, anulada As Boolean, entidad_id As Integer, soloPendientes As Boolean, sucursal_id As Integer, usuario_id As Integer, p7 As Boolean) As List(Of prefactura)
        ' Results are ordered newest first. soloPendientes becomes 1 or 0, and 1 keeps only rows
        ' with factura_id = 0.
        Return FillListWhere(Of prefactura)(conn, "(anulada IS NOT NULL) = @p0 AND (@p1 = 0 OR entidad_id = @p1) AND (@p2 = 0 OR factura_id = 0) AND (@p3 = 0 OR sucursal_id = @p3) AND (@p4 = 0 OR usuario_id = @p4) ORDER BY id DESC",
                                            anulada, entidad_id, If(soloPendientes, 1, 0), sucursal_id, usuario_id)
    End Function

    ''' <summary>Las unidades de stock de las líneas no borradas.</summary>
    Public ReadOnly Property lst_Productos_stk As List(Of producto_stk)
        Get
            ' One unit is returned per qualifying line, so two lines with the same producto_stk_id
            ' yield the same unit twice.
            Return lst_PrefacturaLinea.Where(Function(l) l.EstadoFila <> "D" AndAlso l.producto_stk_id > 0).Select(Function(l) l.Producto_stk).ToList
        End Get
    End Property

End Class
