Imports MySql.Data.MySqlClient

Partial Public Class comunicacion_linea
    Inherits TablaDB.ClsEntidadAbstract

End Class
