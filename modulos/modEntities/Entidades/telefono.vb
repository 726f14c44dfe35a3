Imports MySql.Data.MySqlClient

Partial Public Class telefono
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' A NULL in either id column reads back as 0.
    ''' </summary>
    Public Property cliente_id As Integer
    Public Property entidad_id As Integer
    Public Property numero As String

End Class
