Imports MySql.Data.MySqlClient

Partial Public Class entidad
    Inherits TablaDB.ClsEntidadAbstract

End Class
