Imports MySql.Data.MySqlClient

Partial Public Class lote
    Inherits TablaDB.ClsEntidadAbstract

End Class
