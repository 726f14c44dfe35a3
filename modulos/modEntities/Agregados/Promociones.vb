Imports MySql.Data.MySqlClient

Partial Public Class parametro
    ''' <summary>El parámetro de ese nombre y sucursal, o Nothing si no existe.</summary>
    Public Shared Function ObtenerParametro(nombre As String, sucursal_id As Integer) As parametro
        Dim p As New parametro
        If p.FillBy(ClsVariablesSesion.Instancia.getConn, "nombre", nombre, "sucursal_id", sucursal_id) Then Return p
        Return Nothing
    End Function
End Class

Partial Public Class producto
    Public Property padre_producto_id As Integer

    ''' <summary>Un clon es la copia de otro producto (su padre), p. ej. las unidades en promoción por pronto consumo.</summary>
    Public ReadOnly Property vEsProductoClon As Boolean
        Get
            Return padre_producto_id <> 0
        End Get
    End Property

    ''' <summary>La cantidad en stock del producto, sumada en todos los depósitos.</summary>
    Public ReadOnly Property vCantidadEnStock As Decimal
        Get
            Using cmd = Comando("SELECT COALESCE(SUM(cantidad), 0) FROM producto_cantidad WHERE producto_id = @p0",
                                ClsVariablesSesion.Instancia.getConn, ClsVariablesSesion.Instancia.getTrnActiva, {id})
                Return CDec(cmd.ExecuteScalar)
            End Using
        End Get
    End Property
End Class

Partial Public Class promocion_linea
    Public ReadOnly Property vCodBarra As String
        Get
            Return If(Producto Is Nothing, "", Producto.cod_bar)
        End Get
    End Property

    ''' <summary>El stock del producto de la línea (el clon de pronto consumo).</summary>
    Public ReadOnly Property vCantidadEnStock As Decimal
        Get
            Return If(producto_id = 0, 0D, Producto.vCantidadEnStock)
        End Get
    End Property

    ''' <summary>El lote con existencia del producto de la línea que vence primero (Nothing si no tiene).</summary>
    Private ReadOnly Property LoteProducto As producto_lote
        Get
            Return Cache(Function() FillListWhere(Of producto_lote)(Nothing, "producto_id = @p0 AND cantidad > 0 ORDER BY vencimiento", producto_id).FirstOrDefault)
        End Get
    End Property

    ''' <summary>El vencimiento del lote del producto de la línea (Date.MinValue si no tiene lote).</summary>
    Public ReadOnly Property vVencimiento As Date
        Get
            Return If(LoteProducto Is Nothing, Date.MinValue, LoteProducto.vencimiento)
        End Get
    End Property

    ''' <summary>Los días que faltan hasta el vencimiento del lote (negativos si ya venció; 0 sin lote).</summary>
    Public ReadOnly Property vDiasVencimiento As Integer
        Get
            Return If(LoteProducto Is Nothing, 0, (vVencimiento.Date - ClsMain.FechaHoy.Date).Days)
        End Get
    End Property
End Class

Partial Public Class promocion
    Public Property cuenta_id As Integer

    ''' <summary>Vigente hoy: no dada de baja, ya empezada y sin fin o con fin desde hoy.</summary>
    Public ReadOnly Property vPromocionActiva As Boolean
        Get
            Return Not vDadaDeBaja AndAlso fecha_inicio <= ClsMain.FechaHora AndAlso (fecha_fin <= #1/1/1900# OrElse fecha_fin >= ClsMain.FechaHoy)
        End Get
    End Property

    ''' <summary>Vuelve a leer la promoción de la base (una nueva queda vacía) y descarta sus líneas en memoria.</summary>
    Public Sub Refresh()
        If id > 0 Then Fill(id, ClsVariablesSesion.Instancia.getConn)
        lstPromocionLinea = Nothing
    End Sub
End Class

Partial Public Class promocion_linea
    Public Property rubro_id As Integer
    Public Property marca_id As Integer

    ''' <summary>El descuento con su tipo: "10 %" o "$ 10,00".</summary>
    Public ReadOnly Property vDescuentoTipo As String
        Get
            If tipo = "IMPORTE" Then Return "$ " & descuento.ToString("0.00")
            Return descuento.ToString("0.##") & " %"
        End Get
    End Property

    ''' <summary>A qué se aplica la línea: el producto, el rubro, la marca o el cupón (y su cliente).</summary>
    Public ReadOnly Property vPara As String
        Get
            If producto_id > 0 Then Return Producto.descripcion
            If rubro_id > 0 Then
                Dim r As New rubro
                Return If(r.Fill(rubro_id, ClsVariablesSesion.Instancia.getConn), "RUBRO " & r.descripcion, "")
            End If
            If marca_id > 0 Then
                Dim m As New marca
                Return If(m.Fill(marca_id, ClsVariablesSesion.Instancia.getConn), "MARCA " & m.descripcion, "")
            End If
            If entidad_id > 0 Then Return "CUPÓN " & codigo & " " & Entidad.ApeyNom
            Return "CUPÓN " & codigo
        End Get
    End Property
End Class

Partial Public Class entidad
    ''' <summary>El usuario de la entidad, activo o no (uno vacío si no tiene).</summary>
    Public ReadOnly Property vUsuarioTodos As usuario
        Get
            Dim u As New usuario
            If Not u.Fill(id, ClsVariablesSesion.Instancia.getConn) Then u = New usuario
            Return u
        End Get
    End Property
End Class
