Imports MySql.Data.MySqlClient

Partial Public Class cuenta
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' acobrar and ingreso are Integer columns, not Boolean, so callers compare them as numbers.
    ''' </summary>
    Public Property acobrar As Integer
    Public Property ingreso As Integer
    Public Property descripcion As String
    Public Property madre_id As Integer
    Public Property moneda_id As Integer
End Class
