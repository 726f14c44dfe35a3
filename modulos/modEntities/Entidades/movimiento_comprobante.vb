Imports MySql.Data.MySqlClient

Partial Public Class movimiento_comprobante
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Integer keys to a caja operation and to pagos of three kinds (cuenta, tarjeta, vale), along
    ''' with the proceso, sucursal and usuario of the movement.
    ''' </summary>
    Public Property caja_operacion_id As Integer
    Public Property fechahora As Date
    Public Property movimiento_estado_id As Integer
    Public Property pago_cuenta_id As Integer
    Public Property pago_tarjeta_id As Integer
    Public Property pago_vale_id As Integer
    Public Property proceso_id As Integer
    Public Property sucursal_id As Integer
    Public Property usuario_id As Integer
End Class
