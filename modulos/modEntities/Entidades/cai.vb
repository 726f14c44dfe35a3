Imports MySql.Data.MySqlClient

Partial Public Class cai
    Inherits TablaDB.ClsEntidadAbstract

End Class
