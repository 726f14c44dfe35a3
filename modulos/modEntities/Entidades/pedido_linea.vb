Imports MySql.Data.MySqlClient

Partial Public Class pedido_linea
    Inherits TablaDB.ClsEntidadAbstract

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
    Public Property bonificacion As Decimal
    Public Property cantidad As Decimal
    Public Property descripcion As String
    Public Property iva As Decimal
    Public Property moneda_id As Integer
    Public Property pedido_id As Integer
    Public Property precio As Decimal
    Public Property producto_id As Integer
    Public Property promocion_linea_id As Integer
    <TablaDB.NoColumna>
    Public Property vAdicPorcPromocion As Decimal
        Get
            Return CDec(Val(getAdicional("porc_promocion")))
        End Get
        Set(value As Decimal)
            setAdicional("porc_promocion", value)
        End Set
    End Property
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
            Return CInt(Val(getAdicional("orden")))
        End Get
        Set(value As Integer)
            setAdicional("orden", value)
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
    Public Property factura_linea_id As Integer
End Class
