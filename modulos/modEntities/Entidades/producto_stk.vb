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
End Class
