Imports MySql.Data.MySqlClient

Partial Public Class orden_pago
    Inherits TablaDB.ClsEntidadAbstract

    Public Property fecha As Date
    Public Property importe As Decimal
    Public Property proveedor_id As Integer
    Public Property sucursal_id As Integer
    Public Property usuario_id As Integer
    Public Property proceso_id As Integer
    Public Property observaciones As String
    ''' <summary>
    ''' Unlike pago and orden_trabajo, where anulado is an Integer read through vAnulado, here it is
    ''' a plain Boolean with no helper.
    ''' </summary>
    Public Property anulado As Boolean
End Class
