Imports MySql.Data.MySqlClient

Partial Public Class devengamiento_proceso
    Inherits TablaDB.ClsEntidadAbstract

    Public Property devengamiento_id As Integer
    Public Property proceso_id As Integer
    Public Property Devengamiento As devengamiento
        Get
            Return Ref(Of devengamiento)(NameOf(devengamiento_id))
        End Get
        Set(value As devengamiento)
            SetRef(NameOf(devengamiento_id), value)
        End Set
    End Property
End Class
