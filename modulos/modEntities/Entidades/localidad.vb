Imports MySql.Data.MySqlClient

Partial Public Class localidad
    Inherits TablaDB.ClsEntidadAbstract

End Class
