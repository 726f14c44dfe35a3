Imports MySql.Data.MySqlClient

Partial Public Class reserva_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
