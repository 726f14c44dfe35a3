Imports MySql.Data.MySqlClient

Partial Public Class pedido_linea
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Pedido, Producto and Promocion_linea pass the name of their id property to Ref and SetRef
    ''' through NameOf, so renaming pedido_id, producto_id or promocion_linea_id keeps each
    ''' navigation property tied to its key.
    ''' </summary>
    Public Property Pedido As pedido
        Get
            Return Ref(Of pedido)(NameOf(pedido_id))
        End Get
        Set(value As pedido)
            SetRef(NameOf(pedido_id), value)
        End Set
    End Property
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property Promocion_linea As promocion_linea
        Get
            Return Ref(Of promocion_linea)(NameOf(promocion_linea_id))
        End Get
        Set(value As promocion_linea)
            SetRef(NameOf(promocion_linea_id), value)
        End Set
    End Property
    ''' <summary>
    ''' bonificacion is an amount for the whole line, not a per-unit figure, because v_SubTotal
    ''' subtracts it once after multiplying cantidad by precio.
    ''' </summary>
    Public Property bonificacion As Decimal
    Public Property cantidad As Decimal
    Public Property descripcion As String
    Public Property iva As Decimal
    Public Property moneda_id As Integer
    Public Property pedido_id As Integer
    Public Property precio As Decimal
    Public Property producto_id As Integer
    Public Property promocion_linea_id As Integer
    ''' <summary>
    ''' The value lives in the adicional under "porc_promocion", not in a column. Val reads only the
    ''' leading number, so empty or non-numeric text comes back as 0.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vAdicPorcPromocion As Decimal
        Get
            Return CDec(Val(getAdicional("porc_promocion")))
        End Get
        Set(value As Decimal)
            setAdicional("porc_promocion", value)
        End Set
    End Property
    ''' <summary>
    ''' Only a stored "1" reads as True; an empty, missing or any other value reads as False.
    ''' </summary>
    <TablaDB.NoColumna>
    Public Property vExcluirMovStockAdic As Boolean
        Get
            Return getAdicional("excluir_mov_stock") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("excluir_mov_stock", If(value, "1", "0"))
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vOrdenAdic As Integer
        Get
            ' Val parses the text and CInt rounds the result, so a stored "3.6" is returned as 4.
            Return CInt(Val(getAdicional("nro_orden")))
        End Get
        Set(value As Integer)
            setAdicional("nro_orden", value)
        End Set
    End Property
    <TablaDB.NoColumna>
    Public Property vTipoIvaAdic As String
        Get
            ' Unlike the other adicional properties, this one returns the stored text without
            ' parsing or defaulting.
            Return getAdicional("tipo_iva")
        End Get
        Set(value As String)
            setAdicional("tipo_iva", value)
        End Set
    End Property
    Public Property factura_linea_id As Integer

    ''' <summary>Cantidad por precio, menos la bonificación (precios con IVA).</summary>
    Public ReadOnly Property v_SubTotal As Decimal
        Get
            ' For example, cantidad 2, precio 121 and bonificacion 10 give 232.
            Return cantidad * precio - bonificacion
        End Get
    End Property

    ''' <summary>El IVA que contiene el importe bruto de la línea.</summary>
    Public ReadOnly Property v_montoIvaPeso As Decimal
        Get
            ' The price already includes IVA, so the tax share of the gross amount is gross × iva
            ' / (100 + iva). For example, cantidad 2, precio 121 and iva 21 give 242 × 21 / 121 =
            ' 42.00. The bonificacion is not subtracted here.
            Return Math.Round(cantidad * precio * iva / (100 + iva), 2)
        End Get
    End Property

    ''' <summary>El IVA que contiene la bonificación de la línea.</summary>
    Public ReadOnly Property v_iva_bonificacion As Decimal
        Get
            ' With bonificacion 12.10 and iva 21 this gives 2.10. Subtracting it from
            ' v_montoIvaPeso gives the IVA contained in v_SubTotal, up to rounding.
            Return Math.Round(bonificacion * iva / (100 + iva), 2)
        End Get
    End Property

    Public ReadOnly Property v_ProdCodigo As String
        Get
            ' The producto_id guard returns "" without loading Producto when the line has no
            ' product.
            Return If(producto_id > 0, Producto.cod_bar, "")
        End Get
    End Property

    ''' <summary>La existencia del producto en los depósitos de la sucursal.</summary>
    Public ReadOnly Property v_ProductoStock As Decimal
        Get
            ' A line without a product returns 0 before any query runs.
            If producto_id = 0 Then Return 0
            Dim depIds = ClsEnumerados.Instancia.lst_DepositoSucursal.Select(Function(d) d.id).ToList
            ' The rows are filtered by product and by the list of the branch's deposit ids, and
            ' their cantidad values are summed. Nothing is cached, so each read queries again.
            Return FillListBy(Of producto_cantidad)(Nothing, "producto_id", producto_id, "deposito_id", depIds).Sum(Function(pc) pc.cantidad)
        End Get
    End Property

    ''' <summary>Línea de cambio (el cliente devuelve la mercadería y se le entrega otra igual).</summary>
    <TablaDB.NoColumna>
    Public Property vEsCambio As Boolean
        Get
            ' Stored as "1" or "0" like the other flags; any other value reads as False.
            Return getAdicional("es_cambio") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("es_cambio", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>Línea de promoción que solo lleva el descuento (precio 0) de una promoción FACTURA CLIENTE.</summary>
    <TablaDB.NoColumna>
    Public Property vEsLineaPromoFacturaCliente As Boolean
        Get
            Return getAdicional("promo_factura_cliente") = "1"
        End Get
        Set(value As Boolean)
            setAdicional("promo_factura_cliente", If(value, "1", "0"))
        End Set
    End Property

    ''' <summary>El producto al que corresponde una línea de promoción.</summary>
    <TablaDB.NoColumna>
    Public Property vProductoIdAdic As Integer
        Get
            ' This value is separate from the producto_id column: it is kept as text in the
            ' adicional and parsed with Val, so empty text gives 0.
            Return CInt(Val(getAdicional("producto_id")))
        End Get
        Set(value As Integer)
            setAdicional("producto_id", value)
        End Set
    End Property

    ''' <summary>Cantidad elegida para quitar de la línea (no se guarda).</summary>
    <TablaDB.NoColumna>
    Public Property v_CantidadSeleccionada As Decimal
End Class
