Imports MySql.Data.MySqlClient

Partial Public Class producto_stk
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Get and set both go through the base class with the key "producto_id". NameOf keeps that key
    ''' in step with the producto_id property if it is renamed.
    ''' </summary>
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property cantidad As Decimal
    ''' <summary>
    ''' isStock reads 0 or a negative value as "in no depot". The enDeposito flag of
    ''' FillListByParameters keeps only rows with deposito_id &gt; 0.
    ''' </summary>
    Public Property deposito_id As Integer
    ''' <summary>
    ''' Keyed by the literal "producto_stk_id", the column in propiedad_producto_stk that points
    ''' back to this unit. Because it is a literal and not NameOf, renaming that column will not
    ''' update this key. The setter passes the list to SetCache.
    ''' </summary>
    Public Property lst_PropiedadProducto_stk As List(Of propiedad_producto_stk)
        Get
            Return RefList(Of propiedad_producto_stk)("producto_stk_id")
        End Get
        Set(value As List(Of propiedad_producto_stk))
            SetCache(value)
        End Set
    End Property
    Public Property producto_id As Integer
    ''' <summary>
    ''' When True, isStock returns False whatever the depot. BuscarProductoEnStockDeposito and
    ''' FillListByParameters (soloSinVender) filter on vendido = 0 in SQL.
    ''' </summary>
    Public Property vendido As Boolean
    Public Property rubro_id As Integer
    Public Property DescMarc As String
    ''' <summary>
    ''' Resolved and assigned through the rubro_id key, in the same pattern as Producto.
    ''' </summary>
    Public Property Rubro As rubro
        Get
            Return Ref(Of rubro)(NameOf(rubro_id))
        End Get
        Set(value As rubro)
            SetRef(NameOf(rubro_id), value)
        End Set
    End Property
    Public Property cod_bar As String
    ''' <summary>
    ''' vCostoBruto reads 0 here as "no own cost" and falls back to the product's cost.
    ''' </summary>
    Public Property costo As Decimal
    Public Property es_producto_stk As Boolean
    Public Property iva As Decimal
    ''' <summary>
    ''' The movements are keyed by producto_stk_id. vUltimoMovimiento picks the latest one from this
    ''' list.
    ''' </summary>
    Public Property lst_Movimiento As List(Of movimiento)
        Get
            Return RefList(Of movimiento)("producto_stk_id")
        End Get
        Set(value As List(Of movimiento))
            SetCache(value)
        End Set
    End Property
    Public Property marca_id As Integer
    ''' <summary>
    ''' Resolved and assigned through the marca_id key, in the same pattern as Producto.
    ''' </summary>
    Public Property MarKa As marca
        Get
            Return Ref(Of marca)(NameOf(marca_id))
        End Get
        Set(value As marca)
            SetRef(NameOf(marca_id), value)
        End Set
    End Property
    Public Property precio As Decimal
    Public Property serie As String
    ''' <summary>
    ''' Read-only: it resolves the depot from the literal key "deposito_id" and offers no setter to
    ''' change it.
    ''' </summary>
    Public ReadOnly Property vUltimoDeposito As deposito
        Get
            Return Ref(Of deposito)("deposito_id")
        End Get
    End Property
    ''' <summary>Si la unidad está en stock (no vendida) en el depósito dado (Nothing: en cualquiera).</summary>
    Public Function isStock(Optional deposito As deposito = Nothing) As Boolean
        ' A unit counts as in stock only if it is unsold and has a depot. With vendido False and
        ' deposito_id 5: no argument gives True, a depot with id 5 gives True, and a depot with id
        ' 3 gives False. With deposito_id 0 the result is False for any argument.
        Return Not vendido AndAlso deposito_id > 0 AndAlso (deposito Is Nothing OrElse deposito.id = deposito_id)
    End Function

    ''' <summary>
    ''' Returns exactly what isStock returns for the same argument.
    ''' </summary>
    Public Function get_isStock(Optional deposito As deposito = Nothing) As Boolean
        Return isStock(deposito)
    End Function

    ''' <summary>Los cálculos (IVA, costo...) de su producto.</summary>
    Public ReadOnly Property lstProductoCalculo As List(Of producto_calculo)
        Get
            ' Delegates to the referenced product, so it needs Producto to resolve.
            Return Producto.lstProductoCalculo
        End Get
    End Property

    ''' <summary>
    ''' The result depends only on lst, the code "IVA" and proveedor_id. venta, fecha, moneda_id and
    ''' lista_precio_id are not passed on to producto_calculo.Obtener.
    ''' </summary>
    Public Function ObtenerIVA(lst As List(Of producto_calculo), Optional venta As Boolean = True, Optional proveedor_id As Integer = 0, Optional fecha As Date = Nothing, Optional moneda_id As Integer = 0, Optional lista_precio_id As Integer = 0) As Decimal
        Return producto_calculo.Obtener(lst, "IVA", proveedor_id)
    End Function

    ''' <summary>
    ''' Same as ObtenerIVA but with the code "SUNTUARIO". Again only lst and proveedor_id reach
    ''' producto_calculo.Obtener.
    ''' </summary>
    Public Function ObtenerSUNTUARIO(lst As List(Of producto_calculo), Optional venta As Boolean = True, Optional proveedor_id As Integer = 0, Optional fecha As Date = Nothing, Optional moneda_id As Integer = 0, Optional lista_precio_id As Integer = 0) As Decimal
        Return producto_calculo.Obtener(lst, "SUNTUARIO", proveedor_id)
    End Function

    Public ReadOnly Property vCostoBruto As Decimal
        Get
            ' costo 120 gives 120. costo 0 gives Producto.vCostoBruto. A negative costo counts as
            ' non-zero and is returned as it is.
            Return If(costo <> 0, costo, Producto.vCostoBruto)
        End Get
    End Property

    ''' <summary>El último movimiento de la unidad (por fecha y hora); uno nuevo si no tiene.</summary>
    Public ReadOnly Property vUltimoMovimiento As movimiento
        Get
            ' Sorts by fechahora and breaks ties by id, then takes the last item. Two movements at
            ' the same fechahora with ids 7 and 9 give id 9. An empty list yields a new
            ' movimiento, not Nothing.
            Return If(lst_Movimiento.OrderBy(Function(m) m.fechahora).ThenBy(Function(m) m.id).LastOrDefault, New movimiento)
        End Get
    End Property

    ''' <summary>
    ''' Loads the units whose id column is in ids, using the connection the caller passes.
    ''' </summary>
    Public Shared Function FillListByIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of producto_stk)
        Return FillListBy(Of producto_stk)(conn, "id", ids)
    End Function

    ''' <summary>Una unidad en stock del producto en el depósito, que no sea ninguna de las excluidas; Nothing si no hay.</summary>
    Public Shared Function BuscarProductoEnStockDeposito(producto_id As Integer, deposito_id As Integer, excluidos As List(Of Integer)) As producto_stk
        ' ToList makes a copy, so adding 0 never changes the caller's list. A Nothing excluidos
        ' becomes an empty list. The added 0 keeps the list bound to @p2 from ever being empty.
        Dim ex = If(excluidos, New List(Of Integer)).ToList
        ex.Add(0)
        ' ORDER BY id plus FirstOrDefault returns the lowest-id unsold unit that matches, or
        ' Nothing when none does.
        Return FillListWhere(Of producto_stk)(ClsVariablesSesion.Instancia.getConn, "producto_id = @p0 AND deposito_id = @p1 AND vendido = 0 AND id NOT IN (@p2) ORDER BY id",
                                              producto_id, deposito_id, ex).FirstOrDefault
    End Function

    ''' <summary>
    ''' Returns the same value as deposito_id.
    ''' </summary>
    Public ReadOnly Property v_deposito_id As Integer
        Get
            Return deposito_id
        End Get
    End Property

    ''' <summary>
    ''' Las unidades de stock de los productos dados (vacía: todos) y del producto (0: cualquiera), en un depósito si enDeposito,
    ''' de la sucursal y el depósito (0: cualquiera), sin vender si soloSinVender, en depósitos cuyo sector es del tipo dado ("": cualquiera).
    ''' Los demás parámetros no filtran.
    ''' </summary>
    Public Shared Function FillListByParameters(enDeposito As Boolean, producto_ids As List(Of Integer), p3 As String, sucursal_id As Integer, p5 As Integer, deposito_id As Integer,
                                                soloSinVender As Boolean, p8 As Integer, p9 As String, p10 As Boolean, p11 As Boolean, p12 As Object, tipoSector As String,
                                                producto_id As Integer, p15 As Integer, p16 As Object, p17 As Boolean, p18 As Object, p19 As Boolean, p20 As Object,
                                                p21 As Date, p22 As Date, p23 As Boolean, p24 As Integer, p25 As Decimal, p26 As Object, p27 As Object) As List(Of producto_stk)
        ' Copies producto_ids, turning Nothing into an empty list, so the count and the list below
        ' agree.
        Dim ids = If(producto_ids, New List(Of Integer)).ToList
        ' Each filter is written as "@pN = 0 OR condition", so a zero or empty value switches it
        ' off. @p0 is the id count. For an empty list, {0} is bound to @p1 only so the IN list is
        ' not empty, while @p0 = 0 already passes that clause. @p2 (producto_id) appears twice.
        ' Example: enDeposito True, deposito_id 0, sucursal_id 2, tipoSector Nothing gives the
        ' units in any depot of branch 2. The Nothing becomes "", which disables the sector
        ' filter.
        Return FillListWhere(Of producto_stk)(ClsVariablesSesion.Instancia.getConn,
            "(@p0 = 0 OR producto_id IN (@p1)) AND (@p2 = 0 OR producto_id = @p2) AND (@p3 = 0 OR deposito_id > 0) AND (@p4 = 0 OR deposito_id = @p4) AND (@p5 = 0 OR vendido = 0)" &
            " AND (@p6 = 0 OR deposito_id IN (SELECT d.id FROM deposito d WHERE d.sucursal_id = @p6)) AND (@p7 = '' OR deposito_id IN (SELECT d.id FROM deposito d INNER JOIN sector s ON s.id = d.sector_id WHERE s.tipo = @p7)) ORDER BY id",
            ids.Count, If(ids.Count = 0, New List(Of Integer) From {0}, ids), producto_id, If(enDeposito, 1, 0), deposito_id, If(soloSinVender, 1, 0), sucursal_id, If(tipoSector, ""))
    End Function

    Public ReadOnly Property vCodDesc As String
        Get
            ' serie "A12" appends " (A12)" to the product's text. Nothing or an empty serie leaves
            ' it unchanged.
            Return Producto.vCodDesc & If(String.IsNullOrEmpty(serie), "", " (" & serie & ")")
        End Get
    End Property

End Class
