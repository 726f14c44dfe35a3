Imports MySql.Data.MySqlClient

Partial Public Class prepago_vale_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
