Imports MySql.Data.MySqlClient

Partial Public Class pago_vale
    Inherits TablaDB.ClsEntidadAbstract

End Class
