Imports MySql.Data.MySqlClient

''' <summary>Movimiento de stock por cantidad: producto, depósito, cantidad (+ingreso, -egreso), estado y comprobante.</summary>
Partial Public Class movimiento_cantidad
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cantidad As Decimal
    Public Property deposito_id As Integer
    Public Property factura_id As Integer
    Public Property fechahora As Date
    Public Property movimiento_estado_id As Integer
    Public Property producto_id As Integer
    Public Property usuario_id As Integer
    Public Property prefactura_id As Integer
    Public Property contrato_id As Integer
End Class
