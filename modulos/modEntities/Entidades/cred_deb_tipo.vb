Imports MySql.Data.MySqlClient

Partial Public Class cred_deb_tipo
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' The account for this type, kept as a plain id with no reference.
    ''' </summary>
    Public Property cuenta_id As Integer
End Class
