Imports MySql.Data.MySqlClient

Partial Public Class servicio_precio_historico
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' A fecha left at Date.MinValue is saved as NULL, and NULL reads back as Date.MinValue.
    ''' </summary>
    Public Property fecha As Date
    Public Property importe As Decimal
    Public Property servicio_id As Integer
    Public Property usuario_id As Integer
End Class
