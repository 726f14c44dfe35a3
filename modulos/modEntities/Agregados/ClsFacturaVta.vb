Imports MySql.Data.MySqlClient

' Miembros que usan ClsFacturaVta y ClsVentaContable.

Partial Public Class ClsMain
    ''' <summary>El primer día del mes de la fecha dada (sin fecha, del mes de hoy).</summary>
    Public Function FirstDay(Optional fecha As Date = Nothing) As Date
        If fecha = Nothing Then fecha = FechaHoy
        Return New Date(fecha.Year, fecha.Month, 1)
    End Function
End Class

Partial Public Class parametro
    ''' <summary>El valor guardado del parámetro, de la sucursal de la sesión o general; "" si no existe. No lo crea.</summary>
    Public Shared Function GetValor(nombre As String, porSucursal As Boolean) As String
        Dim p As New parametro
        Dim sucursalId = If(porSucursal, ClsVariablesSesion.Instancia.Sucursal.id, 0)
        If p.FillBy(ClsVariablesSesion.Instancia.getConn, "nombre", nombre, "sucursal_id", sucursalId) Then Return p.valor
        Return ""
    End Function
End Class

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
    ''' <summary>El tipo de operación del proceso (FACTURA VENTA, ANULACION FACTURA, ...).</summary>
    Public Property categoria As String

    Public Sub New()
    End Sub

    ''' <summary>Un proceso nuevo de la sucursal y el usuario de la sesión, con la hora actual.</summary>
    Public Sub New(categoria As String, Optional comprobante As String = "", Optional fecha As Date = Nothing, Optional observacion As String = "")
        Me.categoria = categoria
        Me.comprobante = If(comprobante, "")
        Me.fecha_operacion = If(fecha = Nothing, ClsMain.FechaHoy, fecha)
        Me.fechahora = ClsMain.FechaHora
        Me.observacion = If(observacion, "")
        Me.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
    End Sub

    Public ReadOnly Property v_CategoriaNombre As String
        Get
            Return categoria
        End Get
    End Property
End Class

Partial Public Class log
    Public Sub New()
    End Sub

    ''' <summary>Un registro de auditoría del usuario de la sesión sobre una tabla.</summary>
    Public Sub New(categoria As String, tabla As String, texto As String)
        Me.Log_categoria = categoria
        Me.tabla = tabla
        Me.log = If(texto, "")
        Me.fechahora = ClsMain.FechaHora
        Me.usuario_id = ClsVariablesSesion.Instancia.Usuario.id
    End Sub

    ''' <summary>Como el anterior, con el id de la fila de la tabla como clave.</summary>
    Public Sub New(categoria As String, tabla As String, id As Integer, texto As String)
        Me.New(categoria, tabla, texto)
        Me.clave = CStr(id)
    End Sub
End Class

