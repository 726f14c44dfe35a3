Imports MySql.Data.MySqlClient

Partial Public Class cliente_usuario_sucursal
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Assignment row that ties a client to a user within a given company and sucursal, all by id.
    ''' </summary>
    Public Property cliente_id As Integer
    Public Property empresa_id As Integer
    Public Property sucursal_id As Integer
    Public Property usuario_id As Integer
End Class
