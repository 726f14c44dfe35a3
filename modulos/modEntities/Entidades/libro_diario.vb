Imports MySql.Data.MySqlClient

Partial Public Class libro_diario
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cheque_movimiento_id As Integer
    Public Property ChequeMovimiento As cheque_movimiento
        Get
            Return Ref(Of cheque_movimiento)(NameOf(cheque_movimiento_id))
        End Get
        Set(value As cheque_movimiento)
            SetRef(NameOf(cheque_movimiento_id), value)
        End Set
    End Property
    Public Property Cuenta As cuenta
        Get
            Return Ref(Of cuenta)(NameOf(cuenta_id))
        End Get
        Set(value As cuenta)
            SetRef(NameOf(cuenta_id), value)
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
    ''' <summary>La línea del libro de IVA del asiento; una nueva si no tiene.</summary>
    Public Property Libro_Iva_Linea As libro_iva_linea
        Get
            Return Cache(Function() If(If(id = 0, Nothing, FillListBy(Of libro_iva_linea)(Nothing, "libro_diario_id", id).FirstOrDefault), New libro_iva_linea))
        End Get
        Set(value As libro_iva_linea)
            SetCache(value)
        End Set
    End Property
    Public Property comprobante As String
    Public Property conciliado As Boolean
    Public Property cuenta_id As Integer
    Public Property cuota As Integer
    Public Property cuotas As Integer
    Public Property debe As Decimal
    Public Property entidad_id As Integer
    Public Property group_concat_id As String
    Public Property haber As Decimal
    Public Property moneda_id As Integer
    Public Property proceso_id As Integer
    Public Property sucursal_id As Integer
    Public Property vencimiento As Date
    ''' <summary>La conciliación bancaria del asiento; una nueva si no tiene.</summary>
    Public ReadOnly Property Banco_Conciliacion As banco_conciliacion
        Get
            Return Cache(Function() If(If(id = 0, Nothing, FillListBy(Of banco_conciliacion)(Nothing, "libro_diario_id", id).FirstOrDefault), New banco_conciliacion))
        End Get
    End Property
    Public Property Moneda As moneda
        Get
            Return Ref(Of moneda)(NameOf(moneda_id))
        End Get
        Set(value As moneda)
            SetRef(NameOf(moneda_id), value)
        End Set
    End Property
    Public Property movimiento_tipo_id As Integer
    ''' <summary>Los asientos del proceso, en su orden.</summary>
    Public Shared Function FillListByProceso(proceso_id As Integer, conn As MySqlConnection) As List(Of libro_diario)
        Return FillListBy(Of libro_diario)(conn, "proceso_id", proceso_id)
    End Function

    Public Property fecha As Date

    Public Shared Function FillListByProcesoIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of libro_diario)
        Return FillListBy(Of libro_diario)(conn, "proceso_id", ids)
    End Function

    ''' <summary>Los asientos de los comprobantes dados, de la entidad (0: todas), la cuenta (0: todas) y las sucursales (Nothing: todas).</summary>
    Public Shared Function FillListByComprobantes(comprobantes As List(Of String), conn As MySqlConnection, entidad_id As Integer,
                                                  Optional cuenta_id As Integer = 0, Optional lstSucursalId As List(Of Integer) = Nothing) As List(Of libro_diario)
        If comprobantes Is Nothing OrElse comprobantes.Count = 0 Then Return New List(Of libro_diario)
        Return FillListWhere(Of libro_diario)(conn, "comprobante IN (@p0) AND (@p1 = 0 OR entidad_id = @p1) AND (@p2 = 0 OR cuenta_id = @p2) AND (@p3 = 0 OR sucursal_id IN (@p4)) ORDER BY id",
                                              comprobantes, entidad_id, cuenta_id, If(lstSucursalId Is Nothing, 0, 1), If(lstSucursalId, New List(Of Integer)))
    End Function

    ''' <summary>Si el asiento es del registro real (el de la factura que lo generó).</summary>
    Public Property reg_real As Boolean = True

    Public Sub New()
    End Sub

    ''' <summary>Un asiento de la sucursal de la sesión.</summary>
    Public Sub New(cuenta_id As Integer, debe As Decimal, haber As Decimal, conciliado As Boolean, fecha As Date, proceso_id As Integer, entidad_id As Integer,
                   moneda_id As Integer, real As Boolean, comprobante As String, Optional cuota As Integer = 0, Optional cuotas As Integer = 0)
        Me.New(cuenta_id, debe, haber, conciliado, fecha, proceso_id, entidad_id, moneda_id, ClsVariablesSesion.Instancia.Sucursal.id, real, comprobante, cuota, cuotas)
    End Sub

    ''' <summary>Un asiento: cuenta, debe, haber, conciliado, fecha, proceso, entidad, moneda, sucursal, registro real, comprobante y cuota.</summary>
    Public Sub New(cuenta_id As Integer, debe As Decimal, haber As Decimal, conciliado As Boolean, fecha As Date, proceso_id As Integer, entidad_id As Integer,
                   moneda_id As Integer, sucursal_id As Integer, real As Boolean, comprobante As String, Optional cuota As Integer = 0, Optional cuotas As Integer = 0)
        Me.cuenta_id = cuenta_id
        Me.debe = debe
        Me.haber = haber
        Me.conciliado = conciliado
        Me.fecha = fecha
        Me.proceso_id = proceso_id
        Me.entidad_id = entidad_id
        Me.moneda_id = moneda_id
        Me.sucursal_id = sucursal_id
        Me.reg_real = real
        Me.comprobante = If(comprobante, "")
        Me.cuota = cuota
        Me.cuotas = cuotas
    End Sub

    ''' <summary>Debe menos haber.</summary>
    Public ReadOnly Property v_Importe As Decimal
        Get
            Return debe - haber
        End Get
    End Property

    ''' <summary>Haber menos debe.</summary>
    Public ReadOnly Property v_ImporteAcreedor As Decimal
        Get
            Return haber - debe
        End Get
    End Property

    ''' <summary>Debe menos haber, en pesos.</summary>
    Public ReadOnly Property v_ImportePeso As Decimal
        Get
            Return If(moneda_id = 0, v_Importe, Moneda.Cotizar(v_Importe))
        End Get
    End Property

    ''' <summary>
    ''' El saldo (debe - haber) de la cuenta para la entidad (0: todas) hasta la fecha (Date.MinValue: sin límite), en la sucursal de la sesión,
    ''' en las sucursales dadas o en todas; soloConciliados (True) cuenta solo los asientos conciliados.
    ''' </summary>
    Public Shared Function getSaldoAFecha(conn As MySqlConnection, cuenta_id As Integer, fecha As Date, todasLasSucursales As Boolean, entidad_id As Integer,
                                          soloConciliados As Boolean?, sucursales_id As List(Of Integer), moneda_id As Object) As Decimal
        Dim sucs = If(todasLasSucursales, Nothing, If(sucursales_id IsNot Nothing AndAlso sucursales_id.Count > 0, sucursales_id, New List(Of Integer) From {ClsVariablesSesion.Instancia.Sucursal.id}))
        Dim sql = "SELECT COALESCE(SUM(debe - haber), 0) FROM libro_diario WHERE cuenta_id = @p0 AND (@p1 = 0 OR entidad_id = @p1) AND (@p2 = 0 OR conciliado = 1)" &
                  If(fecha <= #1/1/1900#, "", " AND fecha < @p3") & If(sucs Is Nothing, "", " AND sucursal_id IN (@p4)")
        Using cmd = Comando(sql, conn, ClsVariablesSesion.Instancia.getTrnActiva, {cuenta_id, entidad_id, If(soloConciliados.GetValueOrDefault, 1, 0), fecha.Date.AddDays(1), If(sucs, New List(Of Integer) From {0})})
            Return CDec(cmd.ExecuteScalar)
        End Using
    End Function

    ''' <summary>El crédito a favor de la entidad en la cuenta (haber - debe) hasta la fecha (Nothing: hoy incluido), en las sucursales dadas (Nothing: todas).</summary>
    Public Shared Function getCreditoAFavorDisponible(conn As MySqlConnection, cuenta_id As Integer, entidad_id As Integer, fecha As Date?, sucursales_id As List(Of Integer)) As Decimal
        Return -getSaldoAFecha(conn, cuenta_id, If(fecha, Date.MinValue), sucursales_id Is Nothing OrElse sucursales_id.Count = 0, entidad_id, Nothing, sucursales_id, Nothing)
    End Function

    ''' <summary>Guarda un asiento: las líneas deben balancear (debe = haber); las que no tienen fecha llevan la de hoy.</summary>
    Public Shared Sub AsientoContable(lineas As List(Of libro_diario), conn As MySqlConnection, trn As MySqlTransaction)
        If Math.Round(lineas.Sum(Function(l) l.debe), 2) <> Math.Round(lineas.Sum(Function(l) l.haber), 2) Then
            Throw New Exception("El asiento contable no balancea: debe " & lineas.Sum(Function(l) l.debe).ToString("0.00") & ", haber " & lineas.Sum(Function(l) l.haber).ToString("0.00") & ".")
        End If
        For Each l In lineas
            If l.fecha <= #1/1/1900# Then l.fecha = ClsVariablesSesion.Instancia.FechaHoy
            l.InsertUpdate(conn, trn)
        Next
    End Sub

    ''' <summary>Guarda todas las líneas del asiento (como AsientoContable).</summary>
    Public Shared Sub AsientoContableTodo(lineas As List(Of libro_diario), conn As MySqlConnection, trn As MySqlTransaction)
        AsientoContable(lineas, conn, trn)
    End Sub

    Public ReadOnly Property vEntidadAyN As String
        Get
            Return Entidad.ApeyNom
        End Get
    End Property

    Public ReadOnly Property vVencimiento As Date
        Get
            Return vencimiento
        End Get
    End Property

End Class
