Imports MySql.Data.MySqlClient

Partial Public Class devengamiento_proceso
    Inherits TablaDB.ClsEntidadAbstract

    Public Property devengamiento_id As Integer
    Public Property proceso_id As Integer
    ''' <summary>
    ''' Resolved from devengamiento_id.
    ''' </summary>
    Public Property Devengamiento As devengamiento
        Get
            Return Ref(Of devengamiento)(NameOf(devengamiento_id))
        End Get
        Set(value As devengamiento)
            SetRef(NameOf(devengamiento_id), value)
        End Set
    End Property
    ''' <summary>
    ''' Loads every row whose devengamiento_id is in ids with one FillListBy call, instead of one
    ''' query per devengamiento.
    ''' </summary>
    Public Shared Function FillListByDevengamientoIds(ids As List(Of Integer), conn As MySqlConnection) As List(Of devengamiento_proceso)
        Return FillListBy(Of devengamiento_proceso)(conn, "devengamiento_id", ids)
    End Function

End Class
