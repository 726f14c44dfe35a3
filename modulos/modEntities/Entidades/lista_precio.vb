Imports MySql.Data.MySqlClient

Partial Public Class lista_precio
    Inherits TablaDB.ClsEntidadAbstract

End Class
