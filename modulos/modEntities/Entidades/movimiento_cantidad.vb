Imports MySql.Data.MySqlClient

Partial Public Class movimiento_cantidad
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cantidad As Decimal
    Public Property deposito_id As Integer
    Public Property factura_id As Integer
    Public Property fechahora As Date
    Public Property movimiento_estado_id As Integer
    Public Property producto_id As Integer
    Public Property usuario_id As Integer
End Class
