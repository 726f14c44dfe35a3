Imports MySql.Data.MySqlClient

Partial Public Class promocion_linea
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' In getLstPromocionLinea an entidad_id of 0 means the line applies to any entity.
    ''' </summary>
    Public Property Entidad As entidad
        Get
            Return Ref(Of entidad)(NameOf(entidad_id))
        End Get
        Set(value As entidad)
            SetRef(NameOf(entidad_id), value)
        End Set
    End Property
    ''' <summary>
    ''' A comma-separated list of voucher types, read by vAplicableA.
    ''' </summary>
    Public Property aplicable As String
    Public Property codigo As String
    Public Property descripcion As String
    ''' <summary>
    ''' vDescripcionLarga shows this as a percentage when tipo is "PORCENTAJE" and as an amount
    ''' otherwise.
    ''' </summary>
    Public Property descuento As Decimal
    Public Property entidad_id As Integer
    Public Property inicioPromo As String
    Public Property lstPromocionLineaCombinable As List(Of promocion_linea_combinable)
        Get
            Return RefList(Of promocion_linea_combinable)("promocion_linea_id")
        End Get
        Set(value As List(Of promocion_linea_combinable))
            SetCache(value)
        End Set
    End Property
    Public Property promocion_id As Integer
    Public Property tipo As String
    Public Property tope As String
    ''' <summary>
    ''' Kept as an adicional, not a column. Only the stored text "1" reads as True; a missing or
    ''' other value reads as False.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vCantCadaDecimalAdic As Boolean
        Get
            Return getAdicional("cant_cada_decimal") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("cant_cada_decimal", If(value, "1", "0"))
        End Set
    End Property
    ''' <summary>
    ''' Val parses the leading number of the stored text, so "12abc" gives 12, and missing or
    ''' non-numeric text gives 0.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vLimiteUsoTotalAdic As Decimal
        Get
            Return CDec(Val(getAdicional("limite_uso_total")))
        End Get
        Set(value As Decimal)
            setAdicional("limite_uso_total", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vLimiteUsoXCliAdic As Decimal
        Get
            Return CDec(Val(getAdicional("limite_uso_xcli")))
        End Get
        Set(value As Decimal)
            setAdicional("limite_uso_xcli", value)
        End Set
    End Property
    ''' <summary>
    ''' Val returns a Double that is converted to Decimal here. getLstPromocionLinea uses this value
    ''' as the minimum quantity, where 0 means no minimum.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vPLCantCadaAdic As Decimal
        Get
            Return Val(getAdicional("plcant_cada"))
        End Get
        Set(value As Decimal)
            setAdicional("plcant_cada", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vPLCantPromocionAdic As Decimal
        Get
            Return Val(getAdicional("plcant_promocion"))
        End Get
        Set(value As Decimal)
            setAdicional("plcant_promocion", value)
        End Set
    End Property
    Public Property producto_id As Integer
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property Promocion As promocion
        Get
            Return Ref(Of promocion)(NameOf(promocion_id))
        End Get
        Set(value As promocion)
            SetRef(NameOf(promocion_id), value)
        End Set
    End Property
    ''' <summary>
    ''' getLstPromocionLinea returns only lines where this reads True, that is, the stored text is
    ''' "1".
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vAutomaticaAdic As Boolean
        Get
            Return getAdicional("automatica") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("automatica", If(value, "1", "0"))
        End Set
    End Property
    ''' <summary>
    ''' Parsed with Val like the other numeric adicionales. getLstPromocionLinea's quantity test
    ''' reads vPLCantCadaAdic, not this one.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vPLCantDesdeAdic As Decimal
        Get
            Return CDec(Val(getAdicional("plcant_desde")))
        End Get
        Set(value As Decimal)
            setAdicional("plcant_desde", value)
        End Set
    End Property
    ''' <summary>
    ''' True only for the stored text "1".
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vQuitaSeniaNCAdic As Boolean
        Get
            Return getAdicional("quita_senia_nc") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("quita_senia_nc", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>Si la promoción se aplica a ese tipo de comprobante (aplicable: lista separada por comas).</summary>
    Public Function vAplicableA(tipo As String) As Boolean
        ' Each entry is trimmed but tipo is not. With aplicable "FACTURA, Remito", "remito"
        ' matches and " remito" does not. An empty or Nothing aplicable splits to one empty entry,
        ' which matches only tipo "".
        Return If(aplicable, "").Split(","c).Any(Function(a) a.Trim.Equals(tipo, StringComparison.OrdinalIgnoreCase))
    End Function

    Public ReadOnly Property vDescripcionLarga As String
        Get
            ' descuento 12.5 as a percentage gives "desc (12.5%)". An amount of 1500 gives "desc
            ' ($1,500.00)", with separators from the current culture.
            Return descripcion & If(tipo = "PORCENTAJE", " (" & descuento.ToString("0.##") & "%)", " ($" & descuento.ToString("N2") & ")")
        End Get
    End Property

    ''' <summary>
    ''' Las líneas de promociones automáticas aplicables al comprobante, vigentes para el producto (o sin producto), que alcanzan la
    ''' cantidad desde; categorías, lista y entidad no filtran cuando la promoción no las nombra. La categoría del cliente llega
    ''' como un id o una lista de ids; sin ella (Nothing, sin cliente) no filtran ni la categoría ni la lista de precios.
    ''' </summary>
    Public Shared Function getLstPromocionLinea(aplicable As String, producto As producto, lstClienteCategoriaId As Object, lista_precio_id As Integer,
                                                cant As Decimal, Optional tope As Object = Nothing, Optional codigo As String = "", Optional entidad_id As Integer = 0) As List(Of promocion_linea)
        ' A line passes if any one of these trimmed types matches it.
        Dim tipos = If(aplicable, "").Split(","c).Select(Function(a) a.Trim).ToList
        ' Without a product, prodId is 0, so only lines with producto_id 0 can pass.
        Dim prodId = If(producto Is Nothing, 0, producto.id)
        ' A List or an array of Integer passes the TypeOf test as it is. Any other value is
        ' converted with CInt, and Nothing gives {0}. That result is unused, because the category
        ' test is skipped for Nothing.
        Dim cats = If(TypeOf lstClienteCategoriaId Is IEnumerable(Of Integer), CType(lstClienteCategoriaId, IEnumerable(Of Integer)), {CInt(lstClienteCategoriaId)})
        ' Loads every line and filters in memory. AndAlso binds tighter than OrElse, so a Nothing
        ' category skips both the category and the price-list tests. codigo "" (or Nothing, which
        ' VB compares equal to "") disables the code filter. Example: cant 3 against a line with
        ' plcant_cada 5 excludes that line. plcant_cada 0 keeps it.
        Return FillListAll(Of promocion_linea)(Nothing).FindAll(Function(pl) pl.vAutomaticaAdic AndAlso tipos.Any(Function(t) pl.vAplicableA(t)) AndAlso pl.Promocion.vPromocionActiva AndAlso
                                                                     (pl.producto_id = 0 OrElse pl.producto_id = prodId) AndAlso
                                                                     (pl.entidad_id = 0 OrElse pl.entidad_id = entidad_id) AndAlso
                                                                     (lstClienteCategoriaId Is Nothing OrElse (pl.Promocion.cliente_categoria_id = 0 OrElse cats.Contains(pl.Promocion.cliente_categoria_id)) AndAlso
                                                                                                           (pl.lista_precio_id = 0 OrElse pl.lista_precio_id = lista_precio_id)) AndAlso
                                                                     (codigo = "" OrElse pl.codigo = codigo) AndAlso
                                                                     (Val(pl.vPLCantCadaAdic) = 0 OrElse cant >= CDec(Val(pl.vPLCantCadaAdic))))
    End Function
End Class
