Imports MySql.Data.MySqlClient

Partial Public Class comunicacion
    Inherits TablaDB.ClsEntidadAbstract

    Public Property comunicacion_estado_id As Integer
End Class
