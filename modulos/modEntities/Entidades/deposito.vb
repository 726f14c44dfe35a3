Imports MySql.Data.MySqlClient

Partial Public Class deposito
    Inherits TablaDB.ClsEntidadAbstract

End Class
