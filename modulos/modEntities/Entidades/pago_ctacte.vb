Imports MySql.Data.MySqlClient

Partial Public Class pago_ctacte
    Inherits TablaDB.ClsEntidadAbstract

End Class
