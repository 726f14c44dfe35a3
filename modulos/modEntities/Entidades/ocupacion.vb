Imports MySql.Data.MySqlClient

Partial Public Class ocupacion
    Inherits TablaDB.ClsEntidadAbstract

End Class
