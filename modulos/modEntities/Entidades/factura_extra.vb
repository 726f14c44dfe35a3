Imports MySql.Data.MySqlClient

Partial Public Class factura_extra
    Inherits TablaDB.ClsEntidadAbstract

End Class
