Imports modEntities

''' <summary>Stock por cantidad: existencias por producto y depósito (producto_cantidad) y sus movimientos (movimiento_cantidad).</summary>
Public Class ClsProductoCantidad
    Inherits ClsMain

    Public Property Factura As factura
    Public Property Prefactura As prefactura

    ''' <summary>Mensaje de la última búsqueda cuando el producto no se comercializa en la sucursal.</summary>
    Public Property strProductoPerteneceComercializacion As String = ""

#Region "Código de balanza"
    Public Shared ReadOnly Property UsaCodigoBalanza As Boolean
        Get
            Return parametro.GetValor("USA CODIGO BALANZA", "0", "1=Los códigos de barra que empiezan con el prefijo de balanza traen el producto y su peso o precio.") = "1"
        End Get
    End Property

    Public Shared ReadOnly Property PrefijoCodigoBalanza As String
        Get
            Return parametro.GetValor("PREFIJO CODIGO BALANZA", "20", "Prefijo de los códigos de barra emitidos por la balanza.")
        End Get
    End Property

    Public Shared ReadOnly Property LongitudCodigoProducto As Integer
        Get
            Return CInt(parametro.GetValor("LONGITUD CODIGO PRODUCTO BALANZA", "5", "Cantidad de dígitos del código de producto dentro del código de balanza."))
        End Get
    End Property

    Public Shared ReadOnly Property LongitudCodigoBarra As Integer
        Get
            Return CInt(parametro.GetValor("LONGITUD CODIGO BARRA BALANZA", "13", "Cantidad de dígitos del código de barra de balanza."))
        End Get
    End Property

    Public Shared ReadOnly Property LongitudPrecioPeso As Integer
        Get
            Return CInt(parametro.GetValor("LONGITUD PRECIO PESO BALANZA", "5", "Cantidad de dígitos del peso o precio dentro del código de balanza."))
        End Get
    End Property

    Public Shared ReadOnly Property CodigoBarraContienePeso As Boolean
        Get
            Return parametro.GetValor("CODIGO BALANZA CONTIENE PESO", "1", "1=El código de balanza trae el peso en gramos. 0=Trae el precio.") = "1"
        End Get
    End Property

    Public Shared ReadOnly Property UsaProductoCantidadDecimales As Boolean
        Get
            Return cfg_Configuracion.Param_PRODUCTO_CANTIDAD_CON_DECIMALES = "SI"
        End Get
    End Property

    ''' <summary>Dígito verificador EAN de un código completo (se calcula sobre todos los dígitos salvo el último).</summary>
    Public Shared Function GenerarValidacionCodigo(codigoEAN As String) As Integer
        Dim cuerpo = codigoEAN.Substring(0, codigoEAN.Length - 1)
        Dim suma As Integer = 0
        For i As Integer = 0 To cuerpo.Length - 1
            Dim digito = CInt(cuerpo.Substring(cuerpo.Length - 1 - i, 1))
            suma += If(i Mod 2 = 0, digito * 3, digito)
        Next
        Return (10 - (suma Mod 10)) Mod 10
    End Function
#End Region

    ''' <summary>
    ''' Busca el producto por código de barra o código (o por código de balanza) y devuelve su existencia en el depósito,
    ''' con la cantidad a vender en v_CantidadSeleccionada. Devuelve Nothing con el motivo en strMensaje cuando no lo encuentra.
    ''' </summary>
    Public Function BuscarProductoCantidad(codigoIngresado As String, deposito_id As Integer, Optional ByRef strMensaje As String = "",
                                           Optional soloConStock As Boolean = False, Optional lista_precio As lista_precio = Nothing) As producto_cantidad
        strProductoPerteneceComercializacion = ""
        Dim codigo = codigoIngresado.Trim
        Dim cantidad As Decimal = 1
        If UsaCodigoBalanza AndAlso codigo.Length = LongitudCodigoBarra AndAlso codigo.StartsWith(PrefijoCodigoBalanza) Then
            Dim valor = CDec(codigo.Substring(PrefijoCodigoBalanza.Length + LongitudCodigoProducto, LongitudPrecioPeso))
            codigo = codigo.Substring(PrefijoCodigoBalanza.Length, LongitudCodigoProducto).TrimStart("0"c)
            cantidad = If(CodigoBarraContienePeso, valor / 1000D, -valor)
        End If

        Dim idNum As Integer = 0
        Integer.TryParse(codigo, idNum)
        Dim prod As producto = producto.FillListWhere(Of producto)(getConn, "cod_bar = @p0 OR id = @p1 ORDER BY cod_bar = @p0 DESC", codigo, idNum).FirstOrDefault
        If prod Is Nothing Then
            strMensaje = "No se encontró el producto " & codigoIngresado
            Return Nothing
        End If
        If prod.vDadoDeBajo Then
            strProductoPerteneceComercializacion = "El producto " & prod.descripcion & " está dado de baja."
            strMensaje = strProductoPerteneceComercializacion
            Return Nothing
        End If

        Dim pc As producto_cantidad = prod.v_ProductoCantidadSucursalDeposito(deposito_id)
        If pc Is Nothing Then pc = New producto_cantidad With {.producto_id = prod.id, .deposito_id = deposito_id}
        pc.Producto = prod
        If cantidad < 0 Then cantidad = Math.Round(-cantidad / If(prod.vPrecioVta = 0, 1D, prod.vPrecioVta), 3)
        If soloConStock AndAlso pc.cantidad < cantidad Then
            strMensaje = "No hay stock suficiente de " & prod.descripcion
            Return Nothing
        End If
        pc.v_CantidadSeleccionada = cantidad
        Return pc
    End Function

    ''' <summary>
    ''' Mueve el stock de las líneas de producto de la factura: VENTA y ND egresan, NC ingresa; deposito_id distinto de 0
    ''' reemplaza el depósito de las líneas.
    ''' </summary>
    Public Sub ActualizarStockYMovimientos(accion As String, deposito_id As Integer)
        Dim tipo As String = If(accion = "NC", "INGRESO", "EGRESO")
        Dim estado As String = If(accion = "NC", "NC-INGRESO", If(accion = "ND", "ND-EGRESO", accion))
        Dim lst As New List(Of producto_cantidad)
        For Each fl In Factura.lst_FacturaLinea.FindAll(Function(x) x.EstadoFila <> "D" AndAlso x.producto_id > 0 AndAlso x.producto_stk_id = 0 AndAlso Not x.v_PendienteStock)
            Dim dep = deposito_id
            If dep = 0 Then dep = If(fl.deposito_id > 0, fl.deposito_id, fl.v_deposito_id)
            If dep = 0 Then dep = DepositoPorDefecto()
            lst.Add(New producto_cantidad With {.producto_id = fl.producto_id, .deposito_id = dep, .cantidad = fl.cantidad, .v_factura_linea_id = fl.id})
        Next
        ActualizarStock(tipo, estado, False, lst, Factura, Nothing, Nothing, True)
    End Sub

    ''' <summary>
    ''' Mueve el stock de las líneas de la prefactura: con usarDeposito las mueve en deposito_id, si no en el depósito de cada línea.
    ''' tipo vacío es el reingreso (lo inverso de la venta). Las líneas ya borradas también se mueven: es lo que la prefactura reservaba.
    ''' </summary>
    Public Sub ActualizarStockYMovimientosPrefactura(accion As String, deposito_id As Integer, usarDeposito As Boolean, tipo As String)
        If String.IsNullOrEmpty(tipo) Then tipo = "INGRESO"
        Dim lst As New List(Of producto_cantidad)
        For Each pl In Prefactura.lst_PrefacturaLinea.FindAll(Function(x) x.producto_id > 0)
            Dim dep = If(usarDeposito, deposito_id, pl.deposito_id)
            If dep = 0 Then dep = DepositoPorDefecto()
            lst.Add(New producto_cantidad With {.producto_id = pl.producto_id, .deposito_id = dep, .cantidad = pl.cantidad, .v_prefactura_linea_id = pl.id})
        Next
        ActualizarStock(tipo, accion, False, lst, Prefactura, Nothing, Nothing, True)
    End Sub

    Private Shared Function DepositoPorDefecto() As Integer
        Dim sucursalId = ClsVariablesSesion.Instancia.Sucursal.id
        Dim primero = deposito.FillListBy(Of deposito)(Nothing, "sucursal_id", sucursalId).FirstOrDefault
        Return CInt(parametro.GetValor("Deposito por Defecto", If(primero Is Nothing, "0", primero.id.ToString), "Deposito predeterminado de la sucursal", sucursalId))
    End Function

    ''' <summary>
    ''' Suma (INGRESO) o resta (EGRESO) la cantidad de cada elemento a la existencia de su producto y depósito, y registra
    ''' un movimiento_cantidad con el estado (o el tipo, si el estado viene vacío) ligado al comprobante (factura, prefactura
    ''' o contrato), y a la del lote que nombre (npProductoLoteId). Todo en la conexión y transacción de la sesión. Un error se agrega a strErrores y se relanza.
    ''' </summary>
    Public Shared Sub ActualizarStock(tipo As String, estado As String, esAjuste As Boolean, lst As List(Of producto_cantidad), comprobante As Object,
                                      Optional actualizaExistencia As Boolean = True, Optional origen_id As Integer = 0, Optional usaTrnSesion As Boolean = True,
                                      Optional deposito_destino_id As Integer = 0, Optional observacion As String = Nothing,
                                      Optional ByRef strErrores As String = "", Optional usuario As usuario = Nothing)
        Dim conn = ClsVariablesSesion.Instancia.getConn
        Dim trn = ClsVariablesSesion.Instancia.getTrn
        Dim signo As Decimal = If(tipo = "INGRESO", 1D, -1D)
        Dim estadoId = movimiento_estado.getIdEstado(If(String.IsNullOrEmpty(estado), tipo, estado), tipo)
        Dim usuarioId = If(usuario IsNot Nothing, usuario.id, ClsVariablesSesion.Instancia.Usuario.id)
        Try
            For Each pc In lst
                If pc.producto_id = 0 OrElse pc.cantidad = 0 Then Continue For
                producto_cantidad.ActualizarStkCantidad(conn, trn, pc.producto_id, signo * pc.cantidad, pc.deposito_id)
                ' El lote que nombra (npProductoLoteId) también suma o resta la cantidad.
                Dim lote As New producto_lote
                If pc.npProductoLoteId > 0 AndAlso lote.Fill(pc.npProductoLoteId, conn) Then
                    lote.cantidad += signo * pc.cantidad
                    lote.Update(conn, trn)
                End If
                Dim mc As New movimiento_cantidad With {
                    .producto_id = pc.producto_id,
                    .deposito_id = pc.deposito_id,
                    .cantidad = signo * pc.cantidad,
                    .fechahora = FechaHora,
                    .movimiento_estado_id = estadoId,
                    .usuario_id = usuarioId}
                If TypeOf comprobante Is factura Then
                    mc.factura_id = CType(comprobante, factura).id
                ElseIf TypeOf comprobante Is prefactura Then
                    mc.prefactura_id = CType(comprobante, prefactura).id
                ElseIf TypeOf comprobante Is contrato Then
                    mc.contrato_id = CType(comprobante, contrato).id
                End If
                mc.Insert(conn, trn)
            Next
        Catch ex As Exception
            strErrores &= "Error al actualizar el stock: " & ex.Message & vbNewLine
            Throw
        End Try
    End Sub
End Class
