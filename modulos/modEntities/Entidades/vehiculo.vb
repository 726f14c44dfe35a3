Imports MySql.Data.MySqlClient

Partial Public Class vehiculo
    Inherits TablaDB.ClsEntidadAbstract

End Class
