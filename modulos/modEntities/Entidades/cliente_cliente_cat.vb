Imports MySql.Data.MySqlClient

Partial Public Class cliente_cliente_cat
    Inherits TablaDB.ClsEntidadAbstract

End Class
