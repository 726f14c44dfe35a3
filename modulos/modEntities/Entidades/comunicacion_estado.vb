Imports MySql.Data.MySqlClient

Partial Public Class comunicacion_estado
    Inherits TablaDB.ClsEntidadAbstract

End Class
