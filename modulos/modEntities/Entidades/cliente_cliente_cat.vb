Imports MySql.Data.MySqlClient

Partial Public Class cliente_cliente_cat
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Links a client to a category. cliente.ClienteCatB compares this id with each cached
    ''' category.
    ''' </summary>
    Public Property cliente_categoria_id As Integer
    Public Property cliente_id As Integer
    Public Property entidad_id As Integer
End Class
