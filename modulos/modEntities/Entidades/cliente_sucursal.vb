Imports MySql.Data.MySqlClient

Partial Public Class cliente_sucursal
    Inherits TablaDB.ClsEntidadAbstract

End Class
