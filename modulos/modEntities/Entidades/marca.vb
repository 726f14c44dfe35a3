Imports MySql.Data.MySqlClient

Partial Public Class marca
    Inherits TablaDB.ClsEntidadAbstract

    Public Property descripcion As String
End Class
