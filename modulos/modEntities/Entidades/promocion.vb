Imports MySql.Data.MySqlClient

Partial Public Class promocion
    Inherits TablaDB.ClsEntidadAbstract

End Class
