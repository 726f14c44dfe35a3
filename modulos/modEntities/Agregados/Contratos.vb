Imports MySql.Data.MySqlClient

Partial Public Class contrato

    ''' <summary>
    ''' Contratos de la sucursal (y del cliente, si cliente_id > 0). deBaja: Nothing = todos, True = los dados de
    ''' baja a hoy, False = los vigentes. desde/hasta (fecha de inicio) filtran solo cuando no son la fecha por defecto.
    ''' </summary>
    Public Shared Function FillListByPropiasBySucursal(sucursal_id As Integer, cliente_id As Integer, desde As Date, hasta As Date, deBaja As Boolean?) As List(Of contrato)
        Dim where As New List(Of String) From {"sucursal_id = @p0"}
        Dim vals As New List(Of Object) From {sucursal_id}
        If cliente_id > 0 Then
            where.Add("cliente_id = @p" & vals.Count)
            vals.Add(cliente_id)
        End If
        If desde > #1/1/1900# Then
            where.Add("fecha_inicio >= @p" & vals.Count)
            vals.Add(desde.Date)
        End If
        If hasta > #1/1/1900# Then
            where.Add("fecha_inicio < @p" & vals.Count)
            vals.Add(hasta.Date.AddDays(1))
        End If
        Dim lst = FillListWhere(Of contrato)(Nothing, String.Join(" AND ", where) & " ORDER BY id", vals.ToArray)
        If deBaja.HasValue Then lst = lst.FindAll(Function(c) c.vBaja = deBaja.Value)
        Return lst
    End Function




    ''' <summary>Contratos vigentes en la fecha dada que incluyen a la persona.</summary>
    Public Shared Function FillListByFiltersClienteFechaCumpl(conn As MySqlConnection, entidad_id As Integer, fecha As Date) As List(Of contrato)
        Return FillListWhere(Of contrato)(conn, "id IN (SELECT contrato_id FROM contrato_entidad WHERE entidad_id = @p0) AND fecha_inicio <= @p1 AND (fecha_baja IS NULL OR fecha_baja <= @p2 OR fecha_baja >= @p1) ORDER BY id", entidad_id, fecha, #1/1/1900#)
    End Function

    Private Shared Function Dia(fecha As Date) As Date
        Return If(fecha <= #1/1/1900#, ClsVariablesSesion.Instancia.FechaHoy.Date, fecha.Date)
    End Function

    ''' <summary>True si el contrato tiene fecha de baja y esta ya llegó a la fecha dada (Nothing = hoy).</summary>
    Public ReadOnly Property vBaja(Optional fecha As Date = Nothing) As Boolean
        Get
            Return fecha_baja > #1/1/1900# AndAlso fecha_baja.Date <= Dia(fecha)
        End Get
    End Property

    ''' <summary>True si el contrato vence (fecha de baja) dentro de los días de "DIAS AVISO VENCIMIENTO CONTRATO".</summary>
    Public ReadOnly Property vProximoAVencer As Boolean
        Get
            Dim dias As Integer = Val(parametro.GetValor("DIAS AVISO VENCIMIENTO CONTRATO", "0", "Dias antes del vencimiento de un contrato en que se avisa."))
            Return Not vBaja AndAlso fecha_baja > #1/1/1900# AndAlso fecha_baja.Date <= Dia(Nothing).AddDays(dias)
        End Get
    End Property

    ''' <summary>Cuotas mensuales vencidas desde el inicio hasta la fecha dada (Nothing = hoy), sin pasar la baja.</summary>
    Public ReadOnly Property vCantCuotasHoy(Optional fecha As Date = Nothing) As Integer
        Get
            Dim hasta As Date = Dia(fecha)
            If fecha_baja > #1/1/1900# AndAlso fecha_baja.Date < hasta Then hasta = fecha_baja.Date
            If fecha_inicio <= #1/1/1900# OrElse fecha_inicio.Date > hasta Then Return 0
            Dim meses As Integer = (hasta.Year - fecha_inicio.Year) * 12 + hasta.Month - fecha_inicio.Month
            If hasta.Day < fecha_inicio.Day Then meses -= 1
            Return meses + 1
        End Get
    End Property

    Private Function LineasFacturadas() As List(Of factura_linea)
        Return lstFacturaLinea.FindAll(Function(x) x.Factura.anulado = 0)
    End Function

    ''' <summary>Cuotas facturadas: cada cuota factura una línea por servicio del contrato (sin la garantía).</summary>
    Public ReadOnly Property vCantCuotasPagadas As Integer
        Get
            Dim servicios As Integer = Math.Max(1, lstContratoServicio.Count)
            Return LineasFacturadas.FindAll(Function(x) x.Servicio.tipo <> "GARANTIA").Count \ servicios
        End Get
    End Property

    Public ReadOnly Property vTieneCuotasImpagas(Optional fecha As Date = Nothing) As Boolean
        Get
            Return vCantCuotasHoy(fecha) > vCantCuotasPagadas
        End Get
    End Property

    Public ReadOnly Property vTieneGarantiaFacturada As Boolean
        Get
            Return LineasFacturadas.Exists(Function(x) x.Servicio.tipo = "GARANTIA")
        End Get
    End Property

    Public ReadOnly Property vTieneGarantiaPrefacturada As Boolean
        Get
            Return FillListBy(Of prefactura_linea)(Nothing, "contrato_id", id).Exists(Function(x) Not x.Prefactura.v_estaAnulada AndAlso x.Servicio.tipo = "GARANTIA")
        End Get
    End Property


    ''' <summary>Importe mensual: los servicios (importe menos bonificación, por cantidad) y las entregas.</summary>
    Public ReadOnly Property vTotalImporteContrato As Decimal
        Get
            Return lstContratoServicio.FindAll(Function(x) x.EstadoFila <> "D").Sum(Function(x) (x.importe - x.bonificacion) * x.cantidad) +
                   lstContratoEntrega.FindAll(Function(x) x.EstadoFila <> "D").Sum(Function(x) x.importe)
        End Get
    End Property

    ''' <summary>El contrato que este renueva (adicional contrato_renovado_id).</summary>
    Public ReadOnly Property vContratoRenovado As contrato
        Get
            Dim c As New contrato
            c.Fill(CInt(Val(getAdicional("contrato_renovado_id"))), ClsVariablesSesion.Instancia.getConn)
            Return c
        End Get
    End Property

    ''' <summary>Las entregas: días, horario y domicilio.</summary>
    Public ReadOnly Property vEntrega As String
        Get
            Return String.Join("; ", lstContratoEntrega.FindAll(Function(x) x.EstadoFila <> "D").Select(Function(x) x.modalidad & " " & Format(x.horario, "HH:mm") & " " & x.ClienteSucursal.direccion))
        End Get
    End Property

    Public ReadOnly Property vServicios As String
        Get
            Return String.Join(", ", lstContratoServicio.FindAll(Function(x) x.EstadoFila <> "D").Select(Function(x) x.cantidad & " " & x.vServicio))
        End Get
    End Property