Partial Public Class moneda
    Public Sub New()
    End Sub

    ''' <summary>La moneda guardada con ese id.</summary>
    Public Sub New(id As Integer)
        FillBymoneda(id, ClsVariablesSesion.Instancia.getConn)
    End Sub

    ''' <summary>Un importe en esta moneda, pasado a pesos.</summary>
    Public Function Cotizar(importe As Decimal) As Decimal
        Return importe * cotizacion
    End Function

    ''' <summary>Un importe en pesos, pasado a esta moneda.</summary>
    Public Function CotizarDePeso(importe As Decimal) As Decimal
        Return If(cotizacion = 0, importe, importe / cotizacion)
    End Function

    ''' <summary>Un importe en pesos pasado a esta moneda con la cotización que tenía en esa fecha (la guardada es la vigente).</summary>
    Public Function CotizarDePesoAFecha(importe As Decimal, fecha As Date) As Decimal
        Return CotizarDePeso(importe)
    End Function

    ''' <summary>Dos monedas se asientan juntas cuando son la misma.</summary>
    Public Function TienenMismaBase(otra As moneda) As Boolean
        Return otra IsNot Nothing AndAlso otra.id = id
    End Function
End Class

Partial Public Class libro_diario
    Public Property fecha As Date
    Public Property reg_real As Boolean

    Public Sub New()
    End Sub

    ''' <summary>Un renglón del asiento de un comprobante.</summary>
    Public Sub New(cuenta_id As Integer, debe As Decimal, haber As Decimal, conciliado As Boolean, fecha As Date, proceso_id As Integer,
                   entidad_id As Integer, moneda_id As Integer, sucursal_id As Integer, real As Boolean, comprobante As String)
        Me.New(cuenta_id, debe, haber, conciliado, fecha, proceso_id, entidad_id, moneda_id, real, comprobante)
        Me.sucursal_id = sucursal_id
    End Sub

    ''' <summary>Un renglón de cuenta corriente: con su cuota y la cantidad de cuotas.</summary>
    Public Sub New(cuenta_id As Integer, debe As Decimal, haber As Decimal, conciliado As Boolean, fecha As Date, proceso_id As Integer,
                   entidad_id As Integer, moneda_id As Integer, real As Boolean, comprobante As String, cuota As Integer, cuotas As Integer)
        Me.New(cuenta_id, debe, haber, conciliado, fecha, proceso_id, entidad_id, moneda_id, real, comprobante)
        Me.cuota = cuota
        Me.cuotas = cuotas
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

    ''' <summary>Guarda los renglones del asiento que tienen importe.</summary>
    Public Shared Sub AsientoContable(lst As List(Of libro_diario), conn As MySqlConnection, trn As MySqlTransaction)
        AsientoContableTodo(lst.FindAll(Function(l) l.debe <> 0 OrElse l.haber <> 0), conn, trn)
    End Sub
End Class

Partial Public Class factura_linea
    Private _ChequeMovimiento As cheque_movimiento
    Private _LibroDiario As libro_diario
    Private _FacturaLinea As factura_linea

    ''' <summary>El movimiento del cheque que la línea (de una nota de débito por cheque rechazado) lleva al guardarse.</summary>
    Public Property Cheque_Movimiento As cheque_movimiento
        Get
            If _ChequeMovimiento Is Nothing Then _ChequeMovimiento = New cheque_movimiento
            Return _ChequeMovimiento
        End Get
        Set(value As cheque_movimiento)
            _ChequeMovimiento = value
        End Set
    End Property

    ''' <summary>El asiento de origen de la línea (la seña que aplica o el pago a proveedor).</summary>
    Public Property v_LibroDiario As libro_diario
        Get
            If _LibroDiario Is Nothing Then _LibroDiario = New libro_diario
            Return _LibroDiario
        End Get
        Set(value As libro_diario)
            _LibroDiario = value
        End Set
    End Property

    ''' <summary>La línea vendida que esta línea de pre-nota de crédito devuelve.</summary>
    Public Property vFacturaLinea As factura_linea
        Get
            If _FacturaLinea Is Nothing Then _FacturaLinea = New factura_linea
            Return _FacturaLinea
        End Get
        Set(value As factura_linea)
            _FacturaLinea = value
        End Set
    End Property

    ''' <summary>La línea que lleva el descuento de una promoción: tiene promoción y no es producto, servicio ni trabajo.</summary>
    Public ReadOnly Property vEsLineaPromocion As Boolean
        Get
            Return promocion_linea_id > 0 AndAlso producto_id = 0 AndAlso producto_stk_id = 0 AndAlso servicio_id = 0 AndAlso trabajo_precio_id = 0
        End Get
    End Property

    ''' <summary>La parte de IVA y de impuesto suntuario incluida en un importe final de la línea.</summary>
    Private Function Parte(importe As Decimal, tasa As Decimal) As Decimal
        Dim divisor = 100 + iva + suntuario
        Return If(divisor = 0, 0, importe * tasa / divisor)
    End Function

    Public ReadOnly Property v_SubtotalSinBonificacion As Decimal
        Get
            Return cantidad * precio
        End Get
    End Property

    Public ReadOnly Property v_PrecioSinIva As Decimal
        Get
            Return Parte(precio, 100)
        End Get
    End Property

    Public ReadOnly Property v_BonificacionSinIva As Decimal
        Get
            Return Parte(bonificacion, 100)
        End Get
    End Property

    Public ReadOnly Property v_iva_bonificacion As Decimal
        Get
            Return Parte(bonificacion, iva)
        End Get
    End Property

    ''' <summary>El IVA de la línea, en pesos.</summary>
    Public ReadOnly Property v_montoIvaPeso As Decimal
        Get
            Return Parte(Moneda.Cotizar(v_Subtotal), iva)
        End Get
    End Property

    ''' <summary>El impuesto suntuario de la línea, en pesos.</summary>
    Public ReadOnly Property v_montoSuntuarioPeso As Decimal
        Get
            Return Parte(Moneda.Cotizar(v_Subtotal), suntuario)
        End Get
    End Property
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
    ''' <summary>La última prefactura facturada en esta factura; Nothing si no vino de una prefactura.</summary>
    Public ReadOnly Property vUltimaPrefactura As prefactura
        Get
            Return lst_Prefactura.OrderByDescending(Function(p) p.id).FirstOrDefault
        End Get
    End Property
