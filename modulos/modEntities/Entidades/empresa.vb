Imports MySql.Data.MySqlClient

Partial Public Class empresa
    Inherits TablaDB.ClsEntidadAbstract

End Class
