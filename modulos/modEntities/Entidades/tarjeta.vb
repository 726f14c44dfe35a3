Imports MySql.Data.MySqlClient

Partial Public Class tarjeta
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String

    ''' <summary>
    ''' A plain integer id; tarjeta exposes no Cuenta reference to resolve it.
    ''' </summary>
    Public Property cuenta_id As Integer

End Class
