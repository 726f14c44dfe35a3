Imports MySql.Data.MySqlClient

''' <summary>Configuración de las gift cards: si se emiten y con qué servicio se venden.</summary>
Partial Public Class ClsGiftCard
    ''' <summary>Las gift cards están activas cuando el parámetro "GIFT CARD ACTIVO" vale 1.</summary>
    Public Shared ReadOnly Property Activo As Boolean
        Get
            Return parametro.GetValor("GIFT CARD ACTIVO", "0", "1=Se emiten y se aceptan gift cards. 0=No.", ClsEnumerados.Acceso.Administrador, "VENTA") = "1"
        End Get
    End Property

    ''' <summary>El servicio cuyas líneas de venta emiten gift cards (parámetro "GIFT CARD SERVICIO EMISION"); Nothing si no hay.</summary>
    Public Shared ReadOnly Property ServicioEmision As servicio
        Get
            Dim id = Val(parametro.GetValor("GIFT CARD SERVICIO EMISION", "0", "Id del servicio con que se venden las gift cards.", ClsEnumerados.Acceso.Administrador, "VENTA"))
            If id = 0 Then Return Nothing
            Return ClsEnumerados.Instancia.lstServicio.Find(Function(s) s.id = id)
        End Get
    End Property
End Class

Partial Public Class proceso



End Class

Partial Public Class log


End Class

Partial Public Class moneda





End Class

Partial Public Class libro_diario


    ''' <summary>Un renglón del asiento de un comprobante.</summary>
    Public Sub New(cuenta_id As Integer, debe As Decimal, haber As Decimal, conciliado As Boolean, fecha As Date, proceso_id As Integer,
                   entidad_id As Integer, moneda_id As Integer, sucursal_id As Integer, real As Boolean, comprobante As String)
        Me.New(cuenta_id, debe, haber, conciliado, fecha, proceso_id, entidad_id, moneda_id, real, comprobante)
        Me.sucursal_id = sucursal_id
    End Sub


    ''' <summary>Un renglón del asiento de un comprobante, de la sucursal de la sesión.</summary>
    Public Sub New(cuenta_id As Integer, debe As Decimal, haber As Decimal, conciliado As Boolean, fecha As Date, proceso_id As Integer,
                   entidad_id As Integer, moneda_id As Integer, real As Boolean, comprobante As String)
        Me.cuenta_id = cuenta_id
        Me.debe = debe
        Me.haber = haber
        Me.conciliado = conciliado
        Me.fecha = fecha
        Me.proceso_id = proceso_id
        Me.entidad_id = entidad_id
        Me.moneda_id = moneda_id
        Me.reg_real = real
        Me.comprobante = If(comprobante, "")
        Me.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
    End Sub



End Class

Partial Public Class factura_linea
    Private _ChequeMovimiento As cheque_movimiento
    Private _LibroDiario As libro_diario
    Private _FacturaLinea As factura_linea





    ''' <summary>La parte de IVA y de impuesto suntuario incluida en un importe final de la línea.</summary>
    Private Function Parte(importe As Decimal, tasa As Decimal) As Decimal
        Dim divisor = 100 + iva + suntuario
        Return If(divisor = 0, 0, importe * tasa / divisor)
    End Function






End Class

Partial Public Class prefactura_linea

End Class

Partial Public Class factura
End Class

Partial Public Class factura





End Class

Partial Public Class pto_vta
End Class

Partial Public Class producto_stk
End Class

Partial Public Class movimiento
End Class

Partial Public Class producto_cantidad
End Class

Partial Public Class impuesto
    Public Property porcentaje As Decimal

End Class

Partial Public Class factura


End Class

Partial Public Class prefactura
End Class

Partial Public Class factura_linea
End Class

Partial Public Class pago
End Class

Partial Public Class libro_diario
    ''' <summary>
    ''' Saldo (debe menos haber) de una cuenta para una entidad hasta la fecha (sin fecha, todo). Con conciliado, sólo los
    ''' renglones conciliados o no conciliados; con sucursales, sólo esas; sin ellas, la de la sesión salvo todasLasSucursales.
    ''' Se suman además los renglones de asientosSinGuardar de esa cuenta y entidad.
    ''' </summary>
    Public Shared Function getSaldoAFecha(conn As MySqlConnection, cuenta_id As Integer, fecha As Date, todasLasSucursales As Boolean, entidad_id As Integer,
                                          conciliado As Boolean?, sucursales As List(Of Integer), asientosSinGuardar As List(Of libro_diario)) As Decimal
        Dim sql As New Text.StringBuilder("SELECT COALESCE(SUM(debe - haber), 0) FROM libro_diario WHERE cuenta_id = @cuenta AND entidad_id = @entidad")
        Using cmd As New MySqlCommand With {.Connection = conn, .Transaction = ClsVariablesSesion.Instancia.getTrnActiva}
            cmd.Parameters.AddWithValue("@cuenta", cuenta_id)
            cmd.Parameters.AddWithValue("@entidad", entidad_id)
            If fecha <> Nothing AndAlso fecha <> Date.MinValue Then
                sql.Append(" AND fecha <= @fecha")
                cmd.Parameters.AddWithValue("@fecha", fecha)
            End If
            If conciliado.HasValue Then
                sql.Append(" AND conciliado = @conciliado")
                cmd.Parameters.AddWithValue("@conciliado", conciliado.Value)
            End If
            If sucursales Is Nothing AndAlso Not todasLasSucursales Then sucursales = New List(Of Integer) From {ClsVariablesSesion.Instancia.Sucursal.id}
            If sucursales IsNot Nothing AndAlso sucursales.Any Then
                sql.Append(" AND sucursal_id IN (" & String.Join(", ", sucursales.Select(Function(s, i) "@suc" & i)) & ")")
                For i = 0 To sucursales.Count - 1
                    cmd.Parameters.AddWithValue("@suc" & i, sucursales(i))
                Next
            End If
            cmd.CommandText = sql.ToString
            Dim saldo = CDec(cmd.ExecuteScalar)
            If asientosSinGuardar IsNot Nothing Then
                saldo += asientosSinGuardar.Where(Function(l) l.id = 0 AndAlso l.cuenta_id = cuenta_id AndAlso l.entidad_id = entidad_id).Sum(Function(l) l.v_Importe)
            End If
            Return saldo
        End Using
    End Function
End Class

Partial Public Class factura
End Class

Partial Public Class producto

End Class

Partial Public Class factura_linea
End Class

Partial Public Class servicio
    ''' <summary>Código fijo con que el programa reconoce un servicio (por ejemplo la seña, SRVSENIA-CLI).</summary>
    Public Property codigo As String

    Public ReadOnly Property CuentaContable As cuenta
        Get
            Return Cuenta
        End Get
    End Property


    Public ReadOnly Property isSenia As Boolean
        Get
            Return vEsTipo("SENIA")
        End Get
    End Property
End Class

Partial Public Class factura
End Class

Partial Public Class pago

End Class
