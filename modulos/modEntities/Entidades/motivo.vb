Imports MySql.Data.MySqlClient

Partial Public Class motivo
    Inherits TablaDB.ClsEntidadAbstract

End Class
