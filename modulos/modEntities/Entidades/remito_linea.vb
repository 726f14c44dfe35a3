Imports MySql.Data.MySqlClient

Partial Public Class remito_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
