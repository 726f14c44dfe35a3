Imports MySql.Data.MySqlClient

Partial Public Class cheque_movimiento
    Inherits TablaDB.ClsEntidadAbstract

End Class
