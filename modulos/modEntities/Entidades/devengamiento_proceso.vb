Imports MySql.Data.MySqlClient

Partial Public Class devengamiento_proceso
    Inherits TablaDB.ClsEntidadAbstract

    Public Property devengamiento_id As Integer
    Public Property proceso_id As Integer
End Class
