Imports MySql.Data.MySqlClient

Partial Public Class factura_caracteristica
    Inherits TablaDB.ClsEntidadAbstract

End Class
