Imports MySql.Data.MySqlClient

Partial Public Class relacion
    Inherits TablaDB.ClsEntidadAbstract

End Class
