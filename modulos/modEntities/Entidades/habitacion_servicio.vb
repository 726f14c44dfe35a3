Imports MySql.Data.MySqlClient

Partial Public Class habitacion_servicio
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Integer key to the habitacion whose lstHabitacionServicio lists this row.
    ''' </summary>
    Public Property habitacion_id As Integer
End Class
