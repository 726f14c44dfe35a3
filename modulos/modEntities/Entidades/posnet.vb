Imports MySql.Data.MySqlClient

Partial Public Class posnet
    Inherits TablaDB.ClsEntidadAbstract

End Class
