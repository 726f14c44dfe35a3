Imports MySql.Data.MySqlClient

Partial Public Class devengamiento
    Inherits TablaDB.ClsEntidadAbstract

    Public Property fechahora As Date
    Public Property tipo As String
    Public Property usuario_id As Integer
End Class
