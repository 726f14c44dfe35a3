Imports MySql.Data.MySqlClient

Partial Public Class relacion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property entidad_id As Integer
    Public Property cliente_id As Integer
    Public Property relacion As String
End Class
