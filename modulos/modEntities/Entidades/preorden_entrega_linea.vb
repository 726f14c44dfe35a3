Imports MySql.Data.MySqlClient

Partial Public Class preorden_entrega_linea
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' One line of a pre-delivery order. It holds the product, its quantity and description, and
    ''' the deposit it is taken from. It is tied to its preorden_entrega through preorden_entrega_id
    ''' and to a prefactura line through prefactura_linea_id. Each navigation property reads and
    ''' writes through its matching id field.
    ''' </summary>
    Public Property Deposito As deposito
        Get
            Return Ref(Of deposito)(NameOf(deposito_id))
        End Get
        Set(value As deposito)
            SetRef(NameOf(deposito_id), value)
        End Set
    End Property
    Public Property preorden_entrega_id As Integer
    Public Property Preorden_entrega As preorden_entrega
        Get
            Return Ref(Of preorden_entrega)(NameOf(preorden_entrega_id))
        End Get
        Set(value As preorden_entrega)
            SetRef(NameOf(preorden_entrega_id), value)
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
    Public Property cantidad As Decimal
    Public Property cod_bar As String
    Public Property deposito_id As Integer
    Public Property descripcion As String
    ''' <summary>
    ''' This plain id links the delivery line to the prefactura line it comes from. It has no
    ''' navigation property.
    ''' </summary>
    Public Property prefactura_linea_id As Integer
    Public Property producto_id As Integer
    Public Property tipo_entrega As String
End Class
