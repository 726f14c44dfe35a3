Imports MySql.Data.MySqlClient

Partial Public Class entidad_caracteristica
    Inherits TablaDB.ClsEntidadAbstract

End Class
