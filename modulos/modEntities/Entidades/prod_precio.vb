Imports MySql.Data.MySqlClient

''' <summary>El precio de un producto en una lista de precios.</summary>
Partial Public Class prod_precio
    Inherits TablaDB.ClsEntidadAbstract

    Public Property producto_id As Integer
    Public Property lista_precio_id As Integer
    Public Property precio As Decimal
End Class
