Imports MySql.Data.MySqlClient

Partial Public Class indicaciones
    Inherits TablaDB.ClsEntidadAbstract

End Class
