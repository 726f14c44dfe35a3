Imports MySql.Data.MySqlClient

Partial Public Class zona
    Inherits TablaDB.ClsEntidadAbstract

End Class
