Imports MySql.Data.MySqlClient

Partial Public Class billete_movimiento
    Inherits TablaDB.ClsEntidadAbstract

    Public Property billete_id As Integer
    Public Property proceso_id As Integer
    Public Property sucursal_id As Integer
    Public Property tipo As String
End Class
