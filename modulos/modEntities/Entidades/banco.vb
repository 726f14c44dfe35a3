' Entity built on the TablaDB.ClsEntidadAbstract base, adding a single text property, nombre.
Imports MySql.Data.MySqlClient

Partial Public Class banco
    Inherits TablaDB.ClsEntidadAbstract

    Public Property nombre As String

End Class
