Imports MySql.Data.MySqlClient

Partial Public Class log_categoria
    Inherits TablaDB.ClsEntidadAbstract

End Class
