Imports MySql.Data.MySqlClient

Partial Public Class pago
    Inherits TablaDB.ClsEntidadAbstract

End Class
