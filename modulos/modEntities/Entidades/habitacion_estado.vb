Imports MySql.Data.MySqlClient

Partial Public Class habitacion_estado
    Inherits TablaDB.ClsEntidadAbstract

End Class
