Imports MySql.Data.MySqlClient

Partial Public Class pago_vale_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
