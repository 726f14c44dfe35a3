Imports MySql.Data.MySqlClient

Partial Public Class usuario_sucursal
    Inherits TablaDB.ClsEntidadAbstract

End Class
