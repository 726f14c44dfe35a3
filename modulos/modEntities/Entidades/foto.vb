Imports MySql.Data.MySqlClient

Partial Public Class foto
    Inherits TablaDB.ClsEntidadAbstract

End Class
