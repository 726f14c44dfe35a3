Imports MySql.Data.MySqlClient

Partial Public Class producto_stk
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property cantidad As Decimal
    Public Property deposito_id As Integer
    Public Property lst_PropiedadProducto_stk As List(Of propiedad_producto_stk)
        Get
            Return RefList(Of propiedad_producto_stk)("producto_stk_id")
        End Get
        Set(value As List(Of propiedad_producto_stk))
            SetCache(value)
        End Set
    End Property
    Public Property producto_id As Integer
    Public Property vendido As Boolean
    Public Property rubro_id As Integer
    Public Property DescMarc As String
    Public Property Rubro As rubro
        Get
            Return Ref(Of rubro)(NameOf(rubro_id))
        End Get
        Set(value As rubro)
            SetRef(NameOf(rubro_id), value)
        End Set
    End Property
    Public Property cod_bar As String
    Public Property costo As Decimal
    Public Property es_producto_stk As Boolean
    Public Property iva As Decimal
    Public Property lst_Movimiento As List(Of movimiento)
        Get
            Return RefList(Of movimiento)("producto_stk_id")
        End Get
        Set(value As List(Of movimiento))
            SetCache(value)
        End Set
    End Property
    Public Property marca_id As Integer
    Public Property precio As Decimal
    Public Property serie As String
    Public ReadOnly Property vUltimoDeposito As deposito
        Get
            Return Ref(Of deposito)("deposito_id")
        End Get
    End Property
    ''' <summary>Si la unidad está en stock (no vendida) en el depósito dado (Nothing: en cualquiera).</summary>
    Public Function isStock(Optional deposito As deposito = Nothing) As Boolean
        Return Not vendido AndAlso deposito_id > 0 AndAlso (deposito Is Nothing OrElse deposito.id = deposito_id)
    End Function

    Public Function get_isStock(Optional deposito As deposito = Nothing) As Boolean
        Return isStock(deposito)
    End Function

    ''' <summary>Los cálculos (IVA, costo...) de su producto.</summary>
    Public ReadOnly Property lstProductoCalculo As List(Of producto_calculo)
        Get
            Return Producto.lstProductoCalculo
        End Get
    End Property

    Public Function ObtenerIVA(lst As List(Of producto_calculo), Optional venta As Boolean = True, Optional proveedor_id As Integer = 0, Optional fecha As Date = Nothing, Optional moneda_id As Integer = 0, Optional lista_precio_id As Integer = 0) As Decimal
        Return producto_calculo.Obtener(lst, "IVA", proveedor_id)
    End Function

    Public Function ObtenerSUNTUARIO(lst As List(Of producto_calculo), Optional venta As Boolean = True, Optional proveedor_id As Integer = 0, Optional fecha As Date = Nothing, Optional moneda_id As Integer = 0, Optional lista_precio_id As Integer = 0) As Decimal
        Return producto_calculo.Obtener(lst, "SUNTUARIO", proveedor_id)
    End Function

    Public ReadOnly Property vCostoBruto As Decimal
        Get
            Return If(costo <> 0, costo, Producto.vCostoBruto)
        End Get
    End Property

    ''' <summary>El último movimiento de la unidad (por fecha y hora); uno nuevo si no tiene.</summary>
    Public ReadOnly Property vUltimoMovimiento As movimiento
        Get
            Return If(lst_Movimiento.OrderBy(Function(m) m.fechahora).ThenBy(Function(m) m.id).LastOrDefault, New movimiento)
        End Get
    End Property

    Public Shared Function FillListByIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of producto_stk)
        Return FillListBy(Of producto_stk)(conn, "id", ids)
    End Function

    ''' <summary>Una unidad en stock del producto en el depósito, que no sea ninguna de las excluidas; Nothing si no hay.</summary>
    Public Shared Function BuscarProductoEnStockDeposito(producto_id As Integer, deposito_id As Integer, excluidos As List(Of Integer)) As producto_stk
        Dim ex = If(excluidos, New List(Of Integer)).ToList
        ex.Add(0)
        Return FillListWhere(Of producto_stk)(ClsVariablesSesion.Instancia.getConn, "producto_id = @p0 AND deposito_id = @p1 AND vendido = 0 AND id NOT IN (@p2) ORDER BY id",
                                              producto_id, deposito_id, ex).FirstOrDefault
    End Function

    Public ReadOnly Property v_deposito_id As Integer
        Get
            Return deposito_id
        End Get
    End Property

End Class
