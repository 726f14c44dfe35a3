Imports MySql.Data.MySqlClient

Partial Public Class pedido
    Inherits TablaDB.ClsEntidadAbstract

End Class
