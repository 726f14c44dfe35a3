Imports MySql.Data.MySqlClient

Partial Public Class forma_pago
    Inherits TablaDB.ClsEntidadAbstract

End Class
