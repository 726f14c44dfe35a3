Imports MySql.Data.MySqlClient

Partial Public Class marketing
    Inherits TablaDB.ClsEntidadAbstract

End Class
