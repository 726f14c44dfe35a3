Imports MySql.Data.MySqlClient

Partial Public Class prepago_vale
    Inherits TablaDB.ClsEntidadAbstract

End Class
