Imports MySql.Data.MySqlClient

Partial Public Class tarjeta_cobro
    Inherits TablaDB.ClsEntidadAbstract

End Class
