Imports MySql.Data.MySqlClient

Partial Public Class billete
    Inherits TablaDB.ClsEntidadAbstract

    Public Property denominacion As Decimal
    Public Property moneda_id As Integer
    Public Property nro_serie As String

End Class
