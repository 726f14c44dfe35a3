Imports MySql.Data.MySqlClient

Partial Public Class cliente_vehiculo
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Cliente As cliente
        Get
            ' The client is resolved by the name of cliente_id, so the Cliente object and the
            ' stored id stay tied to one key.
            Return Ref(Of cliente)(NameOf(cliente_id))
        End Get
        Set(value As cliente)
            SetRef(NameOf(cliente_id), value)
        End Set
    End Property
    Public Property baja As Date
    Public Property cliente_id As Integer
    Public Property vehiculo_id As Integer
End Class
