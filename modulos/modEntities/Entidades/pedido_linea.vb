Imports MySql.Data.MySqlClient

Partial Public Class pedido_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
