Imports MySql.Data.MySqlClient

Partial Public Class movimiento_estado
    Inherits TablaDB.ClsEntidadAbstract

End Class
