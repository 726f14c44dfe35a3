Imports MySql.Data.MySqlClient

Partial Public Class comision_producto
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Producto As producto
        Get
            ' Resolves the product from producto_id. comision.lstComisionProducto gathers these
            ' rows by comision_id.
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property comision_id As Integer
    Public Property producto_id As Integer
End Class
