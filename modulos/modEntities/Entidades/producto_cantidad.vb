Imports MySql.Data.MySqlClient

Partial Public Class producto_cantidad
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
    Public Property npNroLote As String
    Public Property npProductoLoteId As Integer
    Public Property npVencimientoLote As String
    Public Property producto_id As Integer
End Class
