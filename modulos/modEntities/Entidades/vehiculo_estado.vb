Imports MySql.Data.MySqlClient

Partial Public Class vehiculo_estado
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Vehiculo As vehiculo
        Get
            Return Ref(Of vehiculo)(NameOf(vehiculo_id))
        End Get
        Set(value As vehiculo)
            SetRef(NameOf(vehiculo_id), value)
        End Set
    End Property
    Public Property vehiculo_id As Integer
    Public Function FillByvehiculo_estado(id As Integer, conn As MySqlConnection) As Boolean
        ' Returns False when no row has this id; the entity's fields then stay as they were before
        ' the call.
        Return Fill(id, conn)
    End Function

End Class
