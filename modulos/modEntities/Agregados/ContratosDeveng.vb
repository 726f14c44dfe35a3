Imports MySql.Data.MySqlClient

Partial Public Class entidad

    ''' <summary>La primera entidad cuyo documento (o CUIT/DNI) es el dado; sin ella, una nueva (id 0).</summary>
    Public Shared Function FillByCUIDNI(dni As Long, incluirBajas As Boolean) As entidad
        Dim e As New entidad
        e.FillWhere(Nothing, Nothing, "(nro_documento = @p0 OR cuitOdni = @p1 OR cuil = @p1) AND (@p2 = 1 OR baja = 0) ORDER BY id", dni, dni.ToString, If(incluirBajas, 1, 0))
        Return e
    End Function

    ''' <summary>Entidades por texto (apellido y nombre), id, documento y CUIT ("" o 0: sin filtro); tipo CLIENTE, PROVEEDOR o TODOS.</summary>
    Public Shared Function FillListByFilter(conn As MySqlConnection, texto As String, codigo As String, nro_documento As Long, cuit As String,
                                            tipo As String, incluirBajas As Boolean, telefono As String) As List(Of entidad)
        Dim where As New List(Of String)
        Dim vals As New List(Of Object)
        If texto <> "" Then where.Add("ApeyNom LIKE @p" & vals.Count) : vals.Add("%" & texto & "%")
        If codigo <> "" Then where.Add("id = @p" & vals.Count) : vals.Add(Val(codigo))
        If nro_documento > 0 Then where.Add("(nro_documento = @p" & vals.Count & " OR cuitOdni = @p" & vals.Count + 1 & ")") : vals.Add(nro_documento) : vals.Add(nro_documento.ToString)
        If cuit <> "" Then where.Add("cuitOdni = @p" & vals.Count) : vals.Add(cuit)
        If telefono <> "" Then where.Add("id IN (SELECT entidad_id FROM telefono WHERE numero LIKE @p" & vals.Count & ")") : vals.Add("%" & telefono & "%")
        If Not incluirBajas Then where.Add("baja = 0")
        If tipo <> "" AndAlso tipo.ToUpper <> "TODOS" Then where.Add("id IN (SELECT id FROM `" & If(tipo.ToUpper = "PROVEEDOR", "proveedor", "cliente") & "`)")
        Return FillListWhere(Of entidad)(conn, String.Join(" AND ", where) & " ORDER BY ApeyNom", vals.ToArray)
    End Function

    ''' <summary>Las personas que cumplen años entre desde y hasta y cumplen una de las edades dadas (separadas por coma).</summary>
    Public Shared Function FillListByCumpleanos(desde As Date, hasta As Date, edades As String, conn As MySqlConnection) As List(Of entidad)
        Dim lstEdades = edades.Split(","c).Where(Function(s) IsNumeric(s)).Select(Function(s) CInt(s)).ToList
        Dim r As New List(Of entidad)
        For Each e In FillListWhere(Of entidad)(conn, "fecha_nacimiento IS NOT NULL AND baja = 0 ORDER BY id")
            Dim d = desde.Date
            While d <= hasta.Date
                If e.fecha_nacimiento.Month = d.Month AndAlso e.fecha_nacimiento.Day = d.Day AndAlso lstEdades.Contains(d.Year - e.fecha_nacimiento.Year) Then
                    r.Add(e)
                    Exit While
                End If
                d = d.AddDays(1)
            End While
        Next
        Return r
    End Function

End Class

Partial Public Class entidad_cuenta

    Private Function CbuParte(inicio As Integer, largo As Integer) As String
        Dim c = If(cbu, "").Trim
        If c.Length <= inicio Then Return ""
        Return c.Substring(inicio, Math.Min(largo, c.Length - inicio))
    End Function

    ''' <summary>Código del banco: los 3 primeros dígitos del CBU.</summary>
    Public ReadOnly Property v_cbuBanco As String
        Get
            Return CbuParte(0, 3)
        End Get
    End Property

    ''' <summary>Sucursal del banco: los 4 dígitos siguientes del CBU.</summary>
    Public ReadOnly Property v_cbuSucursal As String
        Get
            Return CbuParte(3, 4)
        End Get
    End Property

    ''' <summary>Número de cuenta: los 13 dígitos del segundo bloque del CBU, sin su dígito verificador.</summary>
    Public ReadOnly Property v_cbuCuenta As String
        Get
            Return CbuParte(8, 13)
        End Get
    End Property

