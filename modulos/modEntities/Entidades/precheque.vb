Imports MySql.Data.MySqlClient

Partial Public Class precheque
    Inherits TablaDB.ClsEntidadAbstract

End Class
