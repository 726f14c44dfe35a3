Imports MySql.Data.MySqlClient

Partial Public Class producto_lote
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' A batch of a product held in a deposit, with its number, quantity and due date. Deposito and
    ''' Producto resolve the linked records from deposito_id and producto_id, and setting them
    ''' writes those ids.
    ''' </summary>
    Public Property Deposito As deposito
        Get
            Return Ref(Of deposito)(NameOf(deposito_id))
        End Get
        Set(value As deposito)
            SetRef(NameOf(deposito_id), value)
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
    Public Property deposito_id As Integer
    Public Property nro_lote As Integer
    Public Property producto_id As Integer
    Public Property vencimiento As Date
End Class
