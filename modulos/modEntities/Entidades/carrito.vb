Imports MySql.Data.MySqlClient

Partial Public Class carrito
    Inherits TablaDB.ClsEntidadAbstract

End Class
