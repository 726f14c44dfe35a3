Imports MySql.Data.MySqlClient

Partial Public Class caja
    Inherits TablaDB.ClsEntidadAbstract

End Class
