Imports MySql.Data.MySqlClient

Partial Public Class banco
    Inherits TablaDB.ClsEntidadAbstract

End Class
