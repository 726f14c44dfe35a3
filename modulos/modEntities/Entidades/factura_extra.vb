Imports MySql.Data.MySqlClient

Partial Public Class factura_extra
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The key that links the extra amount to its invoice.
    ''' </summary>
    Public Property factura_id As Integer
    Public Property importe As Decimal
End Class
