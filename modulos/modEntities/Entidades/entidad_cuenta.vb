Imports MySql.Data.MySqlClient

Partial Public Class entidad_cuenta
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The key on which entidad.lstEntidadCuenta selects an entity's accounts.
    ''' </summary>
    Public Property entidad_id As Integer
    Public Property cbu As String
End Class
