Imports MySql.Data.MySqlClient

Partial Public Class habitacion
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The list comes from RefList with the column habitacion_id, and assigning a list only hands
    ''' it to SetCache without writing any column.
    ''' </summary>
    Public Property lstHabitacionServicio As List(Of habitacion_servicio)
        Get
            Return RefList(Of habitacion_servicio)("habitacion_id")
        End Get
        Set(value As List(Of habitacion_servicio))
            SetCache(value)
        End Set
    End Property
End Class
