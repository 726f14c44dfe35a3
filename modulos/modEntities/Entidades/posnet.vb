Imports MySql.Data.MySqlClient

Partial Public Class posnet
    Inherits TablaDB.ClsEntidadAbstract

    ''' <summary>
    ''' A plain integer column holding the related empresa id.
    ''' </summary>
    Public Property empresa_id As Integer

End Class
