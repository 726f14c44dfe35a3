Imports MySql.Data.MySqlClient

Partial Public Class deposito_entidad
    Inherits TablaDB.ClsEntidadAbstract

    Public Property deposito_id As Integer
    Public Property entidad_id As Integer
    Public Property usuario_id As Integer
End Class
