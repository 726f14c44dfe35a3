Imports MySql.Data.MySqlClient

Partial Public Class cai_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
