Imports MySql.Data.MySqlClient

Partial Public Class entidad_caracteristica
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' Kept as a plain id column with no reference property.
    ''' </summary>
    Public Property cliente_id As Integer
End Class
