Imports MySql.Data.MySqlClient

Partial Public Class caracteristica
    Inherits TablaDB.ClsEntidadAbstract

End Class
