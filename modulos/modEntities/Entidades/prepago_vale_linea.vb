Imports MySql.Data.MySqlClient

Partial Public Class prepago_vale_linea
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' One installment of a voucher payment, tied to its prepago_vale by prepago_vale_id, with
    ''' amount, due date and collected flag.
    ''' </summary>
    Public Property cobrado As Boolean
    Public Property cuota As Integer
    Public Property importe As Decimal
    Public Property nro_comprobante As Integer
    Public Property prepago_vale_id As Integer
    Public Property vencimiento As Date
End Class
