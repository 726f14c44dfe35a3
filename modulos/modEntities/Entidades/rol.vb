Imports MySql.Data.MySqlClient

Partial Public Class rol
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The role's name text, stored as given.
    ''' </summary>
    Public Property nombre As String

End Class
