Imports MySql.Data.MySqlClient

Partial Public Class factura_pendiente
    Inherits TablaDB.ClsEntidadAbstract

End Class
