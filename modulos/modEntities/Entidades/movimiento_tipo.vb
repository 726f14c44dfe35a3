Imports MySql.Data.MySqlClient

Partial Public Class movimiento_tipo
    Inherits TablaDB.ClsEntidadAbstract

    Public Property Egreso As String
End Class