End Class

Partial Public Class contrato_servicio

    ''' <summary>Importe antes de editar, para el registro de cambios de precio.</summary>
    <TablaDB.NoColumna>
    Public Property vPrecioAntAux As Decimal

    Public ReadOnly Property vServicio As String
        Get
            Return If(descripcion <> "", descripcion, Servicio.descripcion)
        End Get
    End Property

    Public Property Contrato As contrato
        Get
            Return Ref(Of contrato)(NameOf(contrato_id))
        End Get
        Set(value As contrato)
            SetCache(value)
        End Set
    End Property

    Public Shared Function FillListByServicio(servicio_id As Integer, conn As MySqlConnection) As List(Of contrato_servicio)
        Return FillListBy(Of contrato_servicio)(conn, "servicio_id", servicio_id)
    End Function

    ''' <summary>Cuántos contratos tienen el servicio.</summary>
    Public Shared Function getCantidad(servicio_id As Integer, conn As MySqlConnection) As Integer
        Return FillListByServicio(servicio_id, conn).Count
    End Function

End Class

Partial Public Class contrato_entrega

    Public Property ClienteSucursal As cliente_sucursal
        Get
            Return Ref(Of cliente_sucursal)(NameOf(cliente_sucursal_id))
        End Get
        Set(value As cliente_sucursal)
            SetCache(value)
        End Set
    End Property

    ''' <summary>Los días de la modalidad ("LUNES,MIERCOLES") como DayOfWeek.</summary>
    Public ReadOnly Property vModalidadDays As List(Of DayOfWeek)
        Get
            Dim dias = ClsEnumerados.Instancia.lstDiasSemana
            Return (If(modalidad, "")).Split(","c).Select(Function(d) dias.IndexOf(d.Trim.ToUpper)).Where(Function(i) i >= 0).Select(Function(i) CType((i + 1) Mod 7, DayOfWeek)).ToList
        End Get
    End Property

End Class
