Imports MySql.Data.MySqlClient

Partial Public Class servicio
    Inherits TablaDB.ClsEntidadAbstract

End Class
