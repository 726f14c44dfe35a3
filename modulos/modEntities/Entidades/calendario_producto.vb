Imports MySql.Data.MySqlClient

Partial Public Class calendario_producto
    Inherits TablaDB.ClsEntidadAbstract

    Public Property fecha As Date
    Public Property menu_plato_id As Integer

    Public Property Menu_plato As menu_plato
        Get
            Return Ref(Of menu_plato)(NameOf(menu_plato_id))
        End Get
        Set(value As menu_plato)
            SetRef(NameOf(menu_plato_id), value)
        End Set
    End Property

    ''' <summary>Los platos del calendario para el día dado.</summary>
    Public Shared Function FillListByFecha(fecha As Date, conn As MySqlConnection) As List(Of calendario_producto)
        ' The day is a half-open range from its midnight up to, but not including, the next
        ' midnight. A fecha at 14:30 matches, and so does one at 23:59 on the same day, with
        ' results ordered by id.
        Return FillListWhere(Of calendario_producto)(conn, "fecha >= @p0 AND fecha < @p1 ORDER BY id", fecha.Date, fecha.Date.AddDays(1))
    End Function

End Class
