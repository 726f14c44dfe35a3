Imports MySql.Data.MySqlClient

Partial Public Class caja_pto_vta
    Inherits TablaDB.ClsEntidadAbstract

    Public Property caja_id As Integer
End Class
