Imports MySql.Data.MySqlClient

Partial Public Class comunicacion_estado
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Display name of a communication state, keyed by id.
    ''' </summary>
    Public Property nombre As String

End Class
