Imports MySql.Data.MySqlClient

Partial Public Class comunicacion_cat
    Inherits TablaDB.ClsEntidadAbstract

End Class
