Imports MySql.Data.MySqlClient

Partial Public Class factura
    Inherits TablaDB.ClsEntidadAbstract

End Class
