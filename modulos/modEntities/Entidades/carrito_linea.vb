Imports MySql.Data.MySqlClient

Partial Public Class carrito_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
