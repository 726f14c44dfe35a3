Imports MySql.Data.MySqlClient

Partial Public Class habitacion_estado
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' A state string with its timestamp, tied by integer id to a habitacion, a reserva and a
    ''' usuario.
    ''' </summary>
    Public Property estado As String
    Public Property fechahora As Date
    Public Property habitacion_id As Integer
    Public Property reserva_id As Integer
    Public Property usuario_id As Integer
End Class
