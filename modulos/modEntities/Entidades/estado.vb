Imports MySql.Data.MySqlClient

Partial Public Class estado
    Inherits TablaDB.ClsEntidadAbstract

End Class
