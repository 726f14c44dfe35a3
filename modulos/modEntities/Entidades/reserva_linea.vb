Imports MySql.Data.MySqlClient

Partial Public Class reserva_linea
    Inherits TablaDB.ClsEntidadAbstract

    Public Property reserva_id As Integer
    Public Property factura_linea_id As Integer
    ''' <summary>
    ''' Resolved through producto_id. A line also carries servicio_id, so it can point to a product,
    ''' a service or both.
    ''' </summary>
    Public Property Producto As producto
        Get
            Return Ref(Of producto)(NameOf(producto_id))
        End Get
        Set(value As producto)
            SetRef(NameOf(producto_id), value)
        End Set
    End Property
    ''' <summary>
    ''' Resolved and assigned through the servicio_id key.
    ''' </summary>
    Public Property Servicio As servicio
        Get
            Return Ref(Of servicio)(NameOf(servicio_id))
        End Get
        Set(value As servicio)
            SetRef(NameOf(servicio_id), value)
        End Set
    End Property
    Public Property cantidad As Decimal
    Public Property deposito_id As Integer
    Public Property descripcion As String
    Public Property precio As Decimal
    Public Property producto_id As Integer
    Public Property servicio_id As Integer
End Class
