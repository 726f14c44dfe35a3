Imports MySql.Data.MySqlClient

Partial Public Class mail
    Inherits TablaDB.ClsEntidadAbstract

End Class
