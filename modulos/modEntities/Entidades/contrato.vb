Imports MySql.Data.MySqlClient

Partial Public Class contrato
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Resolved from cliente_id through the base class. The setter goes through SetRef with the
    ''' same key, so the object and the id column stay paired. NameOf ties the key string to the
    ''' property name.
    ''' </summary>
    Public Property Cliente As cliente
        Get
            Return Ref(Of cliente)(NameOf(cliente_id))
        End Get
        Set(value As cliente)
            SetRef(NameOf(cliente_id), value)
        End Set
    End Property
    Public Property Pto_Vta As pto_vta
        Get
            Return Ref(Of pto_vta)(NameOf(pto_vta_id))
        End Get
        Set(value As pto_vta)
            SetRef(NameOf(pto_vta_id), value)
        End Set
    End Property
    Public Property cliente_id As Integer
    Public Property conciliado As Boolean
    Public Property fecha_a_pagar As Integer
    ''' <summary>
    ''' Left unset it is Date.MinValue, which falls on or before 1/1/1900 and so counts as no baja
    ''' in vBaja and FillListByActivos.
    ''' </summary>
    Public Property fecha_baja As Date
    ''' <summary>
    ''' Defaults to 1/1/1900, the same sentinel date this class uses for an unset fecha_baja.
    ''' </summary>
    Public Property fecha_inicio As Date = #1/1/1900#
    Public Property forma_de_pago_id As Integer
    ''' <summary>
    ''' Child rows whose contrato_id equals this contract's id, read through RefList. The setter
    ''' stores the given list with SetCache instead of querying. The other lst properties of this
    ''' class follow the same pattern with their own child type.
    ''' </summary>
    Public Property lstContratoEntidad As List(Of contrato_entidad)
        Get
            Return RefList(Of contrato_entidad)("contrato_id")
        End Get
        Set(value As List(Of contrato_entidad))
            SetCache(value)
        End Set
    End Property
    Public Property lstContratoEntrega As List(Of contrato_entrega)
        Get
            Return RefList(Of contrato_entrega)("contrato_id")
        End Get
        Set(value As List(Of contrato_entrega))
            SetCache(value)
        End Set
    End Property
    Public Property lstContratoProductoStk As List(Of contrato_producto_stk)
        Get
            Return RefList(Of contrato_producto_stk)("contrato_id")
        End Get
        Set(value As List(Of contrato_producto_stk))
            SetCache(value)
        End Set
    End Property
    Public Property lstContratoServicio As List(Of contrato_servicio)
        Get
            Return RefList(Of contrato_servicio)("contrato_id")
        End Get
        Set(value As List(Of contrato_servicio))
            SetCache(value)
        End Set
    End Property
    Public Property lstFacturaLinea As List(Of factura_linea)
        Get
            Return RefList(Of factura_linea)("contrato_id")
        End Get
        Set(value As List(Of factura_linea))
            SetCache(value)
        End Set
    End Property
    ''' <summary>Si otro contrato ya tiene este número.</summary>
    Public ReadOnly Property nroRepetido As Boolean
        Get
            ' Counts other contracts with the same numero and excludes this one by id, so
            ' re-saving a contract with its own number does not report a repeat. Example: if
            ' numero "0001-15" is on contracts 7 and 9, reading it from 7 finds 9 and returns
            ' True. It passes Nothing as the connection.
            Return FillListWhere(Of contrato)(Nothing, "numero = @p0 AND id <> @p1", numero, id).Count > 0
        End Get
    End Property
    Public Property numero As String
    Public Property observacion As String
    Public Property pto_vta_id As Integer
    Public Property sucursal_id As Integer
    ''' <summary>
    ''' Not a table column: it is kept under the key contrato_original_id in the adicionales text.
    ''' Val reads the leading number, so a missing or non-numeric value yields 0.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vAdicContratoOriginalId As Integer
        Get
            Return CInt(Val(getAdicional("contrato_original_id")))
        End Get
        Set(value As Integer)
            setAdicional("contrato_original_id", value)
        End Set
    End Property
    ''' <summary>
    ''' Also stored in adicionales, under leyenda_contrato_renovado, and returned as raw text.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vAdicLeyendaContratoRenovado As String
        Get
            Return getAdicional("leyenda_contrato_renovado")
        End Get
        Set(value As String)
            setAdicional("leyenda_contrato_renovado", value)
        End Set
    End Property
    Public Property lstContratoExcepcion As List(Of contrato_excepcion)
        Get
            Return RefList(Of contrato_excepcion)("contrato_id")
        End Get
        Set(value As List(Of contrato_excepcion))
            SetCache(value)
        End Set
    End Property
    ''' <summary>
    ''' Delegates to the base Fill with the given id and connection and returns its success flag.
    ''' </summary>
    Public Function FillBycontrato(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    ''' <summary>Si el contrato está dado de baja (fecha de baja cumplida).</summary>
    Public ReadOnly Property vBaja As Boolean
        Get
            ' A baja counts only when it is after the 1/1/1900 sentinel and not later than the
            ' session's FechaHoy. Example: with today 10/5, a baja of 10/5 gives True and one of
            ' 11/5 gives False. FillListByActivos keeps the complementary rows, those with a baja
            ' after today.
            Return fecha_baja > #1/1/1900# AndAlso fecha_baja <= ClsVariablesSesion.Instancia.FechaHoy
        End Get
    End Property

    ''' <summary>
    ''' Los contratos activos (sin baja cumplida), conciliados o no (Nothing: ambos), del cliente y la sucursal (0: cualquiera),
    ''' iniciados entre las fechas (Date.MinValue: sin límite).
    ''' </summary>
    Public Shared Function FillListByActivos(conn As MySqlConnection, Optional conciliado As Boolean? = Nothing, Optional entidad_id As Integer = 0, Optional sucursal_id As Integer = 0,
                                             Optional desde As Date = Nothing, Optional hasta As Date = Nothing) As List(Of contrato)
        ' Each optional filter is turned off by a sentinel in the SQL. A conciliado of Nothing
        ' maps to -1, so "@p1 < 0" passes every row, while True and False map to 1 and 0. An
        ' entidad_id or sucursal_id of 0 skips its test; entidad_id is compared with cliente_id.
        ' hasta is pushed to the next midnight so "fecha_inicio < @p5" covers the whole hasta day
        ' (15/3 14:00 becomes 16/3 00:00). A hasta on or before 1/1/1900, including the default,
        ' is passed unchanged.
        Return FillListWhere(Of contrato)(conn, "(fecha_baja IS NULL OR fecha_baja <= '1900-01-01' OR fecha_baja > @p0) AND (@p1 < 0 OR conciliado = @p1) AND (@p2 = 0 OR cliente_id = @p2) AND (@p3 = 0 OR sucursal_id = @p3)" &
                                          " AND (@p4 IS NULL OR fecha_inicio >= @p4) AND (@p5 IS NULL OR fecha_inicio < @p5) ORDER BY id",
                                          ClsVariablesSesion.Instancia.FechaHoy, If(conciliado.HasValue, If(conciliado.Value, 1, 0), -1), entidad_id, sucursal_id,
                                          desde.Date, If(hasta <= #1/1/1900#, hasta, hasta.Date.AddDays(1)))
    End Function

    ''' <summary>Los contratos del cliente (0: todos) iniciados entre las fechas.</summary>
    Public Shared Function FillListByFilterClienteFecha(conn As MySqlConnection, cliente_id As Integer, desde As Date, hasta As Date) As List(Of contrato)
        ' Uses the same next-midnight bound as FillListByActivos, so both ends are inclusive by
        ' day, and a cliente_id of 0 turns off the client filter. The baja date is not checked, so
        ' contracts already dado de baja are included.
        Return FillListWhere(Of contrato)(conn, "(@p0 = 0 OR cliente_id = @p0) AND fecha_inicio >= @p1 AND fecha_inicio < @p2 ORDER BY fecha_inicio, id", cliente_id, desde.Date, hasta.Date.AddDays(1))
    End Function

    ''' <summary>Los contratos cuya baja cae entre hoy y los días dados.</summary>
    Public Shared Function FillListByProximosAVencer(conn As MySqlConnection, dias As Integer) As List(Of contrato)
        ' Read once so both bounds come from the same session date.
        Dim hoy = ClsVariablesSesion.Instancia.FechaHoy
        ' Both bounds are inclusive. A baja falling today is listed here and not in
        ' FillListByVencidos, which takes only bajas before today. A negative dias leaves an empty
        ' range.
        Return FillListWhere(Of contrato)(conn, "fecha_baja >= @p0 AND fecha_baja <= @p1 ORDER BY fecha_baja, id", hoy, hoy.AddDays(dias))
    End Function

    ''' <summary>Los contratos con la baja ya cumplida.</summary>
    Public Shared Function FillListByVencidos(conn As MySqlConnection) As List(Of contrato)
        ' Starts strictly after the 1/1/1900 sentinel, so contracts without a baja are skipped.
        ' Results are ordered by baja date, then id.
        Return FillListWhere(Of contrato)(conn, "fecha_baja > '1900-01-01' AND fecha_baja < @p0 ORDER BY fecha_baja, id", ClsVariablesSesion.Instancia.FechaHoy)
    End Function

    ''' <summary>Deja cargados en los contratos sus servicios (leídos juntos). Los demás parámetros no se usan.</summary>
    Public Shared Function CargarRelaciones(contratos As List(Of contrato), Optional p2 As Object = Nothing, Optional p3 As Object = Nothing, Optional p4 As Object = Nothing, Optional p5 As Object = Nothing) As List(Of contrato)
        ' An empty or Nothing list is returned as is, without touching the database.
        If contratos Is Nothing OrElse contratos.Count = 0 Then Return contratos
        ' One query loads the services for all distinct contract ids, grouped by contrato_id, so
        ' each contract gets its own services without a query per contract. It uses the session
        ' connection, not one passed in.
        Dim servicios = FillListBy(Of contrato_servicio)(ClsVariablesSesion.Instancia.getConn, "contrato_id", contratos.Select(Function(c) c.id).Distinct.ToList).ToLookup(Function(s) s.contrato_id)
        For Each c In contratos
            ' Indexing a lookup with an id that has no services yields an empty sequence, so every
            ' contract gets a list, possibly empty. The contracts are changed in place and the
            ' same list is returned.
            c.lstContratoServicio = servicios(c.id).ToList
        Next
        Return contratos
    End Function

    ''' <summary>El número siguiente de contrato de la sucursal y el punto de venta.</summary>
    Public Function ReturnLastNro(sucursal_id As Integer, pto_vta_id As Integer) As Integer
        ' Takes the text after the last '-' of each numero, casts it to an unsigned number and
        ' keeps the maximum for the branch and point of sale; COALESCE gives 0 when there are
        ' none. Example: "0003-00000152" yields 152, so the result is 153. A numero without '-' is
        ' cast whole. The query runs inside the session's active transaction, so rows inserted in
        ' it are counted. It uses only its parameters, not this instance's fields.
        Using cmd = Comando("SELECT COALESCE(MAX(CAST(SUBSTRING_INDEX(numero, '-', -1) AS UNSIGNED)), 0) FROM contrato WHERE sucursal_id = @p0 AND pto_vta_id = @p1", ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {sucursal_id, pto_vta_id})
            Return CInt(cmd.ExecuteScalar) + 1
        End Using
    End Function

    ''' <summary>El nombre del cliente del contrato.</summary>
    Public ReadOnly Property vClienteApeyNom As String
        Get
            ' Reads through the Cliente reference, so it depends on cliente_id being set.
            Return Cliente.ApeyNom
        End Get
    End Property

    ''' <summary>Los teléfonos del cliente del contrato.</summary>
    Public ReadOnly Property vTelefonos As String
        Get
            ' Joins the phone numbers with " / "; a client with no phones gives an empty string.
            Return String.Join(" / ", Cliente.lst_Telefono.Select(Function(t) t.numero))
        End Get
    End Property

    ''' <summary>El nombre de la forma de pago del contrato.</summary>
    Public ReadOnly Property vFormaPago As String
        Get
            ' Looks up the payment form by forma_de_pago_id in the session enumerations. An
            ' unknown id makes ?. yield Nothing, and the result is "".
            Return If(ClsEnumerados.Instancia.Formas_Pago.Find(Function(f) f.id = forma_de_pago_id)?.nombre, "")
        End Get
    End Property

    ''' <summary>Las cuotas a hoy, sin parámetro para que una grilla pueda mostrarlas.</summary>
    Public ReadOnly Property vCantCuotasHoy As Integer
        Get
            ' Passes Date.MinValue to the overload that takes a date. A property with arguments
            ' cannot be bound to a grid column.
            Return vCantCuotasHoy(Date.MinValue)
        End Get
    End Property

End Class
