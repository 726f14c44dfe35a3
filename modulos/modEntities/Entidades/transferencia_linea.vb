Imports MySql.Data.MySqlClient

Partial Public Class transferencia_linea
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' A NULL stored in any of these three ids reads back as 0.
    ''' </summary>
    Public Property pago_vale_id As Integer
    Public Property pago_tarjeta_id As Integer
    Public Property cheque_id As Integer
End Class
