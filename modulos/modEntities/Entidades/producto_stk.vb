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
End Class
