Imports MySql.Data.MySqlClient

Partial Public Class factura_linea_precio
    Inherits TablaDB.ClsEntidadAbstract

End Class
