Imports MySql.Data.MySqlClient

Partial Public Class gasto_tipo
    Inherits TablaDB.ClsEntidadAbstract

End Class
