Imports MySql.Data.MySqlClient

Partial Public Class usuario_rol
    Inherits TablaDB.ClsEntidadAbstract

End Class
