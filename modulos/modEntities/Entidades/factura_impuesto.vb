Imports MySql.Data.MySqlClient

Partial Public Class factura_impuesto
    Inherits TablaDB.ClsEntidadAbstract

End Class