End Class

Partial Public Class factura
    ''' <summary>Tipo de comprobante, letra y número, como "FC B 0001-00000042".</summary>
    Public ReadOnly Property v_PrefijoTipoNro As String
        Get
            Dim prefijo As String
            Select Case tipo_factura.ToUpper
                Case "VENTA" : prefijo = "FC"
                Case "NOTA DE CREDITO" : prefijo = "NC"
                Case "NOTA DE DEBITO" : prefijo = "ND"
                Case Else : prefijo = tipo_factura
            End Select
            Return String.Format("{0} {1} {2}", prefijo, tipo, nro_factura)
        End Get
    End Property

    ''' <summary>El comprobante con que se asientan sus renglones del libro diario.</summary>
    Public ReadOnly Property vNroComprobanteContable As String
        Get
            Return v_PrefijoTipoNro
        End Get
    End Property

    Public ReadOnly Property vTotalFacturaAFecha As Decimal
        Get
            Return v_TotalFactura
        End Get
    End Property

    ''' <summary>Si otro comprobante del mismo tipo, letra y punto de venta ya tiene este número.</summary>
    Public Function nroRepetido(Optional idPropio As Integer = 0) As Boolean
        If idPropio = 0 Then idPropio = id
        Return FillListBy(Of factura)(ClsVariablesSesion.Instancia.getConn, "nro_factura", nro_factura, "tipo", tipo, "tipo_factura", tipo_factura,
                                      "pto_vta_id", pto_vta_id).Exists(Function(f) f.id <> idPropio)
    End Function

    Public Function get_nroRepetido(Optional idPropio As Integer = 0) As Boolean
        Return nroRepetido(idPropio)
    End Function

    ''' <summary>El número que sigue al último de los comprobantes de este tipo con esa letra, sucursal, conciliación y punto de venta.</summary>
    Public Function ReturnLastNro(sucursal_id As Integer, tipo As String, conciliado As Boolean, pto_vta_id As Integer) As Integer
        Dim ultimo = 0
        For Each f In FillListBy(Of factura)(ClsVariablesSesion.Instancia.getConn, "sucursal_id", sucursal_id, "tipo", tipo, "conciliado", conciliado,
                                            "pto_vta_id", pto_vta_id, "tipo_factura", tipo_factura)
            Dim n = Val(If(f.nro_factura, "").Split("-"c).Last)
            If n > ultimo Then ultimo = CInt(n)
        Next
        Return ultimo + 1
    End Function
End Class

