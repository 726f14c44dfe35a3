Imports MySql.Data.MySqlClient

Partial Public Class contrato_entrega
    Inherits TablaDB.ClsEntidadAbstract

    Public Property cliente_sucursal_id As Integer
    ''' <summary>
    ''' The key on which contrato.lstContratoEntrega selects a contract's delivery rows.
    ''' </summary>
    Public Property contrato_id As Integer
    Public Property horario As Date
    Public Property importe As Decimal
    Public Property modalidad As String
    Public Property tipo_pago As String
End Class
