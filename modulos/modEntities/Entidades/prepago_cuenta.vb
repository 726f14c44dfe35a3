Imports MySql.Data.MySqlClient

Partial Public Class prepago_cuenta
    Inherits TablaDB.ClsEntidadAbstract

End Class