End Class

Partial Public Class libro_diario

    ''' <summary>Los teléfonos de la entidad del asiento.</summary>
    Public ReadOnly Property vTelefonos As String
        Get
            Return String.Join(" / ", Entidad.lstTelefonoEntidad.Select(Function(t) t.numero))
        End Get
    End Property

    ''' <summary>La descripción de la cuenta del asiento.</summary>
    Public ReadOnly Property Cuenta_Descripcion As String
        Get
            Return Cuenta.descripcion
        End Get
    End Property

    Private Shared Function Nulo(Of T)(v As Object) As List(Of T)
        Return If(TryCast(v, List(Of T)), New List(Of T))
    End Function

    ''' <summary>Los ids a excluir con NOT IN: una lista vacía (o Nothing) no excluye ninguno.</summary>
    Private Shared Function Excluidos(ids As List(Of Integer)) As List(Of Integer)
        Return If(ids Is Nothing OrElse ids.Count = 0, New List(Of Integer) From {0}, ids)
    End Function

    ''' <summary>
    ''' La deuda de cada entidad en las cuentas hijas de las cuentas madre dadas, una fila por entidad: saldo (debe - haber),
    ''' primer vencimiento y los procesos que la forman (group_concat_id). Cuentan las filas reales (reg_real) que vencen entre desde y hasta,
    ''' y los pagos; quedan las entidades con saldo mayor que importeMin.
    ''' </summary>
    Private Shared Function DeudasPorEntidad(conn As MySqlConnection, cuentasMadre As List(Of Integer), cuentas As List(Of Integer), desde As Date, hasta As Date,
                                             importeMin As Decimal, caracteristica_id As Integer, serviciosExcluidos As List(Of Integer), sucursales As List(Of Integer),
                                             fechaImputacion As Date, soloConciliados As Boolean, entidadesExcluidas As List(Of Integer)) As List(Of libro_diario)
        Dim filas = FillListWhere(Of libro_diario)(conn,
            "(cuenta_id IN (SELECT id FROM cuenta WHERE madre_id IN (@p0)) OR cuenta_id IN (@p1)) AND entidad_id > 0 AND entidad_id NOT IN (@p2) " &
            "AND (@p3 = 0 OR entidad_id IN (SELECT cliente_id FROM entidad_caracteristica WHERE caracteristica_id = @p3)) " &
            "AND proceso_id NOT IN (SELECT f.proceso_id FROM factura f JOIN factura_linea fl ON fl.factura_id = f.id WHERE f.proceso_id > 0 AND fl.Servicio_id IN (@p4)) " &
            "AND (@p5 = 0 OR sucursal_id IN (@p6)) AND (@p7 IS NULL OR fecha <= @p7) AND (@p8 = 0 OR conciliado = 1) " &
            "AND (debe = 0 OR vencimiento IS NULL OR ((@p9 IS NULL OR vencimiento >= @p9) AND vencimiento <= @p10)) AND reg_real = @p11 ORDER BY entidad_id, vencimiento, id",
            Nulo(Of Integer)(cuentasMadre), Nulo(Of Integer)(cuentas), Excluidos(entidadesExcluidas), caracteristica_id, Nulo(Of Integer)(serviciosExcluidos),
            If(sucursales Is Nothing OrElse sucursales.Count = 0, 0, 1), Nulo(Of Integer)(sucursales), If(fechaImputacion <= #1/1/1900#, Nothing, CObj(fechaImputacion.Date.AddDays(1).AddSeconds(-1))),
            If(soloConciliados, 1, 0), If(desde <= #1/1/1900#, Nothing, CObj(desde.Date)), hasta.Date, True)
        Dim r As New List(Of libro_diario)
        For Each g In filas.GroupBy(Function(x) x.entidad_id)
            Dim deudas = g.Where(Function(x) x.debe > 0 AndAlso x.vencimiento > #1/1/1900#).ToList
            If Not deudas.Any Then Continue For
            Dim l = DirectCast(g.First.Clone, libro_diario)
            l.id = 0
            l.debe = g.Sum(Function(x) x.debe)
            l.haber = g.Sum(Function(x) x.haber)
            l.vencimiento = deudas.Min(Function(x) x.vencimiento)
            l.group_concat_id = String.Join(",", deudas.Where(Function(x) x.proceso_id > 0).Select(Function(x) x.proceso_id).Distinct)
            If l.v_ImportePeso > 0 AndAlso l.v_ImportePeso > importeMin Then r.Add(l)
        Next
        Return r
    End Function

    ''' <summary>La deuda vencida a la fecha de vencimiento de cada entidad, para devengar intereses (ver DeudasPorEntidad).</summary>
    Public Shared Function FillListDevengamientoIntereses(conn As MySqlConnection, cuentasMadre As List(Of Integer), cuentas As List(Of Integer), vencimiento As Date,
                                                          importeMin As Decimal, caracteristica_id As Integer, serviciosExcluidos As List(Of Integer), sucursales As List(Of Integer),
                                                          fechaImputacion As Date, soloConciliados As Boolean, entidadesExcluidas As List(Of Integer)) As List(Of libro_diario)
        Return DeudasPorEntidad(conn, cuentasMadre, cuentas, Date.MinValue, vencimiento, importeMin, caracteristica_id, serviciosExcluidos, sucursales, fechaImputacion, soloConciliados, entidadesExcluidas)
    End Function

    ''' <summary>La deuda de cada entidad que vence entre desde y hasta (ver DeudasPorEntidad).</summary>
    Public Shared Function FillListByDeudas(conn As MySqlConnection, cuentasMadre As List(Of Integer), desde As Date, hasta As Date, importeMin As Decimal,
                                            sucursales As List(Of Integer), caracteristica_id As Integer, entidadesExcluidas As List(Of Integer)) As List(Of libro_diario)
        Return DeudasPorEntidad(conn, cuentasMadre, Nothing, desde, hasta, importeMin, caracteristica_id, Nothing, sucursales, Date.MinValue, False, entidadesExcluidas)
    End Function

End Class

Partial Public Class cliente

    ''' <summary>La cuota del asociado: el importe del servicio de su primera categoría que tiene servicio.</summary>
    Public ReadOnly Property vImporteCuota As Decimal
        Get
            For Each cc In lst_ClienteClienteCat
                Dim cat = ClsEnumerados.Instancia.lstClienteCategoria.Find(Function(x) x.id = cc.cliente_categoria_id)
                If cat IsNot Nothing AndAlso cat.vServicioIDAdic > 0 Then
                    Dim s = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = cat.vServicioIDAdic)
                    If s IsNot Nothing Then Return s.importe
                End If
            Next
            Return 0
        End Get
    End Property

    ''' <summary>Los clientes con esos números de documento (soloActivos: sin baja).</summary>
    Public Shared Function FillListByClienteDnis(dnis As List(Of UInteger), conn As MySqlConnection, soloActivos As Boolean) As List(Of cliente)
        If dnis Is Nothing OrElse dnis.Count = 0 Then Return New List(Of cliente)
        Return FillListWhere(Of cliente)(conn, "nro_documento IN (@p0) AND (@p1 = 0 OR baja = 0) ORDER BY id", dnis.Select(Function(d) CLng(d)).ToList, If(soloActivos, 1, 0))
    End Function

End Class

Partial Public Class cliente_categoria

    Public ReadOnly Property descripcion As String
        Get
            Return categoria
        End Get
    End Property

    ''' <summary>El servicio que cobra la cuota de la categoría (adicional servicio_id).</summary>
    <TablaDB.NoColumna>
    Public Property vServicioIDAdic As Integer
        Get
            Return CInt(Val(getAdicional("servicio_id")))
        End Get
        Set(value As Integer)
            setAdicional("servicio_id", value)
        End Set
    End Property

End Class

Partial Public Class cliente_cliente_cat

    Public Shared Function FillListByCategoriaIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of cliente_cliente_cat)
        Return FillListBy(Of cliente_cliente_cat)(conn, "cliente_categoria_id", ids)
    End Function

End Class

Partial Public Class entidad_caracteristica
End Class

Partial Public Class factura

    ''' <summary>El CUIT de la entidad del comprobante o, sin él, su documento.</summary>
    Public ReadOnly Property v_cuitOdni As String
        Get
            Return If(Not String.IsNullOrWhiteSpace(Entidad.cuil), Entidad.cuil, If(Entidad.nro_documento > 0, CStr(Entidad.nro_documento), ""))
        End Get
    End Property

    ''' <summary>La suma de las cantidades de las líneas.</summary>
    Public ReadOnly Property vCantidadItemsLineas As Decimal
        Get
            Return lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D").Sum(Function(l) l.cantidad)
        End Get
    End Property

    ''' <summary>Las descripciones de las líneas.</summary>
    Public ReadOnly Property vDetalleLineas As String
        Get
            Return String.Join(", ", lst_FacturaLinea.Where(Function(l) l.EstadoFila <> "D").Select(Function(l) l.descripcion))
        End Get
    End Property

    ''' <summary>Los nombres de las formas de pago de los pagos.</summary>
    Public ReadOnly Property v_NombreFormaPago As String
        Get
            Return String.Join(", ", lst_Pago.Select(Function(p) p.Forma_pago.nombre).Distinct)
        End Get
    End Property

    ''' <summary>Por cliente, los números de los comprobantes no anulados con una línea del servicio fechados entre desde y hasta.</summary>
    Public Shared Function ComprobantesDelServicioEnPeriodo(servicio_id As Integer, desde As Date, hasta As Date, clienteIds As List(Of Integer), conn As MySqlConnection) As Dictionary(Of Integer, String)
        If clienteIds Is Nothing OrElse clienteIds.Count = 0 Then Return New Dictionary(Of Integer, String)
        Return FillListWhere(Of factura)(conn, "anulado = 0 AND entidad_id IN (@p0) AND fecha >= @p1 AND fecha < @p2 AND id IN (SELECT factura_id FROM factura_linea WHERE Servicio_id = @p3) ORDER BY fecha, id",
                                         clienteIds, desde.Date, hasta.Date.AddDays(1), servicio_id).
            GroupBy(Function(f) f.entidad_id).ToDictionary(Function(g) g.Key, Function(g) String.Join(", ", g.Select(Function(f) f.nro_factura)))
    End Function

    ''' <summary>El último comprobante del tipo dado hasta la fecha de cada entidad, pagado con alguna de las formas de pago.</summary>
    Public Shared Function FillListUltimaFactura(conn As MySqlConnection, entidadIds As List(Of Integer), formaPagoIds As List(Of Integer), fecha As Date, tipo_factura As String) As List(Of factura)
        Return FillListWhere(Of factura)(conn, "anulado = 0 AND entidad_id IN (@p0) AND tipo_factura = @p1 AND fecha < @p2 AND id IN (SELECT factura_id FROM pago WHERE forma_pago_id IN (@p3)) ORDER BY fecha DESC, id DESC",
                                         Nulo(entidadIds), tipo_factura, fecha.Date.AddDays(1), Nulo(formaPagoIds)).
            GroupBy(Function(f) f.entidad_id).Select(Function(g) g.First).ToList
    End Function

    Private Shared Function Nulo(l As List(Of Integer)) As List(Of Integer)
        Return If(l, New List(Of Integer))
    End Function

    ''' <summary>
    ''' Los comprobantes no anulados del tipo dado, fechados entre desde y hasta, de las entidades dadas (Nothing: todas), pagados
    ''' con alguna de las formas de pago y con una línea de alguno de los servicios, de las sucursales dadas (Nothing: todas).
    ''' Del más reciente al más antiguo.
    ''' </summary>
    Public Shared Function FillListByTipoFactura(conn As MySqlConnection, entidadIds As List(Of Integer), formaPagoIds As List(Of Integer), tipo_factura As String,
                                                 servicioIds As List(Of Integer), sucursalIds As List(Of Integer), desde As Date, hasta As Date) As List(Of factura)
        Return FillListWhere(Of factura)(conn, "anulado = 0 AND tipo_factura = @p0 AND fecha >= @p1 AND fecha < @p2 AND (@p3 = 0 OR entidad_id IN (@p4)) " &
                                         "AND id IN (SELECT factura_id FROM pago WHERE forma_pago_id IN (@p5)) AND id IN (SELECT factura_id FROM factura_linea WHERE Servicio_id IN (@p6)) " &
                                         "AND (@p7 = 0 OR sucursal_id IN (@p8)) ORDER BY fecha DESC, id DESC",
                                         tipo_factura, desde.Date, hasta.Date.AddDays(1), If(entidadIds Is Nothing, 0, 1), Nulo(entidadIds), Nulo(formaPagoIds), Nulo(servicioIds),
                                         If(sucursalIds Is Nothing, 0, 1), Nulo(sucursalIds))
    End Function

End Class

Partial Public Class contrato

    ''' <summary>Los comprobantes no anulados del contrato fechados en el mes de la fecha dada, hasta ella.</summary>
    Public ReadOnly Property vUltimaFactura(fecha As Date) As List(Of factura)
        Get
            Dim desde As New Date(fecha.Year, fecha.Month, 1)
            Return lstFacturaLinea.Select(Function(x) x.Factura).Where(Function(f) f.anulado = 0 AndAlso f.fecha.Date >= desde AndAlso f.fecha.Date <= fecha.Date).
                GroupBy(Function(f) f.id).Select(Function(g) g.First).ToList
        End Get
    End Property

End Class

Partial Public Class servicio

    ''' <summary>Si el servicio es aplicable al tipo dado (CLIENTE, PROVEEDOR...).</summary>
    Public Function vAplicableA(tipo As String) As Boolean
        Return aplicable.ToUpper.Split(","c).Any(Function(s) s.Trim = tipo.ToUpper)
    End Function

    Public ReadOnly Property v_Cuenta As String
        Get
            Return Cuenta.descripcion
        End Get
    End Property

End Class

Partial Public Class caracteristica

    Public Shared Function FillListByTipo(tipo As String, conn As MySqlConnection) As List(Of caracteristica)
        Return FillListBy(Of caracteristica)(conn, "tipo", tipo)
    End Function

End Class

Partial Public Class salutacion_linea

    ''' <summary>Fecha y hora en que se envió el mensaje.</summary>
    Public Property fechahora_envio As Date

    ''' <summary>Las líneas de la plantilla con seguimiento o envío entre desde y hasta.</summary>
    Public Shared Function FillListByFecha(conn As MySqlConnection, desde As Date, hasta As Date, salutacion_id As Integer) As List(Of salutacion_linea)
        Return FillListWhere(Of salutacion_linea)(conn, "salutacion_id = @p0 AND ((fecha_salutacion >= @p1 AND fecha_salutacion <= @p2) OR (fechahora_envio >= @p1 AND fechahora_envio <= @p2)) ORDER BY id",
                                                  salutacion_id, desde, hasta)
    End Function

End Class

Partial Public Class recibo

    ''' <summary>Los recibos no anulados de los clientes fechados entre desde y hasta, de las sucursales dadas (Nothing: todas).</summary>
    Public Shared Function FillListByDateClientes(conn As MySqlConnection, clienteIds As List(Of Integer), desde As Date, hasta As Date, sucursalIds As List(Of Integer)) As List(Of recibo)
        Return FillListWhere(Of recibo)(conn, "anulado = 0 AND cliente_id IN (@p0) AND fechahora >= @p1 AND fechahora < @p2 AND (@p3 = 0 OR sucursal_id IN (@p4)) ORDER BY id",
                                        If(clienteIds, New List(Of Integer)), desde.Date, hasta.Date.AddDays(1), If(sucursalIds Is Nothing, 0, 1), If(sucursalIds, New List(Of Integer)))
    End Function

End Class

Partial Public Class orden

    Public Property usuario_id As Integer

    ''' <summary>El usuario que cargó la orden.</summary>
    Public ReadOnly Property v_Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
    End Property

End Class

Partial Public Class cliente_usuario_sucursal

    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property

    ''' <summary>Si el usuario tiene el rol dado con el cliente (el mismo adicional roles que getPermisoRol).</summary>
    Public Function get_vTienePermisoRol(permiso As String) As Boolean
        Return getPermisoRol(permiso) = 1
    End Function

End Class

Partial Public Class pto_vta

    ''' <summary>Los valores del adicional (separados por |).</summary>
    Public Function getAdicionales(clave As String) As List(Of String)
        Return getAdicional(clave).Split("|"c).Select(Function(s) s.Trim).Where(Function(s) s <> "").ToList
    End Function

End Class

Partial Public Class habitacion_servicio
    Public Property servicio_id As Integer
End Class

Partial Public Class producto

    ''' <summary>El precio de venta del producto, sin IVA, en la lista de precios dada (0: el del producto).</summary>
    Public ReadOnly Property vPrecioVta(cantidad As Decimal, lista_precio_id As Integer) As Decimal
        Get
            Return ObtenerPrecioVta(Nothing, False, cantidad, lista_precio_id)
        End Get
    End Property

End Class
