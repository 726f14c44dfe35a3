Imports MySql.Data.MySqlClient

Partial Public Class trabajo_precio
    Inherits TablaDB.ClsEntidadAbstract

End Class
