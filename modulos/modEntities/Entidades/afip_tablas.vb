' Entity built on the TablaDB.ClsEntidadAbstract base, adding a single text property, codigo.
Imports MySql.Data.MySqlClient

Partial Public Class afip_tablas
    Inherits TablaDB.ClsEntidadAbstract

    Public Property codigo As String
End Class
