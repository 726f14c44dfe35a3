Imports MySql.Data.MySqlClient

Partial Public Class equipo
    Inherits TablaDB.ClsEntidadAbstract

End Class
