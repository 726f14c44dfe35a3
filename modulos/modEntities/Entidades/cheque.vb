Imports MySql.Data.MySqlClient

Partial Public Class cheque
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nro_cheque As Integer
End Class
