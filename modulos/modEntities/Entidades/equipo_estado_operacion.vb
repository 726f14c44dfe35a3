Imports MySql.Data.MySqlClient

Partial Public Class equipo_estado_operacion
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Resolved from equipo_estado_id through Ref. The setter updates that id through SetRef.
    ''' </summary>
    Public Property Equipo_estado As equipo_estado
        Get
            Return Ref(Of equipo_estado)(NameOf(equipo_estado_id))
        End Get
        Set(value As equipo_estado)
            SetRef(NameOf(equipo_estado_id), value)
        End Set
    End Property
    Public Property equipo_estado_id As Integer
End Class