Partial Public Class pto_vta
    ''' <summary>Un punto de venta fiscal que imprime en un controlador fiscal (no por web service).</summary>
    Public ReadOnly Property vEsImpresoraFiscal As Boolean
        Get
            Return vEsFiscal AndAlso Not v_FEWebService
        End Get
    End Property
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
    ''' <summary>Una nota de crédito es devolución cuando alguna de sus líneas devuelve un producto.</summary>
    Public ReadOnly Property vEsDevolucion As Boolean
        Get
            Return lst_FacturaLinea.Exists(Function(l) l.EstadoFila <> "D" AndAlso (l.producto_id > 0 OrElse l.producto_stk_id > 0))
        End Get
    End Property

    ''' <summary>La cuenta corriente del primer pago en CTA CTE; vacía si no hay.</summary>
    Public ReadOnly Property vPrimerPagoCtaCte As pago_ctacte
        Get
            Dim p = lst_Pago.Find(Function(x) x.EstadoFila <> "D" AndAlso x.Forma_pago.tipo.ToUpper = "CTA CTE")
            Return If(p Is Nothing, New pago_ctacte, p.PagoCtaCte)
        End Get
    End Property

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
    ''' <summary>El producto de la línea: el de la unidad serializada si la tiene.</summary>
    Public ReadOnly Property vProducto As producto
        Get
            Return If(producto_stk_id > 0, Producto_stk.Producto, Producto)
        End Get
    End Property
End Class

Partial Public Class pago
    ''' <summary>El importe con su recargo (porcentaje).</summary>
    Public ReadOnly Property v_total As Decimal
        Get
            Return importe * (1 + recargo / 100)
        End Get
    End Property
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
    ''' <summary>
    ''' Las letras de comprobante que corresponden a la condición de IVA de la empresa y del cliente: A entre responsables
    ''' inscriptos (o monotributista), B a los demás, C si la empresa no es responsable inscripta; T (ticket) en un punto
    ''' de venta con impresora fiscal si se pide, y X (no fiscal) si se pide.
    ''' </summary>
    Public Shared Function getTipoDeFactura(condicionIvaEmpresa As String, condicionIvaCliente As String, incluyeTicket As Boolean, esImpresoraFiscal As Boolean,
                                            incluyeFiscales As Boolean, incluyeX As Boolean, Optional soloTicket As Boolean = False) As List(Of String)
        Dim lst As New List(Of String)
        Dim empresa = If(condicionIvaEmpresa, "").ToUpper
        Dim cliente = If(condicionIvaCliente, "").ToUpper
        If incluyeTicket AndAlso esImpresoraFiscal Then lst.Add("T")
        If soloTicket AndAlso lst.Any Then Return lst
        If incluyeFiscales Then
            If Not empresa.Contains("INSCRIPTO") Then
                lst.Add("C")
            ElseIf cliente.Contains("INSCRIPTO") OrElse cliente.Contains("MONOTRIBUTO") Then
                lst.Add("A")
            Else
                lst.Add("B")
            End If
        End If
        If incluyeX Then lst.Add("X")
        Return lst
    End Function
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
    ''' <summary>El vencimiento del lote de la línea (adicional), como lo guarda producto_cantidad.</summary>
    Public ReadOnly Property vVencimientoLote As String
        Get
            Return vAdicVencimientoLote
        End Get
    End Property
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
    ''' <summary>Lo pagado: la suma de los pagos vigentes con su recargo.</summary>
    Public ReadOnly Property vTotalPagos As Decimal
        Get
            Return lst_Pago.Where(Function(p) p.EstadoFila <> "D").Sum(Function(p) p.v_total)
        End Get
    End Property
End Class

Partial Public Class pago
    ''' <summary>El recargo del pago, en su moneda.</summary>
    Public ReadOnly Property vRecargoCuota As Decimal
        Get
            Return v_total - importe
        End Get
    End Property

    ''' <summary>El recargo del pago, en pesos.</summary>
    Public ReadOnly Property vRecargoPesos As Decimal
        Get
            Return Forma_pago.Moneda.Cotizar(vRecargoCuota)
        End Get
    End Property
End Class
