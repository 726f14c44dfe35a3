Imports MySql.Data.MySqlClient

Partial Public Class vehiculo_estado
    Inherits TablaDB.ClsEntidadAbstract

End Class
