Imports MySql.Data.MySqlClient

Partial Public Class mail
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' An address tied by integer id to a cliente and to an entidad.
    ''' </summary>
    Public Property cliente_id As Integer
    Public Property entidad_id As Integer
    Public Property mail As String

End Class
