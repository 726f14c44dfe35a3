Imports MySql.Data.MySqlClient

Partial Public Class localidad
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String
End Class
