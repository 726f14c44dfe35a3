Imports MySql.Data.MySqlClient

Partial Public Class recibo_caracteristica
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' recibo.lst_ReciboCaracteristica collects these rows by this column.
    ''' </summary>
    Public Property recibo_id As Integer
End Class
