Imports MySql.Data.MySqlClient

Partial Public Class prepago_ctacte
    Inherits TablaDB.ClsEntidadAbstract

End Class
