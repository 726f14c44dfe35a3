Imports MySql.Data.MySqlClient

Partial Public Class propiedad_producto_stk
    Inherits TablaDB.ClsEntidadAbstract

    Public Property producto_stk_id As Integer
    Public Property Propiedad As String
    Public Property valor As Decimal
End Class
