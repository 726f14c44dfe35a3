Imports MySql.Data.MySqlClient

Partial Public Class relacion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property entidad_id As Integer
    Public Property cliente_id As Integer
    Public Property Entidad_destino As String
    Public Property entidad_id_Destino As String
    Public Property relacion As String
End Class
