Imports MySql.Data.MySqlClient

Partial Public Class producto
    Inherits TablaDB.ClsEntidadAbstract

    Public Property DescMarc As String
    Public Property MarKa As String
    Public Property Rubro As rubro
        Get
            Return Ref(Of rubro)(NameOf(rubro_id))
        End Get
        Set(value As rubro)
            SetRef(NameOf(rubro_id), value)
        End Set
    End Property
    Public Property StringRubro As String
    Public Property baja As Date
    Public Property cod_bar As String
    Public Property descripcion As String
    Public Property detalles As String
    Public Property es_producto_stk As Boolean
    Public Property listaPrecioId As Integer
    Public Property lstProductoCalculo As List(Of producto_calculo)
        Get
            Return RefList(Of producto_calculo)("producto_id")
        End Get
        Set(value As List(Of producto_calculo))
            SetCache(value)
        End Set
    End Property
    Public Property lst_Foto As List(Of foto)
        Get
            Return RefList(Of foto)("producto_id")
        End Get
        Set(value As List(Of foto))
            SetCache(value)
        End Set
    End Property
    Public Property magnitud As String
    Public Property marca As String
    Public Property marca_id As Integer
    Public Property rubro_id As Integer
    Public Property control_lote As Boolean
    Public Property lst_Movimiento_cantidad As List(Of movimiento_cantidad)
        Get
            Return RefList(Of movimiento_cantidad)("producto_id")
        End Get
        Set(value As List(Of movimiento_cantidad))
            SetCache(value)
        End Set
    End Property
    Public Property prod_precio As Decimal
    <TablaDB.NoColumna>
    Public Property vTipoIvaAdic As String
        Get
            Return getAdicional("tipo_iva")
        End Get
        Set(value As String)
            setAdicional("tipo_iva", value)
        End Set
    End Property
    Public Function FillByproducto(id As Integer, conn As MySqlConnection) As Boolean
        Return Fill(id, conn)
    End Function

    Public Property precio_vta As Decimal
    Public Property fecha_baja As Date

    Public ReadOnly Property vDadoDeBajo As Boolean
        Get
            Return fecha_baja <> Date.MinValue AndAlso fecha_baja <= Date.Now
        End Get
    End Property

    Public ReadOnly Property vPrecioVta As Decimal
        Get
            Return precio_vta
        End Get
    End Property

    ''' <summary>La existencia del producto en el depósito (nueva, en cero, si no tiene).</summary>
    Public Function v_ProductoCantidadSucursalDeposito(deposito_id As Integer) As producto_cantidad
        Dim pc = FillListBy(Of producto_cantidad)(Nothing, "producto_id", id, "deposito_id", deposito_id).FirstOrDefault
        If pc Is Nothing Then pc = New producto_cantidad With {.producto_id = id, .deposito_id = deposito_id}
        pc.Producto = Me
        Return pc
    End Function
    ''' <summary>El IVA del producto según sus cálculos dados (del proveedor dado; 0: el propio).</summary>
    Public Function ObtenerIVA(lst As List(Of producto_calculo), Optional venta As Boolean = True, Optional proveedor_id As Integer = 0, Optional fecha As Date = Nothing, Optional moneda_id As Integer = 0, Optional lista_precio_id As Integer = 0) As Decimal
        Return producto_calculo.Obtener(lst, "IVA", proveedor_id)
    End Function

    Public ReadOnly Property vCodDesc As String
        Get
            Return cod_bar & " - " & descripcion
        End Get
    End Property

    Public ReadOnly Property v_CodigoBarra As String
        Get
            Return cod_bar
        End Get
    End Property

    ''' <summary>El costo del producto (cálculo COSTO propio de la empresa de la sesión).</summary>
    Public ReadOnly Property vCostoBruto As Decimal
        Get
            Return producto_calculo.Obtener(lstProductoCalculo.FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), "COSTO", 0)
        End Get
    End Property

End Class
