Imports MySql.Data.MySqlClient

Partial Public Class cliente_equipo
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Link row that pairs a client with an equipo by their ids.
    ''' </summary>
    Public Property cliente_id As Integer
    Public Property equipo_id As Integer
End Class
