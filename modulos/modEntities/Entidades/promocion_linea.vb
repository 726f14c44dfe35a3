Imports MySql.Data.MySqlClient

Partial Public Class promocion_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
