Imports MySql.Data.MySqlClient

Partial Public Class pago_tarjeta
    Inherits TablaDB.ClsEntidadAbstract

End Class
