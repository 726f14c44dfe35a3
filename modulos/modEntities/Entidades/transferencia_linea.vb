Imports MySql.Data.MySqlClient

Partial Public Class transferencia_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
