Imports MySql.Data.MySqlClient

Partial Public Class libro_diario
    Inherits TablaDB.ClsEntidadAbstract

End Class
