Imports MySql.Data.MySqlClient

Partial Public Class contrato_producto_stk
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The key on which contrato.lstContratoProductoStk selects these rows.
    ''' </summary>
    Public Property contrato_id As Integer
    ''' <summary>
    ''' Producto, ProductoStk and ProductoCantidad each resolve from their own id column through
    ''' Ref, so a row can point at a product, a stock unit and a quantity record independently.
    ''' </summary>
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    Public Property ProductoStk As producto_stk
        Get
            Return Ref(Of producto_stk)(NameOf(producto_stk_id))
        End Get
        Set(value As producto_stk)
            SetRef(NameOf(producto_stk_id), value)
        End Set
    End Property
    Public Property codigo As String
    ''' <summary>
    ''' Has no reference property here and stays a bare id.
    ''' </summary>
    Public Property deposito_id As Integer
    Public Property observacion As String
    Public Property producto_id As Integer
    Public Property producto_stk_id As Integer
    Public Property producto_cantidad_id As Integer
    Public Property ProductoCantidad As producto_cantidad
        Get
            Return Ref(Of producto_cantidad)(NameOf(producto_cantidad_id))
        End Get
        Set(value As producto_cantidad)
            SetRef(NameOf(producto_cantidad_id), value)
        End Set
    End Property
End Class
