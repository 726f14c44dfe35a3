Imports MySql.Data.MySqlClient

Partial Public Class devengamiento
    Inherits TablaDB.ClsEntidadAbstract

    Public Property fechahora As Date
    Public Property tipo As String
    Public Property usuario_id As Integer
    Public Property Usuario As usuario
        Get
            Return Ref(Of usuario)(NameOf(usuario_id))
        End Get
        Set(value As usuario)
            SetRef(NameOf(usuario_id), value)
        End Set
    End Property

    ''' <summary>Los devengamientos del tipo hechos entre los días desde y hasta (inclusive).</summary>
    Public Shared Function FillListByParameters(conn As MySqlConnection, desde As Date, hasta As Date, tipo As String) As List(Of devengamiento)
        ' desde is cut to midnight and hasta is pushed to the next midnight, so both days are
        ' included whole. Example: 1/3 10:00 to 31/3 gives fechahora >= 1/3 00:00 and < 1/4 00:00.
        ' Results are ordered by time, then id.
        Return FillListWhere(Of devengamiento)(conn, "tipo = @p0 AND fechahora >= @p1 AND fechahora < @p2 ORDER BY fechahora, id", tipo, desde.Date, hasta.Date.AddDays(1))
    End Function

End Class
