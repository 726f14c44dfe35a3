Imports MySql.Data.MySqlClient

Partial Public Class cuenta
    Inherits TablaDB.ClsEntidadAbstract

    Public Property acobrar As String
    Public Property ingreso As String
End Class
