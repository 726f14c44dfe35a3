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

    ''' <summary>Debe menos haber.</summary>
    Public ReadOnly Property v_Importe As Decimal
        Get
            Return debe - haber
        End Get
    End Property

    ''' <summary>Guarda todos los renglones del asiento: los nuevos (id 0) se insertan y los demás se actualizan.</summary>
    Public Shared Sub AsientoContableTodo(lst As List(Of libro_diario), conn As MySqlConnection, trn As MySqlTransaction)
        For Each l In lst
            If l.id = 0 Then l.Insert(conn, trn) Else l.Update(conn, trn)
        Next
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
    ''' <summary>La línea de factura que la línea devuelve o aplica (adicional factura_linea_id); vacía si no hay.</summary>
    Public ReadOnly Property vFacturaLineaOrigen As factura_linea
        Get
            Dim fl As New factura_linea
            Dim id = Val(getAdicional("factura_linea_id"))
            If id > 0 Then fl.FillByfactura_linea(CInt(id), ClsVariablesSesion.Instancia.getConn)
            Return fl
        End Get
    End Property

    ''' <summary>La línea de la factura a la que se hace la nota de crédito (la misma línea de origen).</summary>
    Public ReadOnly Property vFacturaLineaDeNota As factura_linea
        Get
            Return vFacturaLineaOrigen
        End Get
    End Property
End Class

Partial Public Class factura
End Class

Partial Public Class factura





End Class

Partial Public Class pto_vta
End Class

Partial Public Class producto_stk
    ''' <summary>La unidad está en stock si no se vendió y, dado un depósito (o su id), si su último movimiento es en ese depósito.</summary>
    Public ReadOnly Property isStock(Optional dep As Object = Nothing) As Boolean
        Get
            If vendido Then Return False
            Dim depId = If(TypeOf dep Is deposito, DirectCast(dep, deposito).id, CInt(Val(If(dep, 0))))
            If depId = 0 Then Return True
            Dim ultimo = FillListBy(Of movimiento)(ClsVariablesSesion.Instancia.getConn, "producto_stk_id", id).OrderByDescending(Function(m) m.fechahora).FirstOrDefault
            Return ultimo IsNot Nothing AndAlso ultimo.deposito_id = depId
        End Get
    End Property
End Class

Partial Public Class movimiento
    ''' <summary>Corre un segundo la hora del movimiento guardado, para que quede después del anterior de la misma unidad.</summary>
    Public Sub IncrementarSegundos(conn As MySqlConnection, trn As MySqlTransaction)
        fechahora = fechahora.AddSeconds(1)
        Update(conn, trn)
    End Sub
End Class

Partial Public Class producto_cantidad
    <TablaDB.NoColumna> Public Property v_prefactura_linea_nueva As Boolean
    <TablaDB.NoColumna> Public Property v_orden_linea_id As Integer
    <TablaDB.NoColumna> Public Property v_orden_linea_nueva As Boolean
End Class

Partial Public Class impuesto
    Public Property nombre As String
    Public Property tipo As String
    Public Property porcentaje As Decimal
    Public Property cuenta_id As Integer

    ''' <summary>La cuenta contable del impuesto (IVA, SUNTUARIO...) de ese tipo (DEBITO o CREDITO) y tasa; 0 si no hay.</summary>
    Public Shared Function getCuentaId(nombre As String, tipo As String, porcentaje As Decimal) As Integer
        Dim imp = FillListBy(Of impuesto)(ClsVariablesSesion.Instancia.getConn, "nombre", nombre, "tipo", tipo).Find(Function(i) i.porcentaje = porcentaje)
        Return If(imp Is Nothing, 0, imp.cuenta_id)
    End Function
End Class

Partial Public Class factura


    ''' <summary>Deja cargadas las líneas y los pagos de cada factura; con las líneas ya leídas, reparte esas.</summary>
    Public Shared Function CargarRelaciones(lst As List(Of factura), Optional lineas As List(Of factura_linea) = Nothing, Optional conPagos As Boolean = True) As List(Of factura)
        For Each f In lst
            f.lst_FacturaLinea = If(lineas Is Nothing, f.lst_FacturaLinea, lineas.FindAll(Function(l) l.factura_id = f.id))
            If conPagos Then f.lst_Pago = f.lst_Pago
        Next
        Return lst
    End Function
End Class

Partial Public Class prefactura
    ''' <summary>Deja cargadas las líneas y los pagos de cada prefactura; con las líneas ya leídas, reparte esas.</summary>
    Public Shared Function CargarRelaciones(lst As List(Of prefactura), lineas As List(Of prefactura_linea)) As List(Of prefactura)
        For Each p In lst
            p.lst_PrefacturaLinea = If(lineas Is Nothing, p.lst_PrefacturaLinea, lineas.FindAll(Function(l) l.prefactura_id = p.id))
            p.lst_PrefacturaPago = p.lst_PrefacturaPago
        Next
        Return lst
    End Function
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
    Public ReadOnly Property v_CodigoBarra As String
        Get
            Return cod_bar
        End Get
    End Property

    ''' <summary>Código y descripción, como "7790001 - YERBA 1KG".</summary>
    Public ReadOnly Property vCodDesc As String
        Get
            Return cod_bar & " - " & descripcion
        End Get
    End Property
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

    ''' <summary>Si el servicio es de ese tipo (SENIA, GARANTIA...).</summary>
    Public Function vEsTipo(tipoBuscado As String) As Boolean
        Return String.Equals(If(tipo, "").Trim, tipoBuscado, StringComparison.OrdinalIgnoreCase)
    End Function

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
