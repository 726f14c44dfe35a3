Imports MySql.Data.MySqlClient

Partial Public Class orden_caracteristica
    Inherits TablaDB.ClsEntidadAbstract

End Class
