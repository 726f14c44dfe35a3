Imports MySql.Data.MySqlClient

Partial Public Class log_acceso
    Inherits TablaDB.ClsEntidadAbstract

End Class
