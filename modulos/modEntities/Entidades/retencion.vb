Imports MySql.Data.MySqlClient

Partial Public Class retencion
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The retention's name text, stored as given.
    ''' </summary>
    Public Property nombre As String
End Class
