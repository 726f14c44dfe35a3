Imports MySql.Data.MySqlClient

Partial Public Class orden
    Inherits TablaDB.ClsEntidadAbstract

End Class
