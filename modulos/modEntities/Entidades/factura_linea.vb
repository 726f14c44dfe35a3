Imports MySql.Data.MySqlClient

Partial Public Class factura_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
