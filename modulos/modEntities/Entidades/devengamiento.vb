Imports MySql.Data.MySqlClient

Partial Public Class devengamiento
    Inherits TablaDB.ClsEntidadAbstract

End Class
