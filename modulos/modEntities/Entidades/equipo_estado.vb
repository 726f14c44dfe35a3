Imports MySql.Data.MySqlClient

Partial Public Class equipo_estado
    Inherits TablaDB.ClsEntidadAbstract

End Class
