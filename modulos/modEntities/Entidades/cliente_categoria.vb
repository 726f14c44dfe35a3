Imports MySql.Data.MySqlClient

Partial Public Class cliente_categoria
    Inherits TablaDB.ClsEntidadAbstract

End Class
