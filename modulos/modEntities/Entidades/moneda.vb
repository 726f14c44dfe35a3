Imports MySql.Data.MySqlClient

Partial Public Class moneda
    Inherits TablaDB.ClsEntidadAbstract

End Class
