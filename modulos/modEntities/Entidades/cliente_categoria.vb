Imports MySql.Data.MySqlClient

Partial Public Class cliente_categoria
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Category label. cliente.ClienteCatB matches these rows by id against the client's link rows.
    ''' </summary>
    Public Property categoria As String
End Class
