Imports MySql.Data.MySqlClient

Partial Public Class usuario_sucursal
    Inherits TablaDB.ClsEntidadAbstract

    Public Property usuario_id As Integer
    Public Property sucursal_id As Integer

End Class
