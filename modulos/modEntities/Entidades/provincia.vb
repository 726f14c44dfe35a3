Imports MySql.Data.MySqlClient

Partial Public Class provincia
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The province's name text, stored as given, with no trimming or checks here.
    ''' </summary>
    Public Property nombre As String
End Class
