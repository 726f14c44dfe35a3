Imports MySql.Data.MySqlClient

Partial Public Class carrito_estado_tipo
    Inherits TablaDB.ClsEntidadAbstract

End Class
