Imports MySql.Data.MySqlClient

Partial Public Class producto
    Inherits TablaDB.ClsEntidadAbstract

    Public Property DescMarc As String
    Public Property MarKa As marca
        Get
            Return Ref(Of marca)(NameOf(marca_id))
        End Get
        Set(value As marca)
            SetRef(NameOf(marca_id), value)
        End Set
    End Property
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
    Public Property prod_precio As List(Of prod_precio)
        Get
            Return RefList(Of prod_precio)("producto_id")
        End Get
        Set(value As List(Of prod_precio))
            SetCache(value)
        End Set
    End Property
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
            Return fecha_baja > #1/1/1900# AndAlso fecha_baja <= Date.Now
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

    ''' <summary>El IVA del producto: el suyo, o el de venta por defecto.</summary>
    Public ReadOnly Property vIva As Decimal
        Get
            Dim v = getAdicional("iva")
            If IsNumeric(v) Then Return CDec(Val(v))
            Return If(IsNumeric(cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO), CDec(Val(cfg_Configuracion.Param_IVA_VENTA_POR_DEFECTO)), 21D)
        End Get
    End Property

    Public ReadOnly Property vCod_BarDescMarca As String
        Get
            Return String.Join(" - ", {cod_bar, descripcion, marca}.Where(Function(s) Not String.IsNullOrWhiteSpace(s)))
        End Get
    End Property

    ''' <summary>El precio de venta del producto para el cliente (el de su lista, o el del producto).</summary>
    Public Function getPrecioVentaParaCLiente(fecha As Object, cliente As cliente) As Decimal
        Return vPrecioVta
    End Function

    ''' <summary>Lee el producto de venta de ese código de barras (o id) dentro de los rubros dados.</summary>
    Public Function FillByProductoVenta(codigo As String, idRubros As String, conn As MySqlConnection) As Boolean
        Dim rubros = idRubros.Split({","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) CInt(s)).ToList
        Return FillWhere(conn, Nothing, "(cod_bar = @p0 OR id = @p0) AND (baja IS NULL) AND (@p1 = 0 OR rubro_id IN (@p2))", codigo, rubros.Count, rubros)
    End Function

    ''' <summary>Los productos de ese código de barras (o id), o que contienen el filtro, con existencia en los depósitos de la sucursal.</summary>
    Public Shared Function FillListConStock(conn As MySqlConnection, trn As MySqlTransaction, filtro As String, codigo As String) As List(Of producto)
        Dim depIds = ClsEnumerados.Instancia.lst_DepositoSucursal.Select(Function(d) d.id).ToList
        Return FillListWhere(Of producto)(conn, "((@p0 <> '' AND (cod_bar = @p0 OR id = @p0)) OR (@p1 <> '' AND descripcion LIKE CONCAT('%', @p1, '%'))) AND " &
                                          "id IN (SELECT producto_id FROM producto_cantidad WHERE cantidad > 0 AND deposito_id IN (@p2))", If(codigo, ""), If(filtro, ""), depIds)
    End Function
    ''' <summary>El precio de venta para el cliente: el cálculo PRECIO VENTA propio de la empresa de la sesión, o el precio de venta del producto.</summary>
    Public Function ObtenerPrecioVtaCliente(lst As List(Of producto_calculo), cli As cliente) As Decimal
        Dim p = producto_calculo.Obtener(If(lst, New List(Of producto_calculo)).FindAll(Function(x) x.empresa_id = ClsVariablesSesion.Instancia.Empresa.id), "PRECIO VENTA", 0)
        Return If(p <> 0, p, precio_vta)
    End Function

End Class
