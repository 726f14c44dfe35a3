Imports MySql.Data.MySqlClient

Partial Public Class vehiculo_estado_presupuesto
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Vehiculo_estado As vehiculo_estado
        Get
            ' A new, unread vehiculo_estado when vehiculo_estado_id is 0; otherwise it is read on
            ' first use and kept until the id changes.
            Return Ref(Of vehiculo_estado)(NameOf(vehiculo_estado_id))
        End Get
        Set(value As vehiculo_estado)
            SetRef(NameOf(vehiculo_estado_id), value)
        End Set
    End Property
    Public Property vehiculo_estado_id As Integer
    Public Property presupuesto_id As Integer
End Class
