Imports MySql.Data.MySqlClient

Partial Public Class cliente_usuario_sucursal
    Inherits TablaDB.ClsEntidadAbstract

End Class
