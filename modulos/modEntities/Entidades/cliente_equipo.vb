Imports MySql.Data.MySqlClient

Partial Public Class cliente_equipo
    Inherits TablaDB.ClsEntidadAbstract

End Class
