Imports MySql.Data.MySqlClient

Partial Public Class precheque
    Inherits TablaDB.ClsEntidadAbstract

    Public Property banco As String
    Public Property fecha_emision As Date
    Public Property importe As Decimal
    Public Property nro_cheque As Integer
    Public Property pago_id As Integer
    ''' <summary>
    ''' pago_prov_id sits beside pago_id, so a row can carry a customer payment id, a supplier
    ''' payment id, or both.
    ''' </summary>
    Public Property pago_prov_id As Integer
    Public Property pertenece As String
    Public Property vencimiento As Date
End Class
