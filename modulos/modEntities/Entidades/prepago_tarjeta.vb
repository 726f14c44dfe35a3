Imports MySql.Data.MySqlClient

Partial Public Class prepago_tarjeta
    Inherits TablaDB.ClsEntidadAbstract

End Class
