Imports MySql.Data.MySqlClient

Partial Public Class movimiento
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Producto_stk As producto_stk
        Get
            Return Ref(Of producto_stk)(NameOf(producto_stk_id))
        End Get
        Set(value As producto_stk)
            SetRef(NameOf(producto_stk_id), value)
        End Set
    End Property
    Public Property deposito_id As Integer
    Public Property factura_id As Integer
    Public Property fechahora As Date
    Public Property movimiento_estado_id As Integer
    Public Property prefactura_id As Integer
    Public Property producto_stk_id As Integer
    Public Property propio As Boolean
    Public Property usuario_id As Integer
End Class
