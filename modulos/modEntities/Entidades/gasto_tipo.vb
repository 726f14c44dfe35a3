Imports MySql.Data.MySqlClient

Partial Public Class gasto_tipo
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Integer id of the cuenta this gasto_tipo is linked to.
    ''' </summary>
    Public Property cuenta_id As Integer
End Class
