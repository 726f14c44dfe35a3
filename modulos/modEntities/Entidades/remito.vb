Imports MySql.Data.MySqlClient

Partial Public Class remito
    Inherits TablaDB.ClsEntidadAbstract

End Class
