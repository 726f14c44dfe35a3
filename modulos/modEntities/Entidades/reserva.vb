Imports MySql.Data.MySqlClient

Partial Public Class reserva
    Inherits TablaDB.ClsEntidadAbstract

End Class
