Imports MySql.Data.MySqlClient

Partial Public Class trabajo_precio
    Inherits TablaDB.ClsEntidadAbstract

    Public Property moneda_id As Integer
    Public Property precio As Decimal
End Class
