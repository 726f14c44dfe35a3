Imports MySql.Data.MySqlClient

Partial Public Class billete_movimiento
    Inherits TablaDB.ClsEntidadAbstract

End Class
